Option Strict Off
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcScene
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt

Public Class frmSelect3dViewLayers

    Private m_pApp As IApplication
    Private m_pSxApp As ISxApplication
    Private m_pSxDoc As ISxDocument
    Private pSxEnvelope As IEnvelope

    'arcmxdoc, IFeaturelayer for input1 and input2 
    Private gl_pMxApp As IApplication
    Private pMxDoc As IMxDocument
    Private pInputLayer1 As IFeatureLayer
    Private pInputFeatClass As IFeatureClass
    'Variables for input layers
    Private pAppROT As IAppROT
    Private pAppROTEventHandler As IAppROTEvents
    Private pApplication As IApplication
    Private pLayer1 As IRasterLayer
    Private pLayer2 As IRasterLayer
    Private strLayer1Name As String
    Private strlayer2Name As String
    Private launch3dDirectory As String
    Private pSxViewExtent As IEnvelope
    'Clipping envelope for ArcScene view extent and Arc Map extent
    Private pClipEnv As IEnvelope
    Private bShapeFileNameModified As Boolean = False
    Private strFolderName As String = ""
    Private strOutShapeFileName As String = ""

    Private bLayerIsNotRaster As Boolean = False
    Private bLayerIsNotArcIMSImageService As Boolean = False
    Private iNumCycles As Short 'number of cycles in the simulation   
    Private iTimePeriod As Short 'total simulation time
    Private bCannotContinue As Boolean = False
    Private m_pMapExtent As IEnvelope = New EnvelopeClass


    Private strLayerNamesArray() As String
    Private pFeatClass As IFeatureClass
    Private pFeatLayer As IFeatureLayer
    Private i As Integer = 0
    Private bOutputLayerFoundinTOC As Boolean = False
    Private pEditor As IEditor
    Private pUID As IUID
    Private pCommandBars As ICommandBars
    Private pCommandBar As ICommandBar
    Private pCommandItem As ICommandItem
    Private m_docEvents As ISxDocumentEvents_Event

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Disposing closes the dialog without touching the temp folder or any scene.
        Me.Dispose()
    End Sub

    Private Sub frmSelect3dViewLayers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DisableButtons()
        GetArcMapPointers()
        ' GetArcMapPointers must run first because it sets pMxDoc; with no ArcMap found the list
        ' stays empty.
        If pMxDoc IsNot Nothing AndAlso pMxDoc.FocusMap.LayerCount > 0 Then
            LoadTOCLayers()
        End If
        Me.BringToFront()
    End Sub

    Private Sub DisableButtons()
        btnRemove.Enabled = False
        btnStart3D.Enabled = False
    End Sub
    ''' <summary>
    ''' Locates the running ArcMap and takes its document, which every layer lookup in this form
    ''' depends on.
    ''' </summary>
    Private Sub GetArcMapPointers()
        pAppROT = New AppROTClass
        pApplication = pAppROT.Item(0)
        Dim ArcMapAvailable As Boolean = False

        ' The running-object table is read once: this form is opened from ArcMap, so an ArcMap
        ' that is not listed now is not waited for.
        Do While (ArcMapAvailable <> True)
            For J As Integer = 0 To pAppROT.Count - 1
                pApplication = pAppROT.Item(J)
                If (pApplication.Name.Trim = "ArcMap") Then
                    gl_pMxApp = pApplication
                    ArcMapAvailable = True
                End If
            Next J
            If Not ArcMapAvailable Then Exit Do
        Loop
        ' pMxDoc is set only on the first call and is taken from the ArcMap found above.
        If pMxDoc Is Nothing AndAlso gl_pMxApp IsNot Nothing Then
            pMxDoc = CType(gl_pMxApp.Document, IMxDocument)
        End If

    End Sub


    Private Sub LoadTOCLayers()
        ' There is room for 36 names at first and the array grows as more are found. The final
        ' ReDim trims the array to the number actually found; with none found it becomes empty.
        ReDim Preserve strLayerNamesArray(35)

        Dim pFeatLayer As IFeatureLayer
        Dim pRasterLayer As IRasterLayer
        Dim j As Integer = 0
        Dim pCompositeLayer As ICompositeLayer
        Dim k As Integer

        If lsbTOCLayers.Items.Count > 0 Then
            lsbTOCLayers.Items.Clear()
        End If

        For i As Integer = 0 To pMxDoc.FocusMap.LayerCount - 1
            If TypeOf pMxDoc.FocusMap.Layer(i) Is IGroupLayer Then
                pCompositeLayer = CType(pMxDoc.FocusMap.Layer(i), ICompositeLayer) 'Dynamic cast
                k = 0
                ' Only the first child is tested. A group is listed, with all of its children,
                ' only when it has a first child and that child is not a feature layer.
                If pCompositeLayer.Count > 0 AndAlso Not (TypeOf pCompositeLayer.Layer(k) Is IFeatureLayer) Then
                    For k = 0 To pCompositeLayer.Count - 1
                        lsbTOCLayers.Items.Add(pCompositeLayer.Layer(k).Name)
                        If j > UBound(strLayerNamesArray) Then ReDim Preserve strLayerNamesArray(j)
                        strLayerNamesArray(j) = pCompositeLayer.Layer(k).Name.Trim
                        j = j + 1
                    Next k
                End If
            Else
                lsbTOCLayers.Items.Add(pMxDoc.FocusMap.Layer(i).Name)
                If j > UBound(strLayerNamesArray) Then ReDim Preserve strLayerNamesArray(j)
                strLayerNamesArray(j) = pMxDoc.FocusMap.Layer(i).Name.Trim
                j = j + 1
            End If
        Next i
        ReDim Preserve strLayerNamesArray(0 To j - 1)
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        AddSelectedLayer()
    End Sub

    Private Sub AddSelectedLayer()
        bLayerIsNotArcIMSImageService = False
        If lsbTOCLayers.SelectedItems.Count = 0 Then
            MsgBox("Please select a layer before clicking the add button", MsgBoxStyle.Critical, "3D Analysis Add Function")
        Else
            ' Blank entries are skipped. The selected list is not checked for duplicates, so
            ' the same layer can be added, and later processed, more than once.
            For i As Integer = 0 To lsbTOCLayers.SelectedItems.Count - 1
                If Trim(CType(lsbTOCLayers.SelectedItems(i), String)) <> "" Then
                    lsbSelected.Items.Add(lsbTOCLayers.SelectedItems(i))
                    btnRemove.Enabled = True
                    btnStart3D.Enabled = True
                End If
            Next
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        RemoveSelectedLayer()
    End Sub

    Private Sub RemoveSelectedLayer()
        btnStart3D.Enabled = True
        If Trim(CType(lsbSelected.SelectedItem, String)) <> "" Then
            lsbSelected.Items.Remove(lsbSelected.SelectedItem)
        Else
            MsgBox("Please select a layer before clicking the remove button", MsgBoxStyle.Critical, "3D Analysis Remove Function")
        End If

        ' View 3D Data is left enabled after a remove while any layer remains selected.
        If lsbSelected.Items.Count = 0 Then
            btnStart3D.Enabled = False
        End If


        If lsbSelected.Items.Count = 0 Then
            btnRemove.Enabled = False
        End If

    End Sub

    'Returns the path and the type of the named layer
    Private Function FindLayerPath(ByVal strLayerName As String, ByRef layerRenderer As IFeatureRenderer) As String
        Dim l As Integer = 0
        Dim pDataset As IDataset
        Dim pGeoFeatureLayer As IGeoFeatureLayer
        Dim strPathAndType As String = ""
        Dim strPath As String
        Dim strType As String
        Dim bExported As Boolean
        Dim pObjectCopy As IObjectCopy
        pObjectCopy = New ObjectCopy
        ' Every top-level layer and group child is checked, so when names repeat the last
        ' match sets the result and renderer. Each matching feature layer is also
        ' exported again.
        For i As Integer = 0 To pMxDoc.FocusMap.LayerCount - 1
            Dim pRasterLayer As IRasterLayer
            Dim pFeatureLayer As IFeatureLayer
            Dim layerName As String
            Dim pCompositeLayer As ICompositeLayer
            Dim j As Integer
            Dim imslayerName As String
            Dim imsRasterLayer As IRasterLayer
            If TypeOf pMxDoc.FocusMap.Layer(i) Is IGroupLayer Then
                pCompositeLayer = CType(pMxDoc.FocusMap.Layer(i), ICompositeLayer) 'Dynamic cast
                j = 0
                For j = 0 To pCompositeLayer.Count() - 1
                    imslayerName = pCompositeLayer.Layer(j).Name
                    If (imslayerName = strLayerName) Then
                        If (TypeOf pCompositeLayer.Layer(j) Is IRasterLayer) Then
                            imsRasterLayer = CType(pCompositeLayer.Layer(j), IRasterLayer)
                            strPath = imsRasterLayer.FilePath
                            strType = "Raster"
                            strPathAndType = strPath & "," & strType
                        Else
                            pFeatureLayer = CType(pCompositeLayer.Layer(j), IFeatureLayer)
                            pGeoFeatureLayer = CType(pFeatureLayer, IGeoFeatureLayer)
                            ' The renderer is copied, so the scene layer gets its own
                            ' symbology object and does not share the one used by the map
                            ' layer.
                            layerRenderer = CType(pObjectCopy.Copy(pGeoFeatureLayer.Renderer), IFeatureRenderer)
                            ' As for a top-level layer, the features in the current view are
                            ' exported into C:\temp\Launch3DView, where AddShape opens them.
                            bExported = CopyFeatureLayer(pFeatureLayer)
                            pDataset = CType(pFeatureLayer.FeatureClass, IDataset)
                            strPath = pDataset.Workspace.PathName
                            layerName = pDataset.Name
                            strType = If(bExported, "Feature", "")
                            ' The path is workspace plus dataset name with no extension.
                            ' AddShape appends ".shp" when it opens the exported copy.
                            strPathAndType = strPath & "\" & layerName & "," & strType
                        End If
                    End If
                Next
            Else
                layerName = pMxDoc.FocusMap.Layer(i).Name
                If (layerName = strLayerName) Then
                    If (TypeOf pMxDoc.FocusMap.Layer(i) Is IRasterLayer) Then
                        pRasterLayer = CType(pMxDoc.FocusMap.Layer(i), IRasterLayer)
                        strPath = pRasterLayer.FilePath
                        Dim rasterFile As String = System.IO.Path.GetDirectoryName(strPath)
                        strType = "Raster"
                        strPathAndType = strPath & "," & strType
                    Else
                        pFeatureLayer = CType(pMxDoc.FocusMap.Layer(i), IFeatureLayer)
                        pGeoFeatureLayer = CType(pFeatureLayer, IGeoFeatureLayer)
                        layerRenderer = CType(pObjectCopy.Copy(pGeoFeatureLayer.Renderer), IFeatureRenderer)
                        ' This exports the features in the current view into
                        ' C:\temp\Launch3DView; a layer inside a group is exported above.
                        bExported = CopyFeatureLayer(pFeatureLayer)
                        pDataset = CType(pFeatureLayer.FeatureClass, IDataset)
                        strPath = pDataset.Workspace.PathName
                        layerName = pDataset.Name
                        strType = If(bExported, "Feature", "")
                        strPathAndType = strPath & "\" & layerName & "," & strType
                    End If
                End If
            End If
        Next
        Return strPathAndType
    End Function

    ''' <summary>
    ''' Keeps the scene document's events; when that document closes, the temp folder is removed.
    ''' </summary>
    Private Sub SetUpDocumentEvent(ByVal pDoc As IDocument)
        m_docEvents = CType(pDoc, ISxDocumentEvents_Event)
        AddHandler m_docEvents.CloseDocument, AddressOf DeleteTemp3DFiles
    End Sub

    Public Sub DeleteTemp3DFiles()
        Dim launch3DDirectory As String = "C:\temp\Launch3DView"
        Try
            ' The delete is recursive. Errors such as a missing folder or a locked file are
            ' swallowed.
            System.IO.Directory.Delete(launch3DDirectory, True)
        Catch ex As Exception

        End Try
    End Sub

    Private Function DetermineIfDirectoryExists() As Integer
        Try
            Dim tempDirectory As String = "C:/temp"
            Dim launch3DDirectory As String = "C:/temp/Launch3DView"
            Dim newTempDirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(tempDirectory)
            Dim newLaunch3DDirectory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(launch3DDirectory)

            If Not newTempDirectory.Exists Then
                newTempDirectory.Create()
                newLaunch3DDirectory.Create()
            Else
                If Not newLaunch3DDirectory.Exists Then
                    newLaunch3DDirectory.Create()
                Else
                    ' An existing Launch3DView folder is emptied by deleting and recreating
                    ' it, so each run starts clean. A locked file makes the delete fail and
                    ' shows the message below.
                    newLaunch3DDirectory.Delete(True)
                    newLaunch3DDirectory.Create()
                End If
            End If
        Catch ex As Exception
            MsgBox("Unable to clear the 'C:\temp\Launch3DView\' directory. There is a lock on one or more files in this directory. Please clear this directory before using the 3D Tool.", , )
        End Try
    End Function

    Private Sub btnStart3D_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart3D.Click
        Try
            ' The form is disposed before the work starts; the selected list is still read
            ' below.
            Dispose()
            ' This must run before FindLayerPath below. FindLayerPath exports feature layers
            ' into C:\temp\Launch3DView, and this step deletes and recreates that folder
            ' first.
            DetermineIfDirectoryExists()

            'Only add layers with file path 
            'Add layers selected in the list box by the user
            Dim pSxDoc As ISxDocument
            Dim pApp As IApplication
            Dim pDoc As IDocument = Nothing

            If pDoc Is Nothing Then
                'Starts ArcScene 
                pDoc = New SxDocument
                pApp = pDoc.Parent
                pApp.Visible = True
            Else
                pDoc.Parent.NewDocument(False)

                pDoc.Parent.RefreshWindow()
                pApp = pDoc.Parent
            End If

            m_pSxDoc = pDoc

            m_pSxApp = pDoc.Parent

            Dim MapSR As ISpatialReference = pMxDoc.FocusMap.SpatialReference


            pSxViewExtent = New EnvelopeClass
            ' The previous line's new envelope is replaced by the map view extent.
            pSxViewExtent = pMxDoc.ActiveView.Extent
            launch3dDirectory = "C:\temp\Launch3DView"
            'To display features from shape files with zParameters
            pSxDoc = CType(pApp.Document, ISxDocument)
            pSxDoc.Scene.Name = pMxDoc.FocusMap.Name
            SetUpDocumentEvent(CType(pSxDoc, IDocument))
            ' The arrays have one slot for each selected layer.
            Dim displayName(lsbSelected.Items.Count - 1) As String
            Dim layerType(lsbSelected.Items.Count - 1) As String
            Dim pathName(lsbSelected.Items.Count - 1) As String
            Dim dirName(lsbSelected.Items.Count - 1) As String
            Dim layerFileName(lsbSelected.Items.Count - 1) As String
            Dim inputLayerRenderer(lsbSelected.Items.Count - 1) As IFeatureRenderer
            Dim i As Integer
            Dim j As Integer
            Dim numOfLayers As Integer
            numOfLayers = lsbSelected.Items.Count

            Dim dirPath As String = "C:\temp\Launch3DView"
            For i = 0 To numOfLayers - 1 Step 1
                Dim strArray() As String
                displayName(i) = lsbSelected.Items.Item(i).ToString
                Dim pathLayerType As String = FindLayerPath(displayName(i), inputLayerRenderer(i))
                ' The type follows the last comma, so a path may contain commas. A name with no
                ' match returns an empty string, which has no comma, and the catch below reports
                ' the failure.
                strArray = pathLayerType.Split(","c)
                pathName(i) = pathLayerType.Substring(0, pathLayerType.LastIndexOf(","c))
                layerType(i) = strArray(strArray.Length - 1)
                dirName(i) = System.IO.Path.GetDirectoryName(pathName(i))
                layerFileName(i) = System.IO.Path.GetFileName(pathName(i))

            Next
            ' Layers are placed in reverse list order. Each shape is moved to the top and each
            ' raster to the bottom, so the first listed shape ends on top and the first listed
            ' raster ends at the very bottom.
            For j = numOfLayers - 1 To 0 Step -1
                If layerType(j) = "Raster" Then
                    ' Rasters pass their source directory; AddRaster does its own clip and
                    ' copy into the temp folder before adding the copy.
                    AddRaster(pDoc, pApp, dirName(j), layerFileName(j), displayName(j))
                ElseIf layerType(j) = "Feature" Then
                    ' Shapes are opened from the temp folder, not from their source directory,
                    ' so the scene shows the exported, view-clipped copy under its dataset
                    ' name. A layer whose export failed has no type and is left out.
                    AddShape(pDoc, pApp, launch3dDirectory, layerFileName(j), inputLayerRenderer(j))
                End If
            Next

            'Default styling image window
            Dim iTimePeriod As Double
            iTimePeriod = 0.12


            Dim pAnScene As IScene
            pAnScene = New Scene
            pAnScene = pSxDoc.Scene
            pAnScene.SceneGraph.RefreshViewers()
            pSxDoc.UpdateContents()
        Catch ex As Exception
            MsgBox("Unable to start the 3D Tool. Please retry again.")
        End Try


    End Sub

    ''' <summary>
    ''' Copies a supported raster to the temp folder clipped to the map view, then adds that
    ''' copy to the scene.
    ''' </summary>
    Public Sub AddRaster(ByVal pDoc As IDocument, ByVal pApp As IApplication, ByVal strRasterDirectory As String, _
                         ByVal strRasterFileName As String, ByVal strLayerName As String)

        Try

            Dim strString As String
            Dim pSxDoc As ISxDocument
            Dim pAnScene As IScene

            pSxDoc = CType(pDoc, ISxDocument)
            pAnScene = pSxDoc.Scene

            Dim pFact As IObjectFactory
            pFact = CType(pApp, IObjectFactory)

            If Not pApp.Visible Then
                pApp.Visible = True
            End If

            'Create and open a raster workspace.
            Dim pWSFactory As IWorkspaceFactory
            pWSFactory = CType(pFact.Create("esriDataSourcesRaster.RasterWorkspaceFactory"), _
                  IWorkspaceFactory)

            Dim pRasterWSp As IRasterWorkspace
            pRasterWSp = CType(pWSFactory.OpenFromFile(strRasterDirectory, 0), _
                     IRasterWorkspace)

            'Create a raster layer. 
            Dim strRasterFullName As String = strRasterDirectory & "/" & strRasterFileName
            Dim layer As IRasterLayer
            layer = CType(pFact.Create("esriDataSourcesRaster.Rasterlayer"), _
                  IRasterLayer)

            Dim rasterDataSet As IRasterDataset = pRasterWSp.OpenRasterDataset(strRasterFileName)

            layer.CreateFromFilePath(strRasterFullName)
            Dim rasterFormat As String
            ' Only these four format names are passed on; they also serve as the SaveAs format
            ' in CopyRasterFile. Any other format becomes "Invalid", and the raster is then
            ' neither copied nor added.
            If (rasterDataSet.Format = "GRID") Then
                rasterFormat = "GRID"
            ElseIf (rasterDataSet.Format = "TIFF") Then
                rasterFormat = "TIFF"
            ElseIf (rasterDataSet.Format = "IMAGINE Image") Then
                rasterFormat = "IMAGINE Image"
            ElseIf (rasterDataSet.Format = "MrSID") Then
                rasterFormat = "MrSID"
            Else
                rasterFormat = "Invalid"
            End If

            CopyRasterFile(strLayerName, strRasterDirectory, strRasterFileName, pApp, rasterFormat)
            If Not (rasterFormat = "Invalid") Then
                Dim pRasterTempDirectory As String = "C:\temp\Launch3DView"
                Dim pRasterTempWSp As IRasterWorkspace
                pRasterTempWSp = CType(pWSFactory.OpenFromFile(pRasterTempDirectory, 0), _
                                            IRasterWorkspace)
                ' For MrSID, the temp copy comes from the ArcPad export, and it is opened with
                ' ".sid" appended to the name. The other formats keep the source file name
                ' written by SaveAs.
                If (rasterFormat = "MrSID") Then
                    strRasterFileName = strRasterFileName & ".sid"
                End If
                Dim strTempRasterFullName As String = pRasterTempDirectory & "/" & strRasterFileName

                Dim tempLayer As IRasterLayer
                tempLayer = CType(pFact.Create("esriDataSourcesRaster.Rasterlayer"), _
                      IRasterLayer)


                tempLayer.CreateFromFilePath(strTempRasterFullName)
                pAnScene.AddLayer(tempLayer, False)
                Dim lyrCount As Integer = pAnScene.LayerCount
                ' After the move the temp layer is at index lyrCount - 1, so the GRID check
                ' below hides that same layer.
                pAnScene.MoveLayer(tempLayer, lyrCount - 1)
                ' GRID copies are added to the scene but left hidden.
                If (rasterFormat = "GRID") Then
                    pAnScene.Layer(lyrCount - 1).Visible = False
                End If
            End If
        Catch ex As Exception
            MsgBox("Unable to copy and add raster layers to ArcScene. Please close ArcScene and retry again.")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the shapefile strShapeFileName from strShapeDirectory to the top of the scene,
    ''' drawn with the given renderer.
    ''' </summary>
    Public Sub AddShape(ByVal pDoc As IDocument, ByVal pApp As IApplication, ByVal strShapeDirectory As String, _
    ByVal strShapeFileName As String, ByVal fLayerRenderer As IFeatureRenderer)
        Dim pSxDoc As ISxDocument
        Dim pAnScene As IScene
        pSxDoc = CType(pDoc, ISxDocument)
        pAnScene = pSxDoc.Scene

        If Not pApp.Visible Then
            pApp.Visible = True
        End If

        Dim pFact As IObjectFactory
        pFact = CType(pApp, IObjectFactory)

        pSxDoc = CType(pDoc, ISxDocument)
        pAnScene = pSxDoc.Scene

        If Not pApp.Visible Then
            pApp.Visible = True
        End If
        Dim pWorkspaceFact As IWorkspaceFactory
        pWorkspaceFact = CType(pFact.Create("esriDataSourcesFile.ShapeFileWorkspaceFactory"), IWorkspaceFactory)

        Dim pFWSp As IFeatureWorkspace
        pFWSp = CType(pWorkspaceFact.OpenFromFile(strShapeDirectory, 0), IFeatureWorkspace)
        Dim shpiFullName As String
        ' Create a feature layer. 
        Dim slayer As IGeoFeatureLayer
        slayer = New FeatureLayer
        Dim slayer2 As IFeatureLayer
        Dim shpiTable As ITable

        shpiFullName = strShapeDirectory & "\" & strShapeFileName & ".shp"
        slayer = CType(pFact.Create("esriCarto.featureLayer"), IGeoFeatureLayer)
        ' The shapefile must already be in strShapeDirectory. For map layers, CopyFeatureLayer
        ' wrote it there during FindLayerPath.
        slayer.FeatureClass = pFWSp.OpenFeatureClass(strShapeFileName & ".shp")
        ' The scene layer is named from the feature class alias, not from the name shown in
        ' the map.
        slayer.Name = slayer.FeatureClass.AliasName
        slayer.Renderer = fLayerRenderer
        slayer2 = slayer
        shpiTable = CType(slayer, ITable)
        pAnScene.AddLayer(slayer, False)
        pAnScene.MoveLayer(slayer, 0)

    End Sub

    ''' <summary>
    ''' Exports the map raster layer named like layer2copy through the ArcPad extension into
    ''' C:/temp/Launch3DView, clipped to the current view.
    ''' </summary>
    Public Sub CopyRasterLayer(ByRef layer2copy As IRasterLayer)

        Dim lWindowStyle As Long
        Dim numberOfFiles As Long
        Try
            'Interop the UID type as seen in VBA
            Dim pArcPadUID As UID
            pArcPadUID = New UID
            pArcPadUID.Value = "editorExt.ArcPadExtension"
            'pArcPad is reassigned as an IArcPadExtension 
            Dim pArcPad As IArcPadExtension
            pArcPad = CType(gl_pMxApp.FindExtensionByCLSID(pArcPadUID), IArcPadExtension)

            Dim strDefaultMessage As String = ""
            'IArcPadDataTransfer interface is an attribute of pArcPad extension
            Dim pArcPadTrans As IArcPadTransaction
            'pArcPadTrans is reassigned as an IArcPadTransaction 
            pArcPadTrans = CType(pArcPad, IArcPadTransaction)
            'sets the path for the output file
            Dim strLocalPath As String = "C:/temp/Launch3DView"
            'Controls the size of the window that appears in ArcScene 
            Dim lWidth As Long = 130
            Dim lHeight As Long = 130

            pArcPadTrans.SetFormSize(lWidth, lHeight)
            Dim pColl As ArrayList

            Dim pMap As IMap
            'References the map and each individual layer that is exported
            pMap = pMxDoc.FocusMap
            Dim pBasicMap As IBasicMap
            Dim pActiveView As IActiveView
            pBasicMap = CType(pMap, IBasicMap)
            pActiveView = CType(pMap, IActiveView)


            Dim pOrigEnv As IEnvelope
            pOrigEnv = pActiveView.Extent

            Dim pOutSP As ISpatialFilter
            Dim pQF As IQueryFilter
            pOutSP = New SpatialFilter
            pQF = New QueryFilter

            Dim pName As IName
            Dim strAppName As String = "3DView-Raster"


            Dim strPath As String = ""

            'Creates data transfer object
            Dim pDataTransfer As IArcPadDataTransfer
            ' This session is opened with True, while the feature export opens it with False.
            pDataTransfer = pArcPadTrans.CreateDataTransferSession(True, pBasicMap, strLocalPath)


            ' The UID value is replaced to filter the map's layers by type; only layers of
            ' that type are compared by name with layer2copy.
            pArcPadUID.Value = "{D02371C7-35F7-11D2-B1F2-00C04F8EDEFF}"
            'Chooses the type of layers that should be exported 
            Dim pRasterLayers As IEnumLayer
            pRasterLayers = pMap.Layers(pArcPadUID, True)


            Dim bLayerExported As Boolean


            Dim pLayer As ILayer
            Dim pSelSet As ISelectionSet
            Dim pFL As IFeatureLayer
            Dim pFC As IFeatureClass
            Dim pFCN As IFeatureClassName
            Dim pDS As IDataset
            Dim pQueryDef As IFeatureLayerDefinition


            If Not (pRasterLayers Is Nothing) Then
                'Selects all features based on what was chosen
                pRasterLayers.Reset()
                pLayer = pRasterLayers.Next

                Do While Not (pLayer Is Nothing)

                    If layer2copy.Name = pLayer.Name Then
                        ' The raster is exported clipped to the extent the map view had when
                        ' this method was called.
                        pDataTransfer.CopyoutRaster(pLayer, pOrigEnv, strPath)
                    End If

                    'If the layer is not exported without error - shows message 
                    If numberOfFiles = 0 Then
                        bLayerExported = True
                    Else
                        numberOfFiles = 0
                    End If

                    'Gets next layer available if any and tries again
                    pLayer = pRasterLayers.Next
                Loop
            End If
            'Flushes the memory
            pDataTransfer.Flush()

            'Message to show if no layers are exported or error free
            If Not bLayerExported Then

                MsgBox("No layers were exported for ArcPad.", MsgBoxStyle.Exclamation, strAppName)
                Exit Sub
            End If

        Catch ex As Exception



            Dim lErrNumber As Long
            Dim strErrDes As String = ""

            ' All three cases show the same number-and-description message box.
            Select Case Err.Number

                'Errors relating to user requests

                Case (-2147221247) To (-2147221242)
                    lErrNumber = Err.Number
                    strErrDes = Err.Description
                    MsgBox(Err.Number & vbCrLf & Err.Description, vbOKOnly + vbCritical, "Error")

                Case -2147467259

                    MsgBox(Err.Number & vbCrLf & Err.Description, vbOKOnly + vbCritical, "Error")

                Case Else

                    MsgBox(Err.Number & vbCrLf & Err.Description, vbOKOnly + vbCritical, "Error")

            End Select

        End Try
    End Sub

    ''' <summary>
    ''' Exports the map feature layer named like layer2copy through the ArcPad extension as a
    ''' shapefile in C:\temp\Launch3DView. Only features in the current view that pass the
    ''' definition query are written. Returns False when the layer was not exported.
    ''' </summary>
    Public Function CopyFeatureLayer(ByRef layer2copy As IFeatureLayer) As Boolean

        Dim lWindowStyle As Long
        Dim numberOfFiles As Long
        Try
            'Interop the UID type as seen in VBA
            Dim pArcPadUID As UID
            pArcPadUID = New UID
            pArcPadUID.Value = "editorExt.ArcPadExtension"
            'pArcPad is reassigned as an IArcPadExtension 
            Dim pArcPad As IArcPadExtension
            pArcPad = CType(gl_pMxApp.FindExtensionByCLSID(pArcPadUID), IArcPadExtension)

            'IArcPadDataTransfer interface is an attribute of pArcPad extension
            Dim pArcPadTrans As IArcPadTransaction
            'pArcPadTrans is reassigned as an IArcPadTransaction 
            pArcPadTrans = CType(pArcPad, IArcPadTransaction)
            'sets the path for the output file
            Dim strLocalPath As String = "C:\temp\Launch3DView"
            'Controls the size of the window that appears in ArcScene 
            Dim lWidth As Long = 130
            Dim lHeight As Long = 130

            pArcPadTrans.SetFormSize(lWidth, lHeight)
            Dim pColl As ArrayList

            Dim pMap As IMap
            'References the map and each individual layer that is exported
            pMap = pMxDoc.FocusMap
            Dim pBasicMap As IBasicMap
            Dim pActiveView As IActiveView
            pBasicMap = CType(pMap, IBasicMap)
            pActiveView = CType(pMap, IActiveView)


            Dim pOrigEnv As IEnvelope
            pOrigEnv = pActiveView.Extent

            Dim pOutSP As ISpatialFilter
            Dim pQF As IQueryFilter
            pOutSP = New SpatialFilter
            pQF = New QueryFilter

            Dim pName As IName
            Dim strAppName As String = "3DView"


            Dim strPath As String = ""

            'Creates data transfer object
            Dim pDataTransfer As IArcPadDataTransfer
            ' The session writes into strLocalPath, which DetermineIfDirectoryExists has
            ' already emptied for this run.
            pDataTransfer = pArcPadTrans.CreateDataTransferSession(False, pBasicMap, strLocalPath)


            pArcPadUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
            'Chooses the type of layers that should be exported 
            Dim pFeatLayers As IEnumLayer
            pFeatLayers = pMap.Layers(pArcPadUID, True)


            Dim bLayerExported As Boolean


            Dim pLayer As ILayer
            Dim pSelSet As ISelectionSet
            Dim pFL As IFeatureLayer
            Dim pFC As IFeatureClass
            Dim pFCN As IFeatureClassName
            Dim pDS As IDataset
            Dim pQueryDef As IFeatureLayerDefinition


            If Not (pFeatLayers Is Nothing) Then
                'Selects all features based on what was chosen
                pFeatLayers.Reset()
                pLayer = pFeatLayers.Next

                Do While Not (pLayer Is Nothing)

                    If pLayer.Name = layer2copy.Name Then

                        pFL = CType(pLayer, IFeatureLayer) 'Dynamic cast

                        'Keeps all features within the current view extent
                        pOutSP.Geometry = pOrigEnv
                        pOutSP.GeometryField = pFL.FeatureClass.ShapeFieldName
                        pOutSP.SpatialRel = esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects

                        'Applies a query filter based on the layers current definition query if any
                        pQueryDef = CType(pFL, IFeatureLayerDefinition)
                        ' The spatial selection does not apply the definition query. It is
                        ' carried separately in pQF so that CopyoutFeatures can apply it.
                        pQF.WhereClause = pQueryDef.DefinitionExpression
                        pFC = pFL.FeatureClass 'Dynamic cast
                        ' An ID set is enough here: CopyoutFeatures receives the selected
                        ' object IDs together with the layer.
                        pSelSet = pFC.Select(pOutSP, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionNormal, Nothing)  'Dynamic Cast
                        pDS = CType(pFC, IDataset)
                        pDataTransfer.CopyoutFeatures(pLayer, pQF, pSelSet, False, False, "", strPath)

                        'If the layer is not exported without error - shows message 
                        If Not numberOfFiles = 0 Then
                            MsgBox(numberOfFiles, MsgBoxStyle.Exclamation, pFL.Name & " not exported")
                            numberOfFiles = 0
                        Else
                            bLayerExported = True
                        End If
                    End If

                    'Gets next layer available if any and tries again
                    pLayer = pFeatLayers.Next
                Loop
            End If
            'Flushes the memory
            pDataTransfer.Flush()

            'Message to show if no layers are exported or error free
            If Not bLayerExported Then

                MsgBox("No layers were exported for 3D Viewing.", MsgBoxStyle.Exclamation, strAppName)
                Return False

            End If
            Return True

        Catch ex As Exception
            Dim lErrNumber As Long
            Dim strErrDes As String

            ' Err is filled from the caught exception. The first case shows no message, so those
            ' failures pass silently; a failed output and other errors are shown.
            Select Case Err.Number

                'Errors relating to user requests
                Case (-2147221247) To (-2147221242)
                    lErrNumber = Err.Number
                    strErrDes = Err.Description

                Case -2147467259
                    'The data could not be output.
                    MsgBox(Err.Number & vbCrLf & Err.Description, vbOKOnly + vbCritical, "Error")

                Case Else

                    MsgBox(Err.Number & vbCrLf & Err.Description, vbOKOnly + vbCritical, "Error")

            End Select

        End Try
        Return False
    End Function

    '   This procdure performs a zoom to the list of layers that includes:
    '       Gets a list of scene layers
    '       Gets the extents of each layer.
    '       Compounds the extents, may include current Z bounds if applicable
    '       Sets the current scene extents (not camera expressly) to include the described extent
    Public Sub ZoomToSelectedLayers()
        Try

            Dim pSpecEnvelope As IEnvelope, lcv As Integer, pLayer As ILayer, _
                       pSxEnvelope As IEnvelope
            Dim xMax As Double, xMin As Double, yMax As Double, yMin As Double
            Dim zMax As Double, zMin As Double

            Dim pExtArray As IArray = GetDocLayers()
            If pExtArray Is Nothing Then Exit Sub
            If pExtArray.Count < 1 Then Exit Sub

            pSpecEnvelope = New EnvelopeClass
            pSxEnvelope = New EnvelopeClass
            Dim bUseZ As Boolean = True

            ' The first layer seeds the min and max values, which is why an empty array
            ' returns above. XY comes from each layer's area of interest, and Z from its
            ' extent in the scene graph.
            pLayer = pExtArray.Element(0)
            With pLayer.AreaOfInterest
                xMin = .XMin
                xMax = .XMax
                yMin = .YMin
                yMax = .YMax
                If bUseZ Then
                    With m_pSxDoc.Scene ' point the session at the current scene
                        pSpecEnvelope = .SceneGraph.OwnerExtent(pLayer, False) ' get the current scene z-extent
                        zMax = pSpecEnvelope.ZMax
                        zMin = pSpecEnvelope.ZMin ' and store at min/max
                    End With
                End If
            End With


            ' The extents are combined by union, for example X spans 0 to 10 and 5 to 20 give
            ' 0 to 20.
            For lcv = 1 To pExtArray.Count - 1 ' cycle thru all extents
                pLayer = pExtArray.Element(lcv) 'most optimum would be to compound the extents:
                With pLayer.AreaOfInterest
                    If .XMax > xMax Then xMax = .XMax
                    If .XMin < xMin Then xMin = .XMin
                    If .YMax > yMax Then yMax = .YMax
                    If .YMin < yMin Then yMin = .YMin
                    If bUseZ Then
                        pSpecEnvelope = m_pSxDoc.Scene.SceneGraph.OwnerExtent(pLayer, False) ' get the current scene z-extent
                        If pSpecEnvelope.ZMax > zMax Then zMax = pSpecEnvelope.ZMax
                        If pSpecEnvelope.ZMin < zMin Then zMin = pSpecEnvelope.ZMin
                    End If
                End With
            Next

            ' The envelope is made Z-aware before ZMin and ZMax are set, so that it keeps the
            ' Z range passed to SetDefaultsMBB.
            With CType(pSxEnvelope, IZAware)
                .ZAware = True ' add ZAware compound envelope
            End With
            With pSxEnvelope
                .XMin = xMin
                .XMax = xMax
                .YMin = yMin
                .YMax = yMax

                .ZMin = zMin
                .ZMax = zMax
            End With
            ' bUseZ is always True here, so the camera is always reset to the combined box.
            If bUseZ Then
                m_pSxDoc.Scene.SceneGraph.ActiveViewer.Camera.SetDefaultsMBB(pSxEnvelope)
            Else


                Exit Sub
            End If


            RefreshDocument() ' set defaults and invalidate old selection


        Catch ex As Exception
            MsgBox("ZoomToSelectedLayers_ERR: " & Err.Description)
        End Try
    End Sub

    Public Sub RefreshDocument(Optional ByVal bInvalidateSelection As Boolean = True)
        Try
            With m_pSxDoc
                ' Passing the active viewer limits the invalidation to that viewer. The
                ' selection is invalidated too unless False is passed.
                .Scene.SceneGraph.Invalidate(.Scene.SceneGraph.ActiveViewer, True, bInvalidateSelection)
                .Scene.SceneGraph.RefreshViewers()
            End With
        Catch ex As Exception
            MsgBox("RefreshDocument_ERR: " & Err.Description)
        End Try
    End Sub

    'This procedure returns an array of ILayers available in the current ArcScene object
    Private Function GetDocLayers(Optional ByVal bOnlySelected As Boolean = False) As IArray
        Try
            Dim lcv As Integer
            Dim pArray As IArray = New ArrayClass
            Dim pSxDoc As ISxDocument
            pSxDoc = m_pSxDoc
            With pSxDoc.Scene
                Dim pTmpArray As IArray = New ArrayClass
                '''''Do not select last layer in the array since the layer is a DTED Layer
                If .LayerCount > 1 Then
                    For lcv = 0 To .LayerCount - 2
                        pTmpArray.Add(.Layer(lcv))
                    Next
                Else
                    For lcv = 0 To .LayerCount - 1
                        pTmpArray.Add(.Layer(lcv))
                    Next
                End If
                pArray = pTmpArray
            End With
            Return pArray
        Catch ex As Exception
            MsgBox("GetDocLayers_ERR: " & Err.Description)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a view-clipped copy of the named raster layer into C:\temp\Launch3DView; MrSID
    ''' rasters are handed to CopyRasterLayer instead.
    ''' </summary>
    Public Sub CopyRasterFile(ByVal strLayerName As String, ByVal strRasterInPath As String, ByVal strRasterFileName As String, ByVal pApp As IApplication, ByVal strRasterFormat As String)
        Dim pRasterWSFact As IWorkspaceFactory
        Dim pInWSp As IRasterWorkspace
        Dim strRasterOutDirectory As String
        Dim pOutWSp As IRasterWorkspace
        Dim pRasterDS As IRasterDataset
        Dim pSaveAs As ISaveAs
        Dim pWSFact As IWorkspaceFactory
        Try
            If strRasterFormat = "Invalid" Then
                MsgBox("Please use ESRI GRID, TIFF, IMAGINE or MrSID raster formats")
            Else
                pRasterWSFact = New RasterWorkspaceFactory
                strRasterOutDirectory = "C:\temp\Launch3DView"
                ' Nothing is copied, and no message is shown, unless the source folder opens
                ' as a raster workspace and the dataset reports that it can be copied.
                If pRasterWSFact.IsWorkspace(strRasterInPath) Then
                    ' Setup input and output raster workspaces.
                    pInWSp = CType(pRasterWSFact.OpenFromFile(strRasterInPath, 0), _
                     IRasterWorkspace)
                    pRasterDS = pInWSp.OpenRasterDataset(strRasterFileName)
                    If pRasterDS.CanCopy() = True Then 'dyn cast
                        pWSFact = New RasterWorkspaceFactory
                        pOutWSp = CType(pWSFact.OpenFromFile(strRasterOutDirectory, 0), _
                        IRasterWorkspace)
                        'Get extent from MapExtent if raster is of format SID
                        Dim pFeatLayer As IFeatureLayer
                        Dim pLayer As ILayer
                        Dim pDataset As IRasterLayer
                        Dim pRasterLayer As IRasterLayer
                        Dim pArcAndLayerName As IName
                        Dim pCompLayer As ICompositeLayer
                        Dim pMap As IMap
                        Dim pUID As IUID
                        Dim pClipEnv As IEnvelope = New EnvelopeClass
                        ' The clip uses the map view extent at the moment of the copy, the
                        ' same extent that CopyFeatureLayer uses for vector data.
                        pClipEnv = pMxDoc.ActiveView.Extent


                        ' The MrSID extent is kept in m_pMapExtent; MrSID rasters are exported
                        ' through ArcPad instead of being clipped and saved.
                        If strRasterFormat.Equals("MrSID") Then
                            m_pMapExtent = pClipEnv
                        End If

                        Dim strOutRaster As String
                        strOutRaster = strRasterOutDirectory & "\" & strRasterFileName
                        pUID = New UID
                        pMap = pMxDoc.FocusMap
                        pUID.Value = "{D02371C7-35F7-11D2-B1F2-00C04F8EDEFF}"
                        Dim pRasterLayers As IEnumLayer
                        pRasterLayers = pMap.Layers(pUID, True)

                        If Not (pRasterLayers Is Nothing) Then
                            pRasterLayers.Reset()
                            pLayer = pRasterLayers.Next
                            Do While Not (pLayer Is Nothing)
                                ' Layers are matched by their map display name, and the first
                                ' match ends the loop.
                                If pLayer.Name = strLayerName Then
                                    Dim pRasterStore As IRasterDataset
                                    Dim pDS As IDataset
                                    pDS = CType(pLayer, IDataset)
                                    pRasterLayer = CType(pLayer, IRasterLayer)
                                    If strRasterFormat = "MrSID" Then
                                        CopyRasterLayer(pRasterLayer)
                                        Exit Do
                                    Else
                                        Dim pRasterGeoProc As IRasterGeometryProc
                                        Dim pRaster As IRaster = pRasterLayer.Raster
                                        pRasterGeoProc = New RasterGeometryProc
                                        ' The clip is applied to the layer's IRaster object,
                                        ' and the SaveAs below writes that clipped raster
                                        ' under the source file name and format.
                                        pRasterGeoProc.Clip(pClipEnv, pRaster)
                                        pSaveAs = CType(pRaster, ISaveAs)
                                        pSaveAs.SaveAs(strRasterFileName, pOutWSp, strRasterFormat)
                                        Exit Do
                                    End If

                                End If
                                pLayer = pRasterLayers.Next
                            Loop
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

            MsgBox("Unable to Copy Raster File.")

        End Try
    End Sub


End Class
