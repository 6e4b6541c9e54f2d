' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Raster workspaces are folders of raster files (see FileRaster); the geometry processor's clip keeps the
' extent on the raster. A Windows path ("C:\temp\x") is read with forward slashes.
Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.DataSourcesRaster

    <ComImport, Guid("42583913-8c75-400a-8f2a-a02de18cfd53"), CoClass(GetType(RasterWorkspaceFactoryClass))>
    Public Interface RasterWorkspaceFactory
        Inherits IWorkspaceFactory
    End Interface

    <ProgId("esriDataSourcesRaster.RasterWorkspaceFactory")>
    Public Class RasterWorkspaceFactoryClass
        Implements RasterWorkspaceFactory

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            fileName = fileName.Replace("\"c, "/"c)
            If Not Directory.Exists(fileName) Then Throw New COMException("The folder " & fileName & " does not exist.")
            Return New RasterWorkspace(fileName)
        End Function

        Public Function IsWorkspace(ByVal fileName As String) As Boolean Implements IWorkspaceFactory.IsWorkspace
            Return Directory.Exists(fileName.Replace("\"c, "/"c))
        End Function
    End Class

    ''' <summary>A folder of raster files.</summary>
    Public Class RasterWorkspace
        Implements IRasterWorkspace, IWorkspace

        Private ReadOnly folder As String

        Public Sub New(ByVal folder As String)
            Me.folder = folder
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return folder
            End Get
        End Property

        Public Function OpenRasterDataset(ByVal name As String) As IRasterDataset Implements IRasterWorkspace.OpenRasterDataset
            Dim p = Path.Combine(folder, name)
            If Not File.Exists(p) AndAlso Not Directory.Exists(p) Then Throw New COMException("The raster " & p & " does not exist.")
            Return New FileRaster(p)
        End Function
    End Class

    Public Interface IRasterGeometryProc
        Sub Clip(ByVal clipEnvelope As IEnvelope, ByVal raster As IRaster)
    End Interface

    <ComImport, Guid("0289e760-e8f8-4646-a32d-c4937734b602"), CoClass(GetType(RasterGeometryProcClass))>
    Public Interface RasterGeometryProc
        Inherits IRasterGeometryProc
    End Interface

    Public Class RasterGeometryProcClass
        Implements RasterGeometryProc

        ''' <summary>Keeps the clip extent on the raster (FileRaster.ClipExtent); the cells are not cut.</summary>
        Public Sub Clip(ByVal clipEnvelope As IEnvelope, ByVal raster As IRaster) Implements IRasterGeometryProc.Clip
            CType(raster, FileRaster).ClipExtent = clipEnvelope
        End Sub
    End Class

End Namespace
