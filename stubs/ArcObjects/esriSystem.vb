' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
Namespace ESRI.ArcGIS.esriSystem

    Public Interface IUID
        Property Value As Object
        Property SubType As Integer
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0A01"), CoClass(GetType(UIDClass))>
    Public Interface UID
        Inherits IUID
    End Interface

    Public Class UIDClass
        Implements UID
        Private m_value As Object
        Private m_subType As Integer
        Public Property Value As Object Implements IUID.Value
            Get
                Return m_value
            End Get
            Set(v As Object)
                ' Stores any value unchanged, whereas the ArcObjects UID turns a ProgID into its
                ' class GUID when set, so Value reads back a GUID string there, and it rejects an
                ' unregistered ProgID.
                m_value = v
            End Set
        End Property
        Public Property SubType As Integer Implements IUID.SubType
            Get
                Return m_subType
            End Get
            Set(v As Integer)
                m_subType = v
            End Set
        End Property
    End Class

    Public Interface IExtension
        ReadOnly Property Name As String
        Sub Startup(ByRef initializationData As Object)
        Sub Shutdown()
    End Interface

    ''' <summary>
    ''' No Insert or Replace, which the ArcObjects array has.
    ''' </summary>
    Public Interface IArray
        ReadOnly Property Count As Integer
        ReadOnly Property Element(index As Integer) As Object
        Sub Add(unk As Object)
        Sub Remove(index As Integer)
        Sub RemoveAll()
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0A02"), CoClass(GetType(ArrayClass))>
    Public Interface Array
        Inherits IArray
    End Interface

    Public Class ArrayClass
        Implements Array
        Private ReadOnly m_items As New List(Of Object)
        Public ReadOnly Property Count As Integer Implements IArray.Count
            Get
                Return m_items.Count
            End Get
        End Property
        Public ReadOnly Property Element(index As Integer) As Object Implements IArray.Element
            Get
                Return m_items(index)
            End Get
        End Property
        Public Sub Add(unk As Object) Implements IArray.Add
            m_items.Add(unk)
        End Sub
        Public Sub Remove(index As Integer) Implements IArray.Remove
            m_items.RemoveAt(index)
        End Sub
        Public Sub RemoveAll() Implements IArray.RemoveAll
            m_items.Clear()
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.ADF
    ' The parts import this namespace; nothing they call lives in it.
    Friend Module AdfNamespace
    End Module
End Namespace
