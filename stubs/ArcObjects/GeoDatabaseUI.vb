' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The export of a feature class: the host's export dialog and the copy into a new shapefile.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.GeoDatabaseUI

    ' The choices of the host's export dialog.
    Public Enum esriExportTableOptions
        esriExportAllRecords = 0
        esriExportSelectedRecords = 1
        esriExportFeaturesWithinExtent = 2
    End Enum

    Public Interface IExportOperation
        Function GetOptions(inFeatureClass As IFeatureClass, layerName As String, saveProjection As Boolean, selectionOnly As Boolean, hWnd As Integer, <Out> ByRef cancel As Boolean, <Out> ByRef exportOption As esriExportTableOptions) As IDatasetName
        Sub ExportFeatureClass(inName As IDatasetName, filter As IQueryFilter, selection As ISelectionSet, geometryDef As Object, outName As IFeatureClassName, hWnd As Integer)
    End Interface

    Public Class ExportOperationClass
        Implements IExportOperation

        ' The export dialog, answered as a user would: the selected features, into "Export" beside the input.
        Public Function GetOptions(inFeatureClass As IFeatureClass, layerName As String, saveProjection As Boolean, selectionOnly As Boolean, hWnd As Integer, <Out> ByRef cancel As Boolean, <Out> ByRef exportOption As esriExportTableOptions) As IDatasetName Implements IExportOperation.GetOptions
            Dim folder = CType(inFeatureClass, IDataset).Workspace.PathName
            ' No dialog is shown, and saveProjection, selectionOnly and hWnd are ignored, so the
            ' answer is always the same. A workspace path that is not a folder on disk sends the
            ' output to the temp folder. The ArcObjects method opens the modal export dialog for
            ' the user to answer.
            If Not IO.Directory.Exists(folder) Then folder = IO.Path.GetTempPath()
            Dim ws As IWorkspaceName = New WorkspaceNameClass()
            ws.PathName = folder
            ws.WorkspaceFactoryProgID = "esriDataSourcesFile.ShapefileWorkspaceFactory"
            Dim outName As IDatasetName = New FeatureClassNameClass()
            outName.Name = "Export"
            outName.WorkspaceName = ws
            cancel = False
            exportOption = esriExportTableOptions.esriExportSelectedRecords
            ArcMapStandIn.HostLog.Add("export dialog: " & layerName & " to " & IO.Path.Combine(folder, "Export.shp"))
            Return outName
        End Function

        ' Copies the features that pass the filter, or those of the selection set, or all, into a new feature class.
        Public Sub ExportFeatureClass(inName As IDatasetName, filter As IQueryFilter, selection As ISelectionSet, geometryDef As Object, outName As IFeatureClassName, hWnd As Integer) Implements IExportOperation.ExportFeatureClass
            Dim source = CType(CType(inName, IName).Open(), IFeatureClass)
            Dim target = CType(outName, IDatasetName)
            Dim ws = CType(CType(target.WorkspaceName, IName).Open(), MemoryWorkspace)
            Dim specs As New List(Of String)
            Dim copied As New List(Of Integer)
            For i = 0 To source.Fields.FieldCount - 1
                Dim f = source.Fields.Field(i)
                Select Case f.Type
                    Case esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeGeometry
                    Case esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeSingle
                        specs.Add(f.Name & ":Double") : copied.Add(i)
                    Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger
                        specs.Add(f.Name & ":Integer") : copied.Add(i)
                    Case esriFieldType.esriFieldTypeDate
                        specs.Add(f.Name & ":Date") : copied.Add(i)
                    Case Else
                        specs.Add(f.Name & ":String:" & f.Length) : copied.Add(i)
                End Select
            Next
            ' geometryDef is ignored, so the output always takes the source's shape type and
            ' spatial reference. ArcObjects uses a given geometry definition for the output
            ' instead.
            Dim result = ws.CreateFeatureClass(target.Name, source.ShapeType, CType(source, MemoryFeatureClass).SpatialReference, specs.ToArray())
            Dim cursor As IFeatureCursor
            If selection IsNot Nothing Then
                Dim c As ICursor = Nothing
                selection.Search(filter, False, c)
                cursor = CType(c, IFeatureCursor)
            Else
                cursor = source.Search(filter, False)
            End If
            Dim feature = cursor.NextFeature()
            While feature IsNot Nothing
                Dim copy = result.CreateFeature()
                copy.Shape = feature.ShapeCopy
                For Each i In copied
                    copy.Value(result.FindField(source.Fields.Field(i).Name)) = feature.Value(i)
                Next
                copy.Store()
                feature = cursor.NextFeature()
            End While
        End Sub
    End Class

End Namespace
