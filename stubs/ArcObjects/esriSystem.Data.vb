' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The system types that the data part needs: names of datasets and workspaces.
Namespace ESRI.ArcGIS.esriSystem

    ''' <summary>A name object: a light reference to a dataset or workspace that Open turns into the object.</summary>
    Public Interface IName
        Function Open() As Object
    End Interface

End Namespace
