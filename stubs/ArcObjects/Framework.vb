' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework

    Public Enum esriExtensionState
        esriESEnabled = 1
        esriESDisabled = 2
        esriESUnavailable = 4
    End Enum

    <Flags>
    Public Enum esriDockFlags
        esriDockHide = 0
        esriDockShow = 1
        esriDockLeft = 2
        esriDockRight = 4
        esriDockTop = 8
        esriDockBottom = 16
        esriDockFloat = 32
        esriDockTabbed = 64
    End Enum

    Public Interface IApplication
        ReadOnly Property Document As IDocument
        ReadOnly Property StatusBar As IStatusBar
        ReadOnly Property Templates As ITemplates
        ReadOnly Property Name As String
        Property CurrentTool As ICommandItem
        Property Visible As Boolean
        Function FindExtensionByName(extensionName As String) As IExtension
        Function FindExtensionByCLSID(extensionCLSID As ESRI.ArcGIS.esriSystem.UID) As Object
        Sub NewDocument(selectTemplate As Boolean, Optional templatePath As String = "")
        Sub OpenDocument(Optional path As String = "")
        Sub SaveDocument(Optional saveAsPath As String = "")
        Sub Shutdown()
        Sub RefreshWindow()
    End Interface

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
        ReadOnly Property Parent As IApplication
        Property Title As String
    End Interface

    Public Interface ITemplates
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(index As Integer) As String
    End Interface

    Public Interface ICommandBars
        Function Find(identifier As Object, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem
    End Interface

    Public Interface ICommandItem
        ReadOnly Property Command As ICommand
        ReadOnly Property Caption As String
        ReadOnly Property ID As ESRI.ArcGIS.esriSystem.UID
        Sub Execute()
        Sub Delete()
    End Interface

    Public Interface ICommandBar
        Inherits ICommandItem
        ReadOnly Property Count As Integer
        Function Find(identifier As Object, Optional noRecurse As Boolean = False) As ICommandItem
        Function Add(identifier As Object, Optional ByRef index As Object = Nothing) As ICommandItem
        Sub Dock(dockFlags As esriDockFlags, Optional referenceBar As ICommandBar = Nothing)
        Function IsVisible() As Boolean
    End Interface

    Public Interface IStepProgressor
        Property Position As Integer
        Property StepValue As Integer
        Sub [Step]()
        Property MinRange As Integer
        Property MaxRange As Integer
        Property Message As String
    End Interface

    Public Interface IStatusBar
        ReadOnly Property ProgressBar As IStepProgressor
        Property Message(pane As Integer) As String
        Sub ShowProgressBar(message As String, min As Integer, max As Integer, stepValue As Integer, onePanel As Boolean)
        Sub StepProgressBar()
        Sub HideProgressBar()
    End Interface

    Public Interface IDockableWindowDef
        ReadOnly Property Caption As String
        ReadOnly Property ChildHWND As Integer
        ReadOnly Property Name As String
        ReadOnly Property UserData As Object
        Sub OnCreate(hook As Object)
        Sub OnDestroy()
    End Interface

    Public Interface IDockableWindow
        ReadOnly Property Caption As String
        ReadOnly Property Name As String
        ReadOnly Property UserData As Object
        Sub Show(show As Boolean)
        Function IsVisible() As Boolean
        Sub Dock(dockFlags As esriDockFlags)
    End Interface

    Public Interface IDockableWindowManager
        Function GetDockableWindow(guid As ESRI.ArcGIS.esriSystem.UID) As IDockableWindow
    End Interface

    Public Interface IExtensionConfig
        ReadOnly Property ProductName As String
        ReadOnly Property Description As String
        Property State As esriExtensionState
    End Interface

    ' The running-object table: every started ArcMap and ArcScene application, in start order.
    Public Interface IAppROT
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(index As Integer) As IApplication
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0B01"), CoClass(GetType(AppROTClass))>
    Public Interface AppROT
        Inherits IAppROT
    End Interface

    Public Class AppROTClass
        Implements AppROT
        ''' <summary>
        ''' Only applications added to this shared list are reported, and every AppROTClass instance
        ''' sees the same list. The ArcObjects AppROT reports the ArcMap and ArcScene sessions
        ''' actually running on the machine.
        ''' </summary>
        Friend Shared ReadOnly Running As New List(Of IApplication)
        Public ReadOnly Property Count As Integer Implements IAppROT.Count
            Get
                Return Running.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As IApplication Implements IAppROT.Item
            Get
                Return Running(index)
            End Get
        End Property
    End Class

End Namespace
