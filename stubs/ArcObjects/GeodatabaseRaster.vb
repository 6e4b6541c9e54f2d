' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Rasters as files: a raster dataset is a file (or a GRID folder) whose format follows its name. Saving
' copies the file; a clip extent is kept on the raster, not applied to the cells.
Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IRasterWorkspace
        Function OpenRasterDataset(ByVal name As String) As IRasterDataset
    End Interface

    Public Interface IRasterDataset
        ReadOnly Property Format As String
        Function CanCopy() As Boolean
    End Interface

    Public Interface IRaster
    End Interface

    Public Interface IRasterBand
    End Interface

    Public Interface IRasterBandCollection
        ReadOnly Property Count As Integer
        ReadOnly Property Item(ByVal index As Integer) As IRasterBand
    End Interface

    Public Interface ISaveAs
        Function SaveAs(ByVal name As String, ByVal workspace As IWorkspace, ByVal format As String) As IDataset
    End Interface

    ''' <summary>
    ''' A raster file: both the dataset and the raster read from it. Stand-in API: New FileRaster(path), FilePath,
    ''' ClipExtent (set by a clip; SaveAs copies the whole file).
    ''' </summary>
    Public Class FileRaster
        Implements IRasterDataset, IRaster, IRasterBandCollection, ISaveAs, IDataset

        Public ReadOnly FilePath As String
        Public Property ClipExtent As IEnvelope
        ' The extent of each raster file saved from a clip, by its full path: a layer made from the file has it.
        Public Shared ReadOnly SavedExtents As New Dictionary(Of String, IEnvelope)

        Public Shared Function FullPathOf(ByVal file As String) As String
            Return Path.GetFullPath(file.Replace("\"c, "/"c))
        End Function

        Public Sub New(ByVal filePath As String)
            Me.FilePath = filePath
        End Sub

        ''' <summary>"TIFF", "IMAGINE Image", "MrSID", "AAIGrid" by extension; a folder is a "GRID".</summary>
        Public ReadOnly Property Format As String Implements IRasterDataset.Format
            Get
                If Directory.Exists(FilePath) Then Return "GRID"
                Select Case Path.GetExtension(FilePath).ToLowerInvariant()
                    Case ".tif", ".tiff" : Return "TIFF"
                    Case ".img" : Return "IMAGINE Image"
                    Case ".sid" : Return "MrSID"
                    Case ".asc" : Return "AAIGrid"
                    Case Else : Return "Unknown"
                End Select
            End Get
        End Property

        Public Function CanCopy() As Boolean Implements IRasterDataset.CanCopy
            Return File.Exists(FilePath) OrElse Directory.Exists(FilePath)
        End Function

        Public ReadOnly Property Count As Integer Implements IRasterBandCollection.Count
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            Get
                If index <> 0 Then Throw New ArgumentOutOfRangeException(NameOf(index))
                Return New FileRasterBand(Me)
            End Get
        End Property

        ''' <summary>Copies the file (or GRID folder) into the workspace folder under name.</summary>
        Public Function SaveAs(ByVal name As String, ByVal workspace As IWorkspace, ByVal format As String) As IDataset Implements ISaveAs.SaveAs
            Dim target = Path.Combine(workspace.PathName, name)
            If Directory.Exists(FilePath) Then
                CopyFolder(FilePath, target)
            Else
                File.Copy(FilePath, target, True)
            End If
            If ClipExtent IsNot Nothing Then SavedExtents(FullPathOf(target)) = ClipExtent
            Return New FileRaster(target)
        End Function

        Private Shared Sub CopyFolder(ByVal source As String, ByVal target As String)
            Directory.CreateDirectory(target)
            For Each f In Directory.GetFiles(source)
                File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
            Next
            For Each d In Directory.GetDirectories(source)
                CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
            Next
        End Sub

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return Path.GetFileName(FilePath)
            End Get
        End Property

        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return New DataSourcesRaster.RasterWorkspace(Path.GetDirectoryName(FilePath))
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>The single band of a FileRaster.</summary>
    Public Class FileRasterBand
        Implements IRasterBand
        Public ReadOnly Raster As FileRaster

        Public Sub New(ByVal raster As FileRaster)
            Me.Raster = raster
        End Sub
    End Class

End Namespace
