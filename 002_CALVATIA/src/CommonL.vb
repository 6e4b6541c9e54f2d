' Implements a window that finds pairs of polygons, one from each of two chosen feature layers,
' that share an edge within a distance tolerance, and lists the pairs whose key values disagree
' with the usual pairing. On load it lists the polygon layers that carry a MUSYM field, reads the
' search-area mode from a dockable window's data, and builds the search area. btnSearch_Click sets
' the tolerance and runs the search. The search collects layer-2 features into shared parallel
' arrays, tests each layer-1 feature against them, counts how often each pair of key values
' occurs, and fills two grids. Clicking grid rows zooms the map to the pair and selects it, and a
' right click opens an editor that writes a new key value to one feature.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto

Public Class CommonL
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pMap is taken from the document's focus map on load and is reused for clearing the selection
    ''' in the grid handlers.
    ''' </summary>
    Private pMap As IMap
    Private sSearchKey As String

    Private pFLayer1 As IFeatureLayer
    Private pFLayer2 As IFeatureLayer

    ''' <summary>
    ''' Holds the candidate layers in the same order as the cbSurvey1 items, so a combo index picks
    ''' the layer directly; pFLayerList2 does the same for cbSurvey2.
    ''' </summary>
    Private pFLayerList(64) As IFeatureLayer
    Private pFLayerList2(64) As IFeatureLayer

    ''' <summary>
    ''' Parallel arrays describing layer-2 features: entry i of the geometry, key text and id arrays
    ''' belong to the same feature. Only the first iFeatureListCnt entries are valid, and
    ''' BuildFeatureList may reallocate all three.
    ''' </summary>
    Private pFeatureList(1023) As IGeometry4
    Private sFeatureSym(1023) As String
    Private iFeatureFid(1023) As Integer
    Private iFeatureListCnt As Integer
    ''' <summary>
    ''' The highest usable index of the three arrays above; BuildFeatureList raises it when it
    ''' enlarges them.
    ''' </summary>
    Private iFeatureListMaxIndex As Integer = 1023

    Private pFeatureList1(1023) As IGeometry4
    Private sFeatureSym1(1023) As String
    Private iFeatureFid1(1023) As Integer
    Private iFeatureListCnt1 As Integer
    Private iFeatureListMaxIndex1 As Integer = 1023

    ''' <summary>
    ''' Row count of the polygon grid, used as the loop bound by the grid click and mouse handlers;
    ''' it is 0 when the grid is empty.
    ''' </summary>
    Private iTableSize As Integer
    Private pSymbolTable As System.Data.DataTable
    ''' <summary>
    ''' Set by btnSearch_Click in map units and used for the extent gap, edge length and overlap
    ''' width tests.
    ''' </summary>
    Private dTolerance As Double

    ''' <summary>
    ''' pFeatureToModify and pFeatureLayerModify are chosen in cbEditSymbols_SelectedIndexChanged
    ''' and then written in btnNewOk_Click, so a symbol must be picked before OK can store anything.
    ''' </summary>
    Private pFeatureToModify As IFeature
    Private pFeatureLayerModify As IFeatureLayer

    ''' <summary>
    ''' iDataRowToChange is the grid row from the last right click; iDataRowItem is the grid column
    ''' to overwrite, 1 for the layer-1 key and 3 for the layer-2 key.
    ''' </summary>
    Private iDataRowToChange As Integer
    Private iDataRowItem As Integer
    ''' <summary>
    ''' Ids of the two features in the right-clicked row: index 0 for layer 1, index 1 for layer 2.
    ''' </summary>
    Private iEditSymbolFid(1) As Integer

    ''' <summary>
    ''' Data of the inspector dockable window; its AOIMode decides how the search area is built,
    ''' both on load and at search time.
    ''' </summary>
    Private items As EditToolbar.QCItemList

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Prepares the form: fills the layer list, picks the first search key, reads the dockable
    ''' window data, and, for the full or visible extent modes, turns that extent into the search
    ''' polygon. For the selected-features mode, the area is built later from the selections.
    ''' </summary>
    Private Sub CommonL_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set the form to stay on top of arcmap
        If Windows.Forms.Form.ActiveForm IsNot Nothing Then
            Windows.Forms.Form.ActiveForm.TopMost = True
        End If

        pMap = pMxDocument.FocusMap
        BuildDomainList(pMap)
        ' Setting the index can itself raise cbSearchKey_SelectedIndexChanged, but the key is also
        ' assigned on the next line so it is set even when the index did not change.
        cbSearchKey.SelectedIndex = 0
        sSearchKey = cbSearchKey.SelectedItem

        ' Get the inspection window items list if it should be used
        Dim dwUID As UID
        dwUID = New UIDClass
        dwUID.Value = "EditToolbar.QCErrorInspectorWindow"

        Dim dwm As IDockableWindowManager
        dwm = pApplication
        Dim dw As IDockableWindow
        dw = dwm.GetDockableWindow(dwUID)
        ' UserData is taken as the inspector's item list; the code reads AOIMode from it both here
        ' and in PopulateWithCommonEdgePolygons.
        items = dw.UserData

        ' Set the symbol search area of interest
        If items.AOIMode = EditToolbar.QCAOIModes.FullExtent Then
            pExtentPolygon = Illegal.CreateAPolygonFromExtent(pMxDocument.ActiveView.FullExtent)
        ElseIf items.AOIMode = EditToolbar.QCAOIModes.VisibleExtent Then
            pExtentPolygon = Illegal.CreateAPolygonFromExtent(pMxDocument.ActiveView.Extent)
        End If

    End Sub

    ''' <summary>
    ''' Builds the empty pair-count table. Its first two column names come from the current search
    ''' key with the suffixes 1 and 2, so they follow whatever key is selected when a search starts.
    ''' Column 2 holds the count.
    ''' </summary>
    Private Function CreateSymbolTable() As System.Data.DataTable
        Dim pDataTable As System.Data.DataTable

        pDataTable = New System.Data.DataTable()
        pDataTable.Columns.Add(New System.Data.DataColumn(sSearchKey & "1", GetType(String)))
        pDataTable.Columns.Add(New System.Data.DataColumn(sSearchKey & "2", GetType(String)))
        pDataTable.Columns.Add(New System.Data.DataColumn("Count", GetType(Int32)))
        Return pDataTable
    End Function

    ' This sub fills the combo boxes with search layers
    Private Sub BuildDomainList(ByVal pM As IMap)
        Dim i As Integer
        Dim iListCnt As Integer = 0
        Dim sList(128) As String

        ' iListCnt starts at 0, and BuildDomainListBuffer appends to both buffers and raises the
        ' count.
        BuildDomainListBuffer(pFLayerList, sList, iListCnt, pM)

        For i = 0 To iListCnt - 1
            cbSurvey1.Items.Add(sList(i))
        Next

        ' A pair needs two different layers, so the second box is enabled only when at least two
        ' candidate layers exist.
        If iListCnt > 1 Then
            cbSurvey2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Flattens the map's layers and keeps those whose class has a MUSYM field and whose first
    ''' feature is a polygon, appending name and layer at the same index in the two buffers. A layer
    ''' whose name is already listed is skipped, so the first layer with a given name wins. The
    ''' count is by reference and must match the entries already in the buffers.
    ''' </summary>
    Public Shared Sub BuildDomainListBuffer(ByRef pFLayerList() As IFeatureLayer, ByRef sBuffer() As String, ByRef iCnt As Integer, ByVal pM As IMap)
        'For a soils eam data source we will test the feature layer data 
        'source for having one each of - fieldname eg SSURGO
        'and MUSYM field and a polygon geometry type.

        Dim i As Integer
        Dim iMUSYM As Integer
        Dim j As Integer = 0

        Dim pCTable As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pFeature As IFeature

        Dim pFL As IFeatureLayer
        Dim pFLayerList_stage(128) As IFeatureLayer
        Dim iCount As Integer = 0

        BuildFeatureLayerList(pM, pFLayerList_stage, iCount)

        For i = 0 To iCount - 1
            pFL = pFLayerList_stage(i)
            pCTable = pFL.FeatureClass

            iMUSYM = pCTable.FindField("MUSYM")

            If iMUSYM <> -1 Then   ' we did find the table
                pCursor = pCTable.Search(Nothing, False)
                ' Only the first feature's geometry type is checked; a class with no features is
                ' left out.
                pFeature = pCursor.NextFeature

                If Not pFeature Is Nothing AndAlso pFeature.Shape.GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then

                    If iCnt = 0 Then   ' hey this must be our first one
                        iCnt = 1
                        sBuffer(0) = pFL.Name
                        pFLayerList(0) = pFL

                    Else    ' ok we need look to see if this layer is in the list yet
                        ' Scans the names already kept and appends only when the last entry is
                        ' reached without a match. With [A, B] kept and layer C, j=0 and j=1 miss,
                        ' j=1 is the last, so C goes in at index 2 and the count becomes 3.
                        For j = 0 To iCnt - 1
                            If pFL.Name = sBuffer(j) Then
                                Exit For
                            ElseIf j = iCnt - 1 Then  ' ok our current layer is not in our list. 
                                sBuffer(iCnt) = pFL.Name
                                pFLayerList(iCnt) = pFL
                                iCnt = iCnt + 1
                                Exit For
                            End If
                        Next

                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Starts the layer walk at the map's top-level layers; iCount is by reference and grows with
    ''' every feature layer found.
    ''' </summary>
    Public Shared Sub BuildFeatureLayerList(ByVal pM As IMap, ByRef pLayerList() As IFeatureLayer, ByRef iCount As Integer)
        Dim i As Integer
        For i = 0 To pM.LayerCount - 1
            ProcessOneLayer(pM.Layer(i), pLayerList, iCount)
        Next
    End Sub

    ''' <summary>
    ''' Recurses into group layers so nested feature layers are listed in drawing order; layers that
    ''' are neither group nor feature layers are ignored.
    ''' </summary>
    Public Shared Sub ProcessOneLayer(ByVal pLayer As ILayer, ByRef pLayerList() As IFeatureLayer, ByRef iCount As Integer)
        If TypeOf pLayer Is IGroupLayer Then
            Dim i As Integer
            Dim pgLayer As ICompositeLayer

            pgLayer = pLayer
            For i = 0 To pgLayer.Count - 1
                ProcessOneLayer(pgLayer.Layer(i), pLayerList, iCount)
            Next
        ElseIf TypeOf pLayer Is IFeatureLayer Then
            pLayerList(iCount) = pLayer
            iCount = iCount + 1
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the second list from every layer except the one chosen first, keeping pFLayerList2
    ''' parallel to the new items.
    ''' </summary>
    Private Sub cbSurvey1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSurvey1.SelectedIndexChanged
        Dim k As Integer
        Dim j As Integer = 0

        If cbSurvey1.Text <> "" Then
            cbSurvey2.Items.Clear()
            cbSurvey2.Text = ""

            ' Works because cbSurvey1 items were added in the same order as pFLayerList.
            pFLayer1 = pFLayerList(cbSurvey1.SelectedIndex)

            ' With layers [A, B, C] and B chosen, cbSurvey2 gets [A, C] and pFLayerList2 gets A at
            ' 0 and C at 1, so cbSurvey2 index 1 maps to C.
            For k = 0 To cbSurvey1.Items.Count - 1
                If k <> cbSurvey1.SelectedIndex Then
                    cbSurvey2.Items.Add(cbSurvey1.Items(k))
                    pFLayerList2(j) = pFLayerList(k)
                    j = j + 1
                End If
            Next
        End If
    End Sub

    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click
        ' Disposing closes the form.
        Me.Dispose()
    End Sub

    Private Sub cbSearchKey_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSearchKey.SelectedIndexChanged
        If cbSearchKey.Text <> "" Then
            ' The new key is only read at the next search, where it names the table columns and
            ' picks the field in both layers.
            sSearchKey = cbSearchKey.SelectedItem
        End If
    End Sub

    Private Sub cbSurvey2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSurvey2.SelectedIndexChanged
        If cbSurvey2.Text <> "" Then
            ' The index is looked up in pFLayerList2, which cbSurvey1_SelectedIndexChanged keeps
            ' aligned with these items.
            pFLayer2 = pFLayerList2(cbSurvey2.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Creates the result table, fills it through PopulateWithCommonEdgePolygons, and binds it to
    ''' the polygon grid, or clears the grid when no pairs were found.
    ''' </summary>
    Private Sub BuildCommonEdgeFeatureList()
        Dim pDataTable As System.Data.DataTable
        Dim pDataSet As System.Data.DataSet

        pDataTable = New System.Data.DataTable()
        ' Column positions matter: the grid handlers read the layer-1 id at 0, the layer-1 key at
        ' 1, the layer-2 id at 2 and the layer-2 key at 3.
        pDataTable.Columns.Add(New System.Data.DataColumn("FID1", GetType(Int32)))
        pDataTable.Columns.Add(New System.Data.DataColumn(sSearchKey & "1", GetType(String)))
        pDataTable.Columns.Add(New System.Data.DataColumn("FID2", GetType(Int32)))
        pDataTable.Columns.Add(New System.Data.DataColumn(sSearchKey & "2", GetType(String)))

        pDataTable.TableName = "Identified Polygons"

        PopulateWithCommonEdgePolygons(pMap, pDataTable)

        If pDataTable.Rows.Count > 0 Then
            pDataSet = New System.Data.DataSet()
            pDataSet.Tables.Add(pDataTable)

            ' Recorded so the click handlers loop over exactly the rows shown.
            iTableSize = pDataTable.Rows.Count

            dgPolygons.DataSource = pDataSet
            ' The data set holds one table, so its one parent row is all there is to expand (Expand(-1) throws on Mono).
            dgPolygons.Expand(0)
            dgPolygons.NavigateTo(0, pDataTable.TableName)
            dgPolygons.ParentRowsVisible = False
        Else
            ' Clearing the source and zeroing iTableSize stops the click handlers from reading
            ' rows of an earlier search.
            dgPolygons.DataSource = Nothing
            dgPolygons.Refresh()
            iTableSize = 0
        End If
    End Sub

    ''' <summary>
    ''' Builds the search area, clips it to each layer's area of interest, lists layer-2 features
    ''' inside, then tests each layer-1 feature for a shared edge with them. Every match is added to
    ''' dt in key order and also counted per key pair; after counting, rows whose pair is the most
    ''' frequent for their layer-1 key, or pairs the same key on both sides, are removed from dt.
    ''' The count table is shown in the symbol map grid.
    ''' </summary>
    Private Sub PopulateWithCommonEdgePolygons(ByVal pM As IMap, ByRef dt As System.Data.DataTable)
        Dim idx1 As Integer = 0
        Dim k As Integer

        Dim iFidA As Integer
        Dim iFidB As Integer
        Dim r As System.Data.DataRow

        Dim iL1_SearchKeyFld As Integer
        Dim iL1_OIDfld As Integer
        Dim pLongClip As IGeometry4
        Dim pPolyIn As IPolygon4
        Dim pPolyIn2 As IPolygon4
        Dim pSpatialFilter As ISpatialFilter
        Dim pSpatialFilter1 As ISpatialFilter
        Dim pDataTable As System.Data.DataTable
        Dim pTO As ITopologicalOperator3
        Dim sSym1 As String
        Dim sSym2 As String
        Dim pSelLayer1 As IFeatureSelection
        Dim pSelLayer2 As IFeatureSelection
        Dim pSelectionSet1 As ISelectionSet
        Dim pSelectionSet2 As ISelectionSet
        Dim pExtent As IEnvelope
        Dim pFeature As IFeature
        Dim pDataSetF As System.Data.DataSet

        Dim pFeatureCls As IFeatureClass
        Dim pFeatureCursorS As IFeatureCursor = Nothing
        Dim pFeatureCursorS2 As IFeatureCursor = Nothing

        Dim pFeature1 As IFeature

        Dim iFeatureCnt As Integer
        Dim iCnt As Integer
        Dim iPercentComplete As Integer


        If items.AOIMode = EditToolbar.QCAOIModes.SelectedFeatures Then
            ' Get the renge from the selected set
            pSelLayer1 = pFLayer1
            pSelLayer2 = pFLayer2
            pSelectionSet1 = pSelLayer1.SelectionSet
            pSelectionSet2 = pSelLayer2.SelectionSet

            pExtent = Nothing
            ' Both cursors are opened before the count check below, and the extents are then read
            ' from them.
            pSelectionSet1.Search(Nothing, True, pFeatureCursorS)
            pSelectionSet2.Search(Nothing, True, pFeatureCursorS2)
            ' If either layer has no selection the search stops, leaving dt empty so the caller
            ' clears the polygon grid.
            If pSelectionSet1.Count = 0 Or pSelectionSet2.Count = 0 Then
                MsgBox("No features selected in one or both layers.")
                Exit Sub
            End If

            ' loop through the feats in layer1 and build a polygon from their aggregate extents
            pFeature = pFeatureCursorS.NextFeature
            ' Grows one envelope over every selected feature in both layers; the first feature
            ' seeds it and each later extent is unioned in.
            While Not pFeature Is Nothing
                If pExtent Is Nothing Then
                    pExtent = pFeature.Extent
                Else
                    pExtent.Union(pFeature.Extent)
                End If
                pFeature = pFeatureCursorS.NextFeature
            End While
            pFeature = pFeatureCursorS2.NextFeature
            While Not pFeature Is Nothing
                If pExtent Is Nothing Then
                    pExtent = pFeature.Extent
                Else
                    pExtent.Union(pFeature.Extent)
                End If
                pFeature = pFeatureCursorS2.NextFeature
            End While
            pPolyIn = Illegal.CreateAPolygonFromExtent(pExtent)

        Else
            pPolyIn = pExtentPolygon
        End If

        ' pTO keeps pointing at this area polygon, so both intersections below are taken from the
        ' same area even after pPolyIn is reassigned.
        pTO = pPolyIn

        pLongClip = Illegal.CreateAPolygonFromExtent(pFLayer1.AreaOfInterest)
        ' pPolyIn2 is the search area clipped to layer 1's area of interest and is used for the
        ' layer-1 query; pPolyIn, next, is clipped to layer 2's for the layer-2 query.
        pPolyIn2 = pTO.Intersect(pLongClip, esriGeometryDimension.esriGeometry2Dimension)

        pLongClip = Illegal.CreateAPolygonFromExtent(pFLayer2.AreaOfInterest)
        pPolyIn = pTO.Intersect(pLongClip, esriGeometryDimension.esriGeometry2Dimension)

        ' This will create a list of features and their symbols in layer 2 that are within the search area
        pSpatialFilter = Nothing
        pSpatialFilter = New SpatialFilter
        pSpatialFilter.Geometry = pPolyIn
        pSpatialFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

        ' Fills the shared layer-2 arrays that HasACommonEdgeWithLayer2Feature reads for each
        ' layer-1 feature.
        BuildFeatureList(pFLayer2, pSpatialFilter, iFeatureListCnt, sSearchKey, iFeatureListMaxIndex, pFeatureList, sFeatureSym, iFeatureFid)

        ' We will do this search for layer1 separatley because it is easier to loop 
        ' through for comparison purposes
        pFeatureCls = pFLayer1.FeatureClass
        iL1_SearchKeyFld = pFeatureCls.FindField(sSearchKey)
        ' The id field is OBJECTID when present, otherwise FID.
        iL1_OIDfld = pFeatureCls.FindField("OBJECTID")
        If iL1_OIDfld = -1 Then
            iL1_OIDfld = pFeatureCls.FindField("FID")
        End If

        ' The table from an earlier search is not shown again
        pSymbolTable = Nothing
        ' We need to have the specified search item as well as a feature id field in both layers
        If Not (iL1_SearchKeyFld = -1) And Not (iL1_OIDfld = -1) Then

            ' This will create a list of features and their symbols in layer 1 that are within the search area
            pSpatialFilter1 = Nothing
            pSpatialFilter1 = New SpatialFilter
            pSpatialFilter1.Geometry = pPolyIn2
            pSpatialFilter1.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

            ' Get a featurecursor for search features
            pFeatureCls = pFLayer1.FeatureClass
            pFeatureCursorS = pFeatureCls.Search(pSpatialFilter1, False)
            ' Counted with the same filter as the cursor so it can serve as the progress
            ' denominator.
            iFeatureCnt = pFeatureCls.FeatureCount(pSpatialFilter1)
            iCnt = 0

            ' pDataTable collects pair counts kept in key order; pSymbolTable receives the same
            ' rows regrouped by count once all features are done.
            pDataTable = CreateSymbolTable()
            pSymbolTable = CreateSymbolTable()

            ' loop through feature cursor
            pFeature1 = pFeatureCursorS.NextFeature
            sSym2 = ""
            While Not pFeature1 Is Nothing

                sSym1 = Convert.ToString(pFeature1.Value(iL1_SearchKeyFld))
                iFidA = pFeature1.Value(iL1_OIDfld)

                ' On a match, iFidB and sSym2 are set by reference to the first layer-2 feature
                ' found.
                If HasACommonEdgeWithLayer2Feature(pFeature1.Shape, iFidB, sSym2) Then
                    ' Every matched pair raises its count by one, so the counts reflect how often
                    ' each layer-1 key meets each layer-2 key.
                    MatchSymbolPairs(sSym1, sSym2, iFidA, iFidB, pDataTable)

                    r = dt.NewRow
                    r(0) = iFidA
                    r(1) = sSym1
                    r(2) = iFidB
                    r(3) = sSym2

                    InsertIntoTableAlphabetically(dt, r)

                End If

                iCnt = iCnt + 1
                ' The division is done in floating point and then stored as an integer: 3 of 8
                ' features gives 37.5, stored as 38.
                iPercentComplete = (100 * iCnt) / iFeatureCnt

                ' Capped so the label never shows more than 100.
                If iPercentComplete > 100 Then
                    iPercentComplete = 100
                End If
                lbPercentComplete.Text = "Progress: " & Str(iPercentComplete) & "% Complete"
                lbPercentComplete.Update()

                pFeature1 = pFeatureCursorS.NextFeature

            End While

            ' Sort the list of symbol pairs by their counts
            SortSymbolsByCount(pDataTable, pSymbolTable)

            ' pSymbolTable is grouped by layer-1 key with counts ascending, so within a group
            ' every row but the last has a next row with the same key and a count at least as
            ' large. Those rows are marked, while the last of each group, single rows and rows
            ' pairing a key with itself have their pairs removed from dt. For (A, B, 1) and (A, C,
            ' 4), (A, B) is marked and all A-C rows leave dt, so the grid keeps the A-B rows.
            For idx1 = 0 To pSymbolTable.Rows.Count - 1
                If idx1 + 1 < pSymbolTable.Rows.Count Then
                    If pSymbolTable.Rows(idx1).Item(0) = pSymbolTable.Rows(idx1 + 1).Item(0) And _
                        pSymbolTable.Rows(idx1).Item(0) <> pSymbolTable.Rows(idx1).Item(1) And _
                        pSymbolTable.Rows(idx1).Item(2) <= pSymbolTable.Rows(idx1 + 1).Item(2) Then

                        ' The marker replaces the layer-1 key, so in the displayed symbol map
                        ' every less frequent pair shows it instead of the key.
                        pSymbolTable.Rows(idx1).Item(0) = "&&&"
                    Else
                        'remove this from our original table
                        For k = dt.Rows.Count - 1 To 0 Step -1
                            ' Walks dt backward so RemoveAt does not shift rows that are still to
                            ' be checked.
                            If pSymbolTable.Rows(idx1).Item(0) = dt.Rows(k).Item(1) And _
                               pSymbolTable.Rows(idx1).Item(1) = dt.Rows(k).Item(3) Then
                                dt.Rows.RemoveAt(k)
                            End If
                        Next
                    End If
                Else
                    'remove this from our original table
                    For k = dt.Rows.Count - 1 To 0 Step -1
                        ' The last row of the count table has no next row, so it always ends its
                        ' group and its pairs are removed from dt.
                        If pSymbolTable.Rows(idx1).Item(0) = dt.Rows(k).Item(1) And _
                            pSymbolTable.Rows(idx1).Item(1) = dt.Rows(k).Item(3) Then
                            dt.Rows.RemoveAt(k)
                        End If
                    Next
                End If


            Next
            ' Set here because the per-feature figure is rounded and may not reach 100.
            lbPercentComplete.Text = "Progress: 100% Complete"
        End If

        ' Now build a symbol mapping table

        If Not pSymbolTable Is Nothing Then

            ' pSymbolTable is Nothing when either key or id field is missing in layer 1, and empty
            ' when no pair matched; both cases clear the symbol grid.
            If pSymbolTable.Rows.Count > 0 Then

                pDataSetF = New System.Data.DataSet()

                idx1 = pSymbolTable.Rows.Count - 1
                While idx1 > -1
                    If pSymbolTable.Rows(idx1).Item(0) = "&&&" Then
                    End If
                    idx1 = idx1 - 1
                End While

                pDataSetF.Tables.Add(pSymbolTable)

                dgSymbolMap.DataSource = pDataSetF
                ' The data set holds one table, so its one parent row is all there is to expand (Expand(-1) throws on Mono).
                dgSymbolMap.Expand(0)
                dgSymbolMap.NavigateTo(0, pSymbolTable.TableName)
                dgSymbolMap.ParentRowsVisible = False
            Else
                dgSymbolMap.DataSource = Nothing
                dgSymbolMap.Refresh()
            End If
        Else
            'if the symboltable is null (no rows built) 'Set the datasoure to nothing so there is no display
            dgSymbolMap.DataSource = Nothing
            dgSymbolMap.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Resets the list, then stores the geometry, key text and id of each feature the filter
    ''' returns, enlarging the arrays when the count exceeds their capacity. Features whose envelope
    ''' exceeds the VeryLongShape limit are skipped. If the key or id field is missing, the list
    ''' stays empty.
    ''' </summary>
    Public Shared Sub BuildFeatureList(ByVal pFLayer As IFeatureLayer, ByVal pSpatialFilter As ISpatialFilter, ByRef iFeatureListCnt As Integer, ByVal sSearchKey As String, ByRef iFeatureListMaxIndex As Integer, ByRef pFeatureList() As IGeometry4, ByRef sFeatureSym() As String, ByRef iFeatureFid() As Integer)
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureCursorS As IFeatureCursor
        Dim pFeature As IFeature
        Dim iSearchKeyFld As Integer
        Dim iOBJECTID As Integer
        Dim iFeatureCnt As Integer

        ' Get a featurecursor for search features
        pFeatureClass = pFLayer.FeatureClass
        pFeatureCursorS = pFeatureClass.Search(pSpatialFilter, False)
        pFeature = pFeatureCursorS.NextFeature

        iSearchKeyFld = pFeatureClass.FindField(sSearchKey)
        iOBJECTID = pFeatureClass.FindField("OBJECTID")
        If iOBJECTID = -1 Then
            iOBJECTID = pFeatureClass.FindField("FID")
        End If

        ' Reset before the field check so a missing field leaves an empty list rather than stale
        ' entries.
        iFeatureListCnt = 0

        ' We need to have both the item name and an Oid
        If Not (iSearchKeyFld = -1) And Not (iOBJECTID = -1) Then

            iFeatureCnt = pFeatureClass.FeatureCount(pSpatialFilter)

            ' Need to make room in the feature list if we have cause to do so (unlikely)
            If iFeatureCnt > 0 And (iFeatureCnt - 1 > iFeatureListMaxIndex) Then
                iFeatureListMaxIndex = iFeatureCnt - 1
                ReDim pFeatureList(iFeatureListMaxIndex)
                ReDim sFeatureSym(iFeatureListMaxIndex)
                ReDim iFeatureFid(iFeatureListMaxIndex)
            End If

            While Not pFeature Is Nothing

                ' Skipped features do not take an array slot, so the stored count can be lower
                ' than FeatureCount.
                If Not VeryLongShape(pFeature.Shape) Then
                    pFeatureList(iFeatureListCnt) = pFeature.Shape
                    sFeatureSym(iFeatureListCnt) = Convert.ToString(pFeature.Value(iSearchKeyFld))
                    iFeatureFid(iFeatureListCnt) = pFeature.Value(iOBJECTID)
                    iFeatureListCnt = iFeatureListCnt + 1
                End If
                pFeature = pFeatureCursorS.NextFeature

            End While
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the envelope is more than 10000 map units wide or tall, checking width
    ''' first.
    ''' </summary>
    Public Shared Function VeryLongShape(ByVal pGeo As IGeometry4) As Boolean
        Dim dMaxDimension As Double

        dMaxDimension = pGeo.Envelope.XMax - pGeo.Envelope.XMin
        If dMaxDimension > 10000.0# Then
            Return True
        End If

        dMaxDimension = pGeo.Envelope.YMax - pGeo.Envelope.YMin
        If dMaxDimension > 10000.0# Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Copies rows to the output grouped as they come in, sorting each run of rows with the same
    ''' first key by ascending count. Input must already be grouped by first key, as
    ''' MatchSymbolPairs leaves it.
    ''' </summary>
    Private Sub SortSymbolsByCount(ByVal pSymbolTable As DataTable, ByVal pSymbolTableOut As DataTable)
        ' find enties with same symbol and order them by count
        Dim idx1 As Integer
        Dim idx2 As Integer
        Dim i As Integer
        Dim jdx As Integer
        Dim iItemIdx(1, 63) As Integer   ' Automatically limits the number of pairs on a given symbol to 64
        Dim iTmp As Integer
        Dim r As DataRow

        idx1 = 0
        While idx1 < pSymbolTable.Rows.Count
            ' We will count the number of pairs with the same symbol and sort them before adding 
            ' them to pSymbolTableOut
            If idx1 + 1 < pSymbolTable.Rows.Count Then
                ' A run starts only when the next row shares the first key; otherwise the row is
                ' copied alone in the Else branch.
                If (pSymbolTable.Rows(idx1).Item(0) = pSymbolTable.Rows(idx1 + 1).Item(0)) Then
                    idx2 = idx1 + 1
                    jdx = 1

                    iItemIdx(0, 0) = idx1
                    iItemIdx(1, 0) = pSymbolTable.Rows(idx1).Item(2)

                    While idx2 < pSymbolTable.Rows.Count AndAlso pSymbolTable.Rows(idx1).Item(0) = pSymbolTable.Rows(idx2).Item(0)

                        ' Sort the symbols by count
                        For i = 0 To jdx - 1
                            ' Insertion sort of row indices by count into iItemIdx: the new row
                            ' goes before the first kept entry whose count is not smaller. Counts
                            ' 3, 1, 2 become [1], [1, 3] and then [1, 2, 3], with each row index
                            ' carried along.
                            If pSymbolTable.Rows(idx2).Item(2) <= iItemIdx(1, i) Then
                                For iTmp = jdx To i + 1 Step -1
                                    iItemIdx(0, iTmp) = iItemIdx(0, iTmp - 1)
                                    iItemIdx(1, iTmp) = iItemIdx(1, iTmp - 1)
                                Next
                                jdx = jdx + 1
                                iItemIdx(0, i) = idx2
                                iItemIdx(1, i) = pSymbolTable.Rows(idx2).Item(2)
                                Exit For
                            ElseIf i = jdx - 1 Then
                                jdx = jdx + 1
                                iItemIdx(0, i + 1) = idx2
                                iItemIdx(1, i + 1) = pSymbolTable.Rows(idx2).Item(2)
                                Exit For
                            End If
                        Next

                        idx2 = idx2 + 1
                    End While

                    ' Writes the run in sorted order, then skips idx1 past the whole run.
                    For i = 0 To jdx - 1
                        r = pSymbolTableOut.NewRow
                        iTmp = iItemIdx(0, i)
                        r.Item(0) = pSymbolTable.Rows(iTmp).Item(0)
                        r.Item(1) = pSymbolTable.Rows(iTmp).Item(1)
                        r.Item(2) = pSymbolTable.Rows(iTmp).Item(2)

                        pSymbolTableOut.Rows.Add(r)
                    Next

                    idx1 = idx2

                Else
                    ' A row whose next row has a different first key is copied unchanged.
                    r = pSymbolTableOut.NewRow
                    r.Item(0) = pSymbolTable.Rows(idx1).Item(0)
                    r.Item(1) = pSymbolTable.Rows(idx1).Item(1)
                    r.Item(2) = pSymbolTable.Rows(idx1).Item(2)

                    pSymbolTableOut.Rows.Add(r)

                    idx1 = idx1 + 1
                End If
            Else
                ' The final row has no next row and is copied unchanged.
                r = pSymbolTableOut.NewRow
                r.Item(0) = pSymbolTable.Rows(idx1).Item(0)
                r.Item(1) = pSymbolTable.Rows(idx1).Item(1)
                r.Item(2) = pSymbolTable.Rows(idx1).Item(2)

                pSymbolTableOut.Rows.Add(r)
                idx1 = idx1 + 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Keeps the pair table ordered by first key, then second key, and either raises the count of
    ''' an existing pair or inserts a new one with count 1 in its ordered place. With (A, B, 2) and
    ''' (A, D, 1), adding (A, C) passes B, finds C &lt; D and inserts at index 1.
    ''' </summary>
    Private Sub MatchSymbolPairs(ByVal sSym1 As String, ByVal sSym2 As String, ByVal iFid1 As Integer, ByVal iFid2 As Integer, ByVal pSymbolTable As System.Data.DataTable)
        Dim idx As Integer
        Dim bFound As Boolean = False
        Dim r As DataRow

        For idx = 0 To pSymbolTable.Rows.Count - 1

            If sSym1 = pSymbolTable.Rows(idx).Item(0) Then
                If sSym2 = pSymbolTable.Rows(idx).Item(1) Then
                    ' We are in the right place already
                    pSymbolTable.Rows(idx).Item(2) = pSymbolTable.Rows(idx).Item(2) + 1
                    Exit Sub
                ElseIf sSym2 < pSymbolTable.Rows(idx).Item(1) Then
                    r = pSymbolTable.NewRow
                    r.Item(0) = sSym1
                    r.Item(1) = sSym2
                    r.Item(2) = 1
                    pSymbolTable.Rows.InsertAt(r, idx)
                    Exit Sub
                End If
            Else
                ' Reached when the first key differs: a larger first key marks the end of where
                ' sSym1 belongs, so the pair goes in before it.
                If sSym1 < pSymbolTable.Rows(idx).Item(0) Then
                    ' We have to insert it because it is not here
                    r = pSymbolTable.NewRow
                    r.Item(0) = sSym1
                    r.Item(1) = sSym2
                    r.Item(2) = 1
                    pSymbolTable.Rows.InsertAt(r, idx)
                    Exit Sub
                End If
            End If

        Next

        ' No larger row was found, so the pair belongs at the end.
        r = pSymbolTable.NewRow
        r.Item(0) = sSym1
        r.Item(1) = sSym2
        r.Item(2) = 1

        pSymbolTable.Rows.Add(r)
    End Sub

    ''' <summary>
    ''' Inserts the row before the first existing row whose layer-1 key is greater, or whose layer-1
    ''' key is equal and layer-2 key is not smaller, keeping dt ordered by column 1 and then column
    ''' 3. Equal pairs go before the ones already present.
    ''' </summary>
    Private Sub InsertIntoTableAlphabetically(ByVal pTable As DataTable, ByVal pRow As DataRow)
        Dim idx As Integer

        For idx = 0 To pTable.Rows.Count - 1
            ' test symbol1 items
            If (pRow.Item(1) < pTable.Rows(idx).Item(1)) Then
                pTable.Rows.InsertAt(pRow, idx)
                Exit Sub

            ElseIf (pRow.Item(1) = pTable.Rows(idx).Item(1)) AndAlso _
                (pRow.Item(3) <= pTable.Rows(idx).Item(3)) Then
                pTable.Rows.InsertAt(pRow, idx)
                Exit Sub
            End If
        Next

        pTable.Rows.Add(pRow)
    End Sub

    ''' <summary>
    ''' Traces the layer's area-of-interest rectangle as a polyline, corner by corner, ending back
    ''' at the lower-left corner.
    ''' </summary>
    Public Shared Function CreateALineFromLayerExtent(ByVal pFLayer As IFeatureLayer) As IPolyline
        Dim pPoint As IPoint
        Dim pPolyline As IPointCollection

        pPoint = New ESRI.ArcGIS.Geometry.Point
        pPolyline = New Polyline

        pPoint.X = pFLayer.AreaOfInterest.XMin
        pPoint.Y = pFLayer.AreaOfInterest.YMin
        pPolyline.AddPoint(pPoint)
        pPoint.X = pFLayer.AreaOfInterest.XMax
        pPolyline.AddPoint(pPoint)
        pPoint.Y = pFLayer.AreaOfInterest.YMax
        pPolyline.AddPoint(pPoint)
        pPoint.X = pFLayer.AreaOfInterest.XMin
        pPolyline.AddPoint(pPoint)
        pPoint.X = pFLayer.AreaOfInterest.XMin
        pPoint.Y = pFLayer.AreaOfInterest.YMin
        pPolyline.AddPoint(pPoint)

        Return pPolyline
    End Function

    ''' <summary>
    ''' Tries each listed layer-2 feature whose envelope lies within tolerance of this shape. A
    ''' match is either a shared boundary line longer than the tolerance whose ends meet near
    ''' vertices of both polygons, or a thin overlap narrower than the tolerance but longer than it.
    ''' The first match sets sSym2 and iFid2; an error on one candidate moves on to the next.
    ''' </summary>
    Private Function HasACommonEdgeWithLayer2Feature(ByVal pGeom As IGeometry4, ByRef iFid2 As Integer, ByRef sSym2 As String)
        Dim JJ As Integer
        Dim pIntersect As IGeometry4
        Dim pTO As ITopologicalOperator3
        Dim dLength As Double

        ' Double check to see if we have any commonedge(s) with features in layer 2
        pTO = pGeom
        pIntersect = Nothing
        For JJ = 0 To iFeatureListCnt - 1
            Try

                ' Optimization short circuit - we only test for common edge if they are within a
                ' certain region 
                If Not ExtentsNotClose(pGeom.Envelope, pFeatureList(JJ).Envelope, dTolerance) Then
                    ' The one-dimensional intersection of two polygons is the boundary they share.
                    pIntersect = pTO.Intersect(pFeatureList(JJ), esriGeometryDimension.esriGeometry1Dimension)

                    If Not (pIntersect.IsEmpty) Then
                        ' Measured from the line's first to last point, so it is a straight-line
                        ' span, not the path length.
                        If LengthOfLineGeometry(pIntersect) > dTolerance Then
                            If TwoSidesExactlyMatch(pIntersect, pGeom, pFeatureList(JJ), dTolerance) Then
                                sSym2 = sFeatureSym(JJ)
                                iFid2 = iFeatureFid(JJ)
                                Return True
                            End If
                        End If

                    Else
                        ' No shared boundary line, so the two-dimensional overlap is tried in its
                        ' place.
                        pIntersect = pTO.Intersect(pFeatureList(JJ), esriGeometryDimension.esriGeometry2Dimension)
                        If Not (pIntersect.IsEmpty) Then
                            ' dLength receives the overlap's length and the return value is its
                            ' width. With a tolerance of 3, a 0.5 by 40 sliver passes (0.5 < 3
                            ' and 40 > 3).
                            If WidthOfPolygon(pIntersect, dLength) < dTolerance Then
                                If dLength > dTolerance Then
                                    ' OK So we have to worry about the margin of error both in the width of the intersect (to prevent
                                    ' an e-line from bing identified as a commonedge with its containing e-poly) as well as the lenght of the intersect 
                                    ' which must be tested agains twice the error of margin of allowed for width.
                                    sSym2 = sFeatureSym(JJ)
                                    iFid2 = iFeatureFid(JJ)
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
            End Try
        Next
        ' No match leaves an empty key and id -1.
        sSym2 = ""
        iFid2 = -1
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the gap between the boxes along x or y exceeds the tolerance. With
    ''' env1.XMin 110, env2.XMax 100 and tolerance 5, the gap is 10, so they are not close.
    ''' </summary>
    Public Shared Function ExtentsNotClose(ByVal pEnv1 As IEnvelope, ByVal pEnv2 As IEnvelope, ByVal dTol As Double) As Boolean
        If pEnv1.XMin - pEnv2.XMax > dTol Then
            Return True
        End If
        If pEnv2.XMin - pEnv1.XMax > dTol Then
            Return True
        End If
        If pEnv1.YMin - pEnv2.YMax > dTol Then
            Return True
        End If
        If pEnv2.YMin - pEnv1.YMax > dTol Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the vertex of the polygon nearest to the test point, keeping the first vertex on
    ''' ties; points along segments between vertices are not considered.
    ''' </summary>
    Public Shared Function ClosestPolygonPoint(ByVal pTstPoint As IPoint, ByVal pGeom As IGeometry4) As IPoint
        Dim i As Integer
        Dim pNearestPoint As IPoint
        Dim dDistance As Double
        Dim dMinDistance As Double
        Dim pCurPoint As IPoint
        Dim pPolygon As IPolygon4
        Dim pPointCollection As IPointCollection

        pNearestPoint = Nothing
        pPolygon = pGeom
        pPointCollection = pPolygon

        For i = 0 To pPointCollection.PointCount - 1

            ' Find the distance to the test point
            pCurPoint = pPointCollection.Point(i)
            ' Plain Euclidean distance in map units.
            dDistance = Math.Sqrt((pCurPoint.X - pTstPoint.X) ^ 2 + (pCurPoint.Y - pTstPoint.Y) ^ 2)
            If i = 0 Then
                dMinDistance = dDistance
                pNearestPoint = pCurPoint
            ElseIf dDistance < dMinDistance Then
                dMinDistance = dDistance
                pNearestPoint = pCurPoint
            End If
        Next

        Return pNearestPoint
    End Function

    ''' <summary>
    ''' The overlap is measured as the rectangle with its area and perimeter, whatever its vertex
    ''' spacing: dMaxSide receives the long side and the short side, the width, is returned. A 0.5
    ''' by 40 sliver gives 0.5 and 40, and a 100 by 100 overlap gives 100 however short its steps are.
    ''' </summary>
    Public Shared Function WidthOfPolygon(ByVal pTstGeom As IGeometry4, ByRef dMaxSide As Double) As Double
        Dim pPolygon As IPolygon4
        Dim dHalfPerimeter As Double
        Dim dRoot As Double

        pPolygon = pTstGeom
        ' The sides add up to half the perimeter and multiply to the area. A shape more compact than
        ' a square has no such rectangle and is taken as the square.
        dHalfPerimeter = pPolygon.Length / 2
        ' For the 0.5 by 40 sliver the perimeter is 81, so half of it is 40.5 and the area is 20;
        ' 40.5 squared minus 80 is 1560.25, whose root is 39.5, giving sides of 40 and 0.5.
        dRoot = Math.Sqrt(Math.Max(dHalfPerimeter ^ 2 - 4 * CType(pPolygon, IArea).Area, 0))
        dMaxSide = (dHalfPerimeter + dRoot) / 2
        Return (dHalfPerimeter - dRoot) / 2
    End Function

    ''' <summary>
    ''' Returns the straight distance between the polyline's first and last points: ends at (0,0)
    ''' and (3,4) give 5, and a line ending where it starts gives 0.
    ''' </summary>
    Public Shared Function LengthOfLineGeometry(ByVal pTstGeom As IGeometry4) As Double
        Dim pLine As IPolyline
        Dim pPointTo As IPoint
        Dim pPointFrom As IPoint
        Dim dDistance As Double

        pLine = pTstGeom
        pPointFrom = pLine.FromPoint
        pPointTo = pLine.ToPoint

        ' Find the distance between the points
        dDistance = Math.Sqrt((pPointTo.X - pPointFrom.X) ^ 2 + (pPointTo.Y - pPointFrom.Y) ^ 2)

        Return dDistance
    End Function

    ''' <summary>
    ''' Checks both ends of the shared line: for each end, the vertex of each polygon nearest to it
    ''' is found, and the two vertices must lie within the tolerance of each other. Any error during
    ''' the vertex search shows its message and counts as no match.
    ''' </summary>
    Public Shared Function TwoSidesExactlyMatch(ByVal pTstGeom As IGeometry4, ByVal pGeo1 As IGeometry4, ByVal pGeo2 As IGeometry4, ByVal dTolerance As Double) As Boolean
        Dim pLine As IPolyline
        Dim pPointTo As IPoint
        Dim pGeo1Curve As ICurve
        Dim pGeo2Curve As ICurve
        Dim pIntersectDistance As IPoint = New ESRI.ArcGIS.Geometry.Point()
        Dim pGeo1ClosestPoint As IPoint
        Dim pGeo1ClosestPoint2 As IPoint
        Dim pGeo2ClosestPoint As IPoint
        Dim pGeo2ClosestPoint2 As IPoint
        Dim pPointFrom As IPoint

        pLine = pTstGeom
        pPointFrom = pLine.FromPoint
        pPointTo = pLine.ToPoint

        pGeo1Curve = pGeo1
        pGeo2Curve = pGeo2

        pGeo1ClosestPoint = New ESRI.ArcGIS.Geometry.Point()
        pGeo2ClosestPoint = New ESRI.ArcGIS.Geometry.Point()
        pGeo1ClosestPoint2 = New ESRI.ArcGIS.Geometry.Point()
        pGeo2ClosestPoint2 = New ESRI.ArcGIS.Geometry.Point()

        Try
            pGeo1ClosestPoint = ClosestPolygonPoint(pPointFrom, pGeo1)
            pGeo2ClosestPoint = ClosestPolygonPoint(pPointFrom, pGeo2)
            pGeo1ClosestPoint2 = ClosestPolygonPoint(pPointTo, pGeo1)
            pGeo2ClosestPoint2 = ClosestPolygonPoint(pPointTo, pGeo2)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        ' First test -- starting points of each side must be within
        ' Check both ends
        If Not TwoPointsWithinDistance(pGeo1ClosestPoint, pGeo2ClosestPoint, dTolerance) Then
            Return False
        End If

        If Not TwoPointsWithinDistance(pGeo1ClosestPoint2, pGeo2ClosestPoint2, dTolerance) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Inclusive test: a distance exactly equal to the tolerance counts as within.
    ''' </summary>
    Public Shared Function TwoPointsWithinDistance(ByVal pPnt1 As IPoint, ByVal pPnt2 As IPoint, ByVal dTol As Double) As Boolean
        Dim dDistance As Double

        ' Find the distance between the points
        dDistance = Math.Sqrt((pPnt2.X - pPnt1.X) ^ 2 + (pPnt2.Y - pPnt1.Y) ^ 2)

        If dDistance > dTol Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' For each selected row, fetches both features by the ids in columns 0 and 2, zooms to the box
    ''' holding both and selects the pair. The selection is cleared for every row, so only the last
    ''' selected row stays selected.
    ''' </summary>
    Private Sub dgPolygons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPolygons.Click
        Dim pDoc As IDocument
        Dim pFClass1 As IFeatureClass
        Dim pFClass2 As IFeatureClass
        Dim pFeatTest1 As IFeature
        Dim pFeatTest2 As IFeature
        Dim pSelLayer1 As IFeatureSelection
        Dim pSelLayer2 As IFeatureSelection
        Dim i As Integer
        Dim iFIDL1 As Integer
        Dim iFIDL2 As Integer
        Dim id As ESRI.ArcGIS.esriSystem.IUID

        pDoc = pMxDocument
        For i = 0 To iTableSize - 1
            If dgPolygons.IsSelected(i) Then
                id = New ESRI.ArcGIS.esriSystem.UIDClass

                iFIDL1 = dgPolygons.Item(i, 0)
                pFClass1 = pFLayer1.FeatureClass
                pFeatTest1 = pFClass1.GetFeature(iFIDL1)

                iFIDL2 = dgPolygons.Item(i, 2)
                pFClass2 = pFLayer2.FeatureClass
                pFeatTest2 = pFClass2.GetFeature(iFIDL2)

                ' CombinedExtent keeps both features whole in view, including the edge they share.
                pMxDocument.ActiveView.Extent = CombinedExtent(pFeatTest1.Extent, pFeatTest2.Extent)

                pSelLayer1 = pFLayer1
                pSelLayer2 = pFLayer2
                pMap.ClearSelection()
                pSelLayer1.Add(pFeatTest1)
                pSelLayer2.Add(pFeatTest2)

                pMxDocument.ActiveView.Refresh()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Behaves like the single click, except that the view zooms to the layer-1 feature's extent
    ''' alone.
    ''' </summary>
    Private Sub dgPolygons_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPolygons.DoubleClick
        Dim pDoc As IDocument
        Dim pFClass1 As IFeatureClass
        Dim pFClass2 As IFeatureClass
        Dim pFeatTest1 As IFeature
        Dim pFeatTest2 As IFeature
        Dim pSelLayer1 As IFeatureSelection
        Dim pSelLayer2 As IFeatureSelection
        Dim i As Integer
        Dim iFIDL1 As Integer
        Dim iFIDL2 As Integer
        Dim id As ESRI.ArcGIS.esriSystem.IUID

        pDoc = pMxDocument
        For i = 0 To iTableSize - 1
            If dgPolygons.IsSelected(i) Then
                id = New ESRI.ArcGIS.esriSystem.UIDClass

                iFIDL1 = dgPolygons.Item(i, 0)
                pFClass1 = pFLayer1.FeatureClass
                pFeatTest1 = pFClass1.GetFeature(iFIDL1)

                iFIDL2 = dgPolygons.Item(i, 2)
                pFClass2 = pFLayer2.FeatureClass
                pFeatTest2 = pFClass2.GetFeature(iFIDL2)

                pMxDocument.ActiveView.Extent = pFeatTest1.Extent

                pSelLayer1 = pFLayer1
                pSelLayer2 = pFLayer2
                pMap.ClearSelection()
                pSelLayer1.Add(pFeatTest1)
                pSelLayer2.Add(pFeatTest2)

                pMxDocument.ActiveView.Refresh()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The smallest envelope holding both extents, with the bounds kept exactly.
    ''' </summary>
    Public Shared Function CombinedExtent(ByVal pExtent1 As IEnvelope, ByVal pExtent2 As IEnvelope) As IEnvelope
        ' There are other ways to combine extents but this is the one that preserves the common edge
        Dim pEnv As IEnvelope

        pEnv = New Envelope()
        Dim dXMax As Double = pExtent1.XMax
        If pExtent2.XMax > dXMax Then
            dXMax = pExtent2.XMax
        End If
        Dim dXMin As Double = pExtent1.XMin
        If pExtent2.XMin < dXMin Then
            dXMin = pExtent2.XMin
        End If
        Dim dYMax As Double = pExtent1.YMax
        If pExtent2.YMax > dYMax Then
            dYMax = pExtent2.YMax
        End If
        Dim dYMin As Double = pExtent1.YMin
        If pExtent2.YMin < dYMin Then
            dYMin = pExtent2.YMin
        End If

        pEnv.XMax = dXMax
        pEnv.XMin = dXMin
        pEnv.YMax = dYMax
        pEnv.YMin = dYMin
        Return pEnv
    End Function
    ''' <summary>
    ''' On a right click, loads the selected row's two key values into the edit combo, stores both
    ''' feature ids and shows the edit group. When several rows are selected, the last one wins.
    ''' </summary>
    Private Sub dgPolygons_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgPolygons.MouseDown
        Dim i As Integer

        ' Have to capture the right mouse click brfore it registers anything that is actually clicked
        If e.Button = Windows.Forms.MouseButtons.Right Then

            For i = 0 To iTableSize - 1
                If dgPolygons.IsSelected(i) Then
                    iDataRowToChange = i
                    cbEditSymbols.Items.Clear()
                    cbEditSymbols.Text = ""
                    tbNewSymbol.Text = ""
                    tbNewSymbol.Enabled = False
                    ' Item order matters: index 0 is the layer-1 key and index 1 the layer-2 key,
                    ' as cbEditSymbols_SelectedIndexChanged expects.
                    cbEditSymbols.Items.Add(dgPolygons.Item(i, 1)) 'The Label 1
                    cbEditSymbols.Items.Add(dgPolygons.Item(i, 3)) 'The Label 2
                    iEditSymbolFid(0) = dgPolygons.Item(i, 0)      ' Feat 1 fid
                    iEditSymbolFid(1) = dgPolygons.Item(i, 2)      ' Feat 2 fid
                    gbNewSymbol.Visible = True
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Converts the typed tolerance to map units and starts the search only when both layers are
    ''' chosen.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Val reads the leading number of the text, and the result is divided by the map's
        ' conversion factor; for feet it is further divided by 3.281, so 3 feet with a factor of 1
        ' gives about 0.914.
        dTolerance = Val(tbError.Text) / EdgeMM.MapUnitsToMetersCoversionFactor(pMxDocument)  ' map units conversion - paramaterized

        If cbUnits.Text = "Feet" Then
            ' units are set to feet
            dTolerance = dTolerance / 3.281
        End If

        ' A non-empty cbSurvey2 implies cbSurvey1 was chosen, since cbSurvey2 is filled from it.
        If Not cbSurvey2.Text = "" Then
            lbPercentComplete.Text = "Progress: 0% Complete"
            lbPercentComplete.Update()
            BuildCommonEdgeFeatureList()
        ElseIf Not cbSurvey1.Text = "" Then
            MsgBox("You must first select a survey area 2 value.")
        Else
            MsgBox("You must first select values for survey area 1 and 2.")
        End If
    End Sub

    ''' <summary>
    ''' The button's own caption holds the toggle state.
    ''' </summary>
    Private Sub btnSymbolMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSymbolMap.Click
        If btnSymbolMap.Text = "Show Symbol Mappings" Then
            btnSymbolMap.Text = "Hide Symbol Mappings"
            dgSymbolMap.Visible = True
        Else
            btnSymbolMap.Text = "Show Symbol Mappings"
            dgSymbolMap.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Writes the typed key into the grid cell, then stores it on the chosen feature inside a
    ''' workspace edit session that is saved at once.
    ''' </summary>
    Private Sub btnNewOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewOk.Click
        Dim iSearchKeyFld As Integer
        Dim pEWS As IDataset              ' just Geodatabase or shapefile stuff
        Dim pEWSpace As IWorkspace        ' just Geodatabase or shapefile stuff
        Dim pEditWS As IWorkspaceEdit     ' just geodatabase, but not shapefile stuff
        Dim pFC As IFeatureClass

        If Not tbNewSymbol.Text = "" Then
            tbNewSymbol.Focus()

            ' Only the grid is changed here; pSymbolTable and the counts are not recomputed until
            ' the next search.
            dgPolygons.Item(iDataRowToChange, iDataRowItem) = tbNewSymbol.Text

            'Modify the data here
            pFC = pFeatureLayerModify.FeatureClass

            ' start editing
            pEWS = pFC
            pEWSpace = pEWS.Workspace
            pEditWS = pEWSpace
            ' False starts the session without undo and redo.
            pEditWS.StartEditing(False)

            iSearchKeyFld = pFC.FindField(sSearchKey)

            pFeatureToModify.Value(iSearchKeyFld) = tbNewSymbol.Text
            pFeatureToModify.Store()
            ' True saves the edit to the data source.
            pEditWS.StopEditing(True)
            gbNewSymbol.Visible = False
            pMxDocument.ActiveView.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Index 0 targets the layer-1 feature and grid column 1; index 1 targets the layer-2 feature
    ''' and column 3. Only then is the new-symbol box enabled.
    ''' </summary>
    Private Sub cbEditSymbols_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbEditSymbols.SelectedIndexChanged
        Dim pFC As IFeatureClass

        If cbEditSymbols.SelectedIndex = 0 Then
            ' set the array to align with what is going to be changed
            pFeatureLayerModify = pFLayer1
            pFC = pFeatureLayerModify.FeatureClass
            pFeatureToModify = pFC.GetFeature(iEditSymbolFid(0))
            iDataRowItem = 1
            tbNewSymbol.Enabled = True
        ElseIf cbEditSymbols.SelectedIndex = 1 Then
            pFeatureLayerModify = pFLayer2
            pFC = pFeatureLayerModify.FeatureClass
            pFeatureToModify = pFC.GetFeature(iEditSymbolFid(1))
            iDataRowItem = 3
            tbNewSymbol.Enabled = True
        End If
    End Sub

End Class
