' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The personal geodatabase factory opens the in-memory workspace registered under the path asked for
' (MemoryWorkspace.Register).
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesGDB

    <ProgId("esriDataSourcesGDB.AccessWorkspaceFactory")>
    Public Class AccessWorkspaceFactoryClass
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Dim ws = MemoryWorkspace.Lookup(fileName)
            If ws Is Nothing Then Throw New COMException("No geodatabase is registered at " & fileName & ".")
            Return ws
        End Function

        Public Function IsWorkspace(ByVal fileName As String) As Boolean Implements IWorkspaceFactory.IsWorkspace
            Return MemoryWorkspace.Lookup(fileName) IsNot Nothing
        End Function
    End Class

End Namespace
