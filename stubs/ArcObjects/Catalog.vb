' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Internet map server connections. No such server can be reached here: connecting says so.
Imports ESRI.ArcGIS.GISClient

Namespace ESRI.ArcGIS.GISClient
    Public Interface IIMSServiceDescription
        Property URL As String
        ReadOnly Property Name As String
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Catalog
    Public Interface IIMSConnection
        Property URL As String
        Sub Connect()
    End Interface

    Public Class IMSConnectionClass
        Implements IIMSConnection
        Public Property URL As String Implements IIMSConnection.URL
        Public Sub Connect() Implements IIMSConnection.Connect
            Throw New NotSupportedException("No Internet map server can be reached here: " & URL)
        End Sub
    End Class

    Public Class IMSFeatureServiceClass
        Implements IIMSServiceDescription
        Public Property URL As String Implements IIMSServiceDescription.URL
        Public ReadOnly Property Name As String Implements IIMSServiceDescription.Name
            Get
                Return ""
            End Get
        End Property
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Interface IIMSMapLayer
        Sub ConnectToService(ByVal serviceDescription As IIMSServiceDescription)
    End Interface

    Public Class IMSMapLayerClass
        Implements IIMSMapLayer
        ''' <summary>
        ''' This stub always throws NotSupportedException and never connects; the real IMSMapLayer
        ''' connects the layer to the described Internet map service.
        ''' </summary>
        Public Sub ConnectToService(ByVal serviceDescription As IIMSServiceDescription) Implements IIMSMapLayer.ConnectToService
            Throw New NotSupportedException("No Internet map server can be reached here: " & serviceDescription.URL)
        End Sub
    End Class
End Namespace
