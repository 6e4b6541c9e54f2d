' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The ArcPad data-transfer extension of ArcMap: a session copies layers out into its folder, each under its
' layer name: features as a real shapefile of the chosen features, a raster as a copy of its file.
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.EditorExt

    Public Interface IArcPadExtension
    End Interface

    Public Interface IArcPadDataTransfer
        Sub CopyoutFeatures(layer As ILayer, filter As IQueryFilter, selection As ISelectionSet, flagA As Boolean, flagB As Boolean, text As String, ByRef outPath As String)
        Sub CopyoutRaster(layer As ILayer, extent As IEnvelope, ByRef outPath As String)
        Sub Flush()
    End Interface

    Public Interface IArcPadTransaction
        Sub SetFormSize(width As Integer, height As Integer)
        Function CreateDataTransferSession(forRasters As Boolean, map As IBasicMap, folder As String) As IArcPadDataTransfer
    End Interface

    <ProgId("editorExt.ArcPadExtension")>
    Public Class ArcPadExtension
        Implements IArcPadExtension, IArcPadTransaction

        Public Sub SetFormSize(width As Integer, height As Integer) Implements IArcPadTransaction.SetFormSize
        End Sub

        ' A Windows folder ("C:\temp\x") is read with forward slashes.
        Public Function CreateDataTransferSession(forRasters As Boolean, map As IBasicMap, folder As String) As IArcPadDataTransfer Implements IArcPadTransaction.CreateDataTransferSession
            Return New ArcPadDataTransfer(folder.Replace("\"c, "/"c))
        End Function
    End Class

    ' The two flags and the text of CopyoutFeatures are taken and not used; files are written at once.
    Public Class ArcPadDataTransfer
        Implements IArcPadDataTransfer
        Private ReadOnly m_folder As String

        Public Sub New(folder As String)
            m_folder = folder
        End Sub

        ' The features of the selection that pass the filter, with their attributes, as LAYER.shp.
        Public Sub CopyoutFeatures(layer As ILayer, filter As IQueryFilter, selection As ISelectionSet, flagA As Boolean, flagB As Boolean, text As String, ByRef outPath As String) Implements IArcPadDataTransfer.CopyoutFeatures
            Dim source = CType(layer, IFeatureLayer).FeatureClass
            Dim specs As New List(Of String)
            For i = 0 To source.Fields.FieldCount - 1
                Dim f = source.Fields.Field(i)
                Select Case f.Type
                    Case esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeGeometry : Continue For
                    Case esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeSingle : specs.Add(f.Name & ":Double")
                    Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger : specs.Add(f.Name & ":Integer")
                    Case esriFieldType.esriFieldTypeDate : specs.Add(f.Name & ":Date")
                    Case Else : specs.Add(f.Name & ":String:" & f.Length)
                End Select
            Next
            Dim ws = CType(New ShapefileWorkspaceFactoryClass().OpenFromFile(m_folder, 0), ShapefileWorkspace)
            Dim target = ws.CreateFeatureClass(layer.Name, source.ShapeType, CType(source, MemoryFeatureClass).SpatialReference, specs.ToArray())
            Dim cursor As ICursor = Nothing
            selection.Search(filter, False, cursor)
            Dim feature = CType(cursor, IFeatureCursor).NextFeature()
            While feature IsNot Nothing
                Dim copy = target.CreateFeature()
                copy.Shape = feature.ShapeCopy
                For i = 2 To copy.Fields.FieldCount - 1
                    copy.Value(i) = feature.Value(feature.Fields.FindField(copy.Fields.Field(i).Name))
                Next
                copy.Store()
                feature = CType(cursor, IFeatureCursor).NextFeature()
            End While
            outPath = Path.Combine(m_folder, layer.Name & ".shp")
        End Sub

        ' The raster file, copied whole, as LAYER plus the file's extension.
        Public Sub CopyoutRaster(layer As ILayer, extent As IEnvelope, ByRef outPath As String) Implements IArcPadDataTransfer.CopyoutRaster
            Dim source = CType(layer, IRasterLayer).FilePath
            outPath = Path.Combine(m_folder, layer.Name & Path.GetExtension(source))
            File.Copy(source, outPath, True)
            If extent IsNot Nothing Then FileRaster.SavedExtents(FileRaster.FullPathOf(outPath)) = extent
        End Sub

        Public Sub Flush() Implements IArcPadDataTransfer.Flush
        End Sub
    End Class

End Namespace
