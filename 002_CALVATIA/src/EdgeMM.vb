Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework

Public Class EdgeMM
    Inherits System.Windows.Forms.Form
    Dim pMap As IMap
    Dim sSearchKey As String
    Dim pFLayer1 As IFeatureLayer
    Dim pFLayer2 As IFeatureLayer
    Dim pFLayerList(64) As IFeatureLayer
    Dim pFLayerList2(64) As IFeatureLayer
    Dim pFeatureList(1023) As IGeometry4
    Dim sFeatureSym(1023) As String
    Dim iFeatureFid(1023) As Integer
    Dim iFeatureListMaxIndex As Integer = 1023
    Dim iFeatureListIndex As Integer = 0
    Dim pFeatureList1(1023) As IGeometry4
    Dim sFeatureSym1(1023) As String
    Dim iFeatureFid1(1023) As Integer
    Dim iFeatureListMaxIndex1 As Integer = 1023
    Dim iFeatureListIndex1 As Integer = 0
    Dim iTableSize As Integer 'for dgPolygons
    Dim dTolerance As Double

    Dim iL2IdxFid As Integer
    Dim iL2Idx As Integer

    ' Added for save/load
    Private items As EditToolbar.QCItemList

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub EdgeMM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If System.Windows.Forms.Form.ActiveForm IsNot Nothing Then
            System.Windows.Forms.Form.ActiveForm.TopMost = True
        End If
        pMap = pMxDocument.FocusMap
        BuildDomainList(pMap)
        cbSearchKey.SelectedIndex = 0
        sSearchKey = cbSearchKey.SelectedItem

        ' We want a pointer to the same QCItemList structure that is used in the window.
        ' This way we only do all of the AOI and layer initialization once.
        Dim dockwin As IDockableWindow
        Dim pWinMgr As IDockableWindowManager
        Dim pUID As New UID
        pUID.Value = "EditToolbar.QCErrorInspectorWindow"
        pWinMgr = pApplication
        dockwin = pWinMgr.GetDockableWindow(pUID)
        ' UserData is the QCItemList shared with the inspector window, so AOI mode comes from
        ' there.
        items = dockwin.UserData

        ' Full-extent mode searches the full map extent, and visible-extent mode only the visible
        ' extent. Selected-features mode builds its area from the layer selections at search time.
        If items.AOIMode = EditToolbar.QCAOIModes.FullExtent Then
            pExtentPolygon = Illegal.CreateAPolygonFromExtent(pMxDocument.ActiveView.FullExtent)
        ElseIf items.AOIMode = EditToolbar.QCAOIModes.VisibleExtent Then
            pExtentPolygon = Illegal.CreateAPolygonFromExtent(pMxDocument.ActiveView.Extent)
        End If

    End Sub
    Private Sub BuildDomainList(ByVal pM As IMap)
        Dim i, iLayerCount, iLayersWithDomains As Integer
        Dim sDomains(128) As String
        iLayerCount = 0
        iLayersWithDomains = 0
        ' This routine loads the combo box with all available domains, which are represented by survey layers in the focus map.
        ' The pFLayerList array is built here to correspond to the index to pM.
        ' In other words, pFLayerList(3) corresponds to the 4th layer in pM that is visible in the table of contents and has a domain other than SSURGO featuresetnum or areasymbol.
        ' It also builds a list of all available domains in the map to prevent adding the same domain more than once.
        CommonL.BuildDomainListBuffer(pFLayerList, sDomains, iLayerCount, pM)
        For i = 0 To iLayerCount - 1
            cbSurvey1.Items.Add(sDomains(i))
        Next i
        ' Survey 2 needs a second layer to choose from.
        If iLayerCount > 1 Then cbSurvey2.Enabled = True

    End Sub

    Private Sub cbSurvey1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSurvey1.SelectedIndexChanged

        If cbSurvey1.Text <> "" Then
            cbSurvey2.Items.Clear()
            ' Clearing the text makes btnSearch refuse to run until survey 2 is picked again,
            ' since pFLayer2 still holds the earlier choice.
            cbSurvey2.Text = ""
            pFLayer1 = pFLayerList((cbSurvey1.SelectedIndex))
            Dim i, j As Integer
            j = 0
            For i = 0 To cbSurvey1.Items.Count - 1
                If (i <> cbSurvey1.SelectedIndex) Then
                    cbSurvey2.Items.Add(cbSurvey1.Items(i))
                    ' pFLayerList2 mirrors cbSurvey2's items index for index. It leaves out the
                    ' survey 1 choice, so both surveys cannot be the same layer.
                    pFLayerList2(j) = pFLayerList(i)
                    j = j + 1
                End If
            Next i
        End If

    End Sub

    Private Sub btnDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDone.Click

        Me.Dispose()

    End Sub

    Private Sub cbSearchKey_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSearchKey.SelectedIndexChanged
        If cbSearchKey.Text <> "" Then
            sSearchKey = cbSearchKey.SelectedItem
        End If
    End Sub

    Private Sub cbSurvey2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSurvey2.SelectedIndexChanged

        If cbSurvey2.Text <> "" Then
            pFLayer2 = pFLayerList2(cbSurvey2.SelectedIndex)
        End If

    End Sub
    Private Sub BuildMismatchEdgeFeatureList()
        Dim pTable As New DataTable
        Dim pRow As DataRow
        Dim pColumn As DataColumn
        Dim pData As DataSet
        Dim i As Integer
        pColumn = New DataColumn("FID1", GetType(Integer))
        pTable.Columns.Add(pColumn)
        ' Columns are named from the search key, for example MUSYM1 and MUSYM2. The sort and the
        ' grid click handlers rely on their positions: FIDs at 0 and 2, symbols at 1 and 3.
        pColumn = New DataColumn(sSearchKey & "1", GetType(String))
        pTable.Columns.Add(pColumn)
        pColumn = New DataColumn("FID2", GetType(Integer))
        pTable.Columns.Add(pColumn)
        pColumn = New DataColumn(sSearchKey & "2", GetType(String))
        pTable.Columns.Add(pColumn)

        pTable.TableName = "Identified Polygons"


        PopulateWithMismatchedEdgePolygons(pMap, pTable)
        If pTable.Rows.Count > 0 Then
            pData = New DataSet
            pData.Tables.Add(pTable)
            ' iTableSize bounds the row scan in the grid click handlers.
            iTableSize = pTable.Rows.Count
            dgPolygons.DataSource = pData
            ' Expanding and navigating shows the table rows directly instead of a link to the
            ' DataSet.
            ' The data set holds one table, so its one parent row is all there is to expand (Expand(-1) throws on Mono).
            dgPolygons.Expand(0)
            dgPolygons.NavigateTo(0, pTable.TableName)
            dgPolygons.ParentRowsVisible = False
        Else
            ' Clearing the source keeps earlier results from showing after a search that finds
            ' nothing.
            dgPolygons.DataSource = Nothing
            dgPolygons.Refresh()
            iTableSize = 0
        End If

    End Sub

    Private Sub PopulateWithMismatchedEdgePolygons(ByVal pM As IMap, ByRef dt As DataTable)
        'Adds non-aligned edges to the DataTable.
        Dim pRow As DataRow

        'Once we have the layer list, try to find all polygons in the first layer that have an edge mismatch.
        Dim iFid1, iNumRecs, iIdx, iPercentDone As Integer
        iNumRecs = 0
        Dim i, j, iCol, iColOID As Integer
        ' These locals hide the fields of the same names. iL2Idx starts at 0 on each search and
        ' counts processed layer 1 features for the progress label.
        Dim iL2IdxFid, iL2Idx As Integer
        Dim pCommonL As CommonL
        Dim pFClass As IFeatureClass
        Dim pFCursor As IFeatureCursor = Nothing
        Dim pFCursor2 As IFeatureCursor = Nothing
        Dim pGeom As IGeometry4
        Dim pPoly As IPolygon4
        Dim pGeom2 As IGeometry4
        Dim pPoly2 As IPolygon4
        Dim pSpatFilter As ISpatialFilter
        Dim pSpatFilter2 As ISpatialFilter
        Dim pTO As ITopologicalOperator3
        Dim sMapunit1 As String
        Dim sMapunit2 As String
        sMapunit2 = ""

        If items.AOIMode = EditToolbar.QCAOIModes.SelectedFeatures Then  'intersecting mode
            Dim pSelect1 As IFeatureSelection
            Dim pSelect2 As IFeatureSelection
            Dim pSelectSet1 As ISelectionSet
            Dim pSelectSet2 As ISelectionSet
            Dim pEnv As IEnvelope
            pSelect1 = pFLayer1
            pSelect2 = pFLayer2
            pSelectSet1 = pSelect1.SelectionSet
            pSelectSet2 = pSelect2.SelectionSet
            pEnv = Nothing

            pSelectSet1.Search(Nothing, True, pFCursor)
            pSelectSet2.Search(Nothing, True, pFCursor2)
            ' Intersecting mode needs a selection in each layer; otherwise nothing is searched.
            If pSelectSet1.Count = 0 Or pSelectSet2.Count = 0 Then
                MsgBox("No features selected in one or both layers.")
                Exit Sub
            End If

            Dim pFeat As IFeature
            pFeat = pFCursor.NextFeature
            ' The search area is the envelope covering every selected feature of both layers.
            Do Until pFeat Is Nothing
                If pEnv Is Nothing Then
                    pEnv = pFeat.Extent
                Else
                    pEnv.Union(pFeat.Extent)
                End If
                pFeat = pFCursor.NextFeature
            Loop
            pFeat = pFCursor2.NextFeature
            Do Until pFeat Is Nothing
                If pEnv Is Nothing Then
                    pEnv = pFeat.Extent
                Else
                    pEnv.Union(pFeat.Extent)
                End If
                pFeat = pFCursor2.NextFeature
            Loop

            pGeom = Illegal.CreateAPolygonFromExtent(pEnv)
        Else
            pGeom = pExtentPolygon
        End If
        ' pTO keeps the search area. pGeom is reused below for the area-of-interest polygons.
        pTO = pGeom

        'Intersect that polygon with the area of interest of the current layer.
        'This effectively calculates the portion of the polygon we need to select from layer 2.
        'Note:  It is much more efficient to do this before doing the select as opposed to counting on the internal spatial index.
        pGeom = Illegal.CreateAPolygonFromExtent(pFLayer1.AreaOfInterest)
        pPoly = pTO.Intersect(pGeom, esriGeometryDimension.esriGeometry2Dimension)

        pGeom2 = Illegal.CreateAPolygonFromExtent(pFLayer2.AreaOfInterest)
        pPoly2 = pTO.Intersect(pGeom2, esriGeometryDimension.esriGeometry2Dimension)

        'Build a list of features from layer 2.
        'When looping through features in layer 1, only check for edge mismatches with the features in this list.
        pSpatFilter = New SpatialFilter
        ' Layer 2 candidates are limited to the part of the search area inside layer 1's area of
        ' interest.
        pSpatFilter.Geometry = pPoly
        pSpatFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

        pCommonL = New CommonL
        CommonL.BuildFeatureList(pFLayer2, pSpatFilter, iFeatureListIndex, sSearchKey, iFeatureListMaxIndex, pFeatureList, sFeatureSym, iFeatureFid)

        pFClass = pFLayer1.FeatureClass
        iCol = pFClass.FindField(sSearchKey)
        iColOID = pFClass.FindField("OBJECTID")
        ' Falls back to FID when the class has no OBJECTID field.
        If iColOID = -1 Then
            iColOID = pFClass.FindField("FID")
        End If

        'Check every feature of the current class against the previously created feature list of features with matching attribute values.
        If ((iCol <> -1) And (iColOID <> -1)) Then
            pSpatFilter2 = New SpatialFilter
            ' Layer 1 candidates are limited to the search area inside layer 2's area of interest,
            ' so only features near both layers are compared.
            pSpatFilter2.Geometry = pPoly2
            pSpatFilter2.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

            ' iFeatureListIndex1 comes back as the number of layer 1 entries to check.
            CommonL.BuildFeatureList(pFLayer1, pSpatFilter2, iFeatureListIndex1, sSearchKey, iFeatureListMaxIndex1, pFeatureList1, sFeatureSym1, iFeatureFid1)
            iNumRecs = iFeatureListIndex1
            For iIdx = 0 To iFeatureListIndex1 - 1
                sMapunit1 = sFeatureSym1(iIdx)
                iFid1 = iFeatureFid1(iIdx)
                'See if that feature has a mismatched edge with any features in the previously created feature list that represent the same attribute value.

                'compare each individual edge in pgeom to the features in the feature list
                'if one is not found, add to table
                If HasMismatchedEdgeWithLayer2Feature(pFeatureList1(iIdx), iL2IdxFid, sMapunit2) Then
                    pRow = dt.NewRow
                    pRow(0) = iFid1
                    pRow(1) = sMapunit1
                    pRow(2) = iL2IdxFid
                    pRow(3) = sMapunit2
                    InsertIntoTableAlphabetically(dt, pRow)

                End If
                iL2Idx = iL2Idx + 1
                ' With 250 features, the label shows 20% after 50. iNumRecs is nonzero here
                ' because the loop only runs when features were found.
                iPercentDone = CInt((100 * iL2Idx) / iNumRecs)
                If iPercentDone > 100 Then iPercentDone = 100
                lbPercentComplete.Text = "Progress: " & Str(iPercentDone) & "% Complete"
                lbPercentComplete.Update()
            Next iIdx
        End If

    End Sub
    ''' <summary>
    ''' Keeps rows ordered by symbol 1 (column 1), then symbol 2 (column 3). A new row goes ahead of
    ''' existing rows with equal keys. Each insert scans the table, so cost grows with the square of
    ''' the row count.
    ''' </summary>
    Private Sub InsertIntoTableAlphabetically(ByVal pTable As DataTable, ByVal pRow As DataRow)
        Dim i As Integer
        For i = 0 To pTable.Rows.Count - 1
            If pRow(1) < pTable.Rows(i)(1) Then
                pTable.Rows.InsertAt(pRow, i)
                Exit Sub
            ElseIf pRow(1) = pTable.Rows(i)(1) Then
                If pRow(3) <= pTable.Rows(i)(3) Then
                    pTable.Rows.InsertAt(pRow, i)
                    Exit Sub
                End If
            End If
        Next
        pTable.Rows.Add(pRow)

    End Sub

    ''' <summary>
    ''' Scans the layer 2 features in list order and stops at the first decision. The first mismatch
    ''' returns True with that feature's FID and symbol. The first full match returns False, even if
    ''' later features would mismatch. With no decision, iFid2 is -1 and sSym2 is empty. It uses the
    ''' form's dTolerance, so btnSearch must set that first.
    ''' </summary>
    Private Function HasMismatchedEdgeWithLayer2Feature(ByVal pGeom As IGeometry4, ByRef iFid2 As Integer, ByRef sSym2 As String) As Boolean
        ' Loop through all of the previously built feature list features and compare the edges of the two features to determine if they are aligned.
        ' Return true as soon as a mis-aligned edge is found and false if the original feature does not have mismatched edges with any of the previously built list of features.
        Dim i As Integer
        Dim bMatch As Boolean
        For i = 0 To iFeatureListIndex - 1
            If TheEdgesDontMatch(pGeom, pFeatureList(i), bMatch, dTolerance) Then
                sSym2 = sFeatureSym(i)
                iFid2 = iFeatureFid(i)
                Return True
            Else
                If bMatch Then
                    sSym2 = ""
                    iFid2 = -1
                    Return False
                End If
            End If
        Next i
        sSym2 = ""
        iFid2 = -1
        Return False

    End Function
    ''' <summary>
    ''' Returns True for a mismatch. bMatch is True only for a full match. Both False means this
    ''' pair decides nothing, and the caller moves on to the next feature. A shared line is tested
    ''' before an overlap, so two polygons that share a boundary never reach the overlap test.
    ''' </summary>
    Public Shared Function TheEdgesDontMatch(ByVal pGeo1 As IGeometry4, ByVal pGeo2 As IGeometry4, ByRef bMatch As Boolean, ByVal dTolerance As Double) As Boolean
        'bMatch is a parameter that returns true if the complete line matches and false if it does not.

        Dim pGeo As IGeometry4
        Dim pPoly As IPolygon4
        Dim pTOper As ITopologicalOperator
        Dim dLength As Double
        ' A cheap envelope test runs before the topological operations. Pairs that are far apart
        ' decide nothing.
        If CommonL.ExtentsNotClose(pGeo1.Envelope, pGeo2.Envelope, dTolerance) Then
            bMatch = False
            Return False
        End If
        pTOper = pGeo1
        Try
            ' A failed intersection counts as neither match nor mismatch, so the pair is skipped
            ' and the search is not aborted.
            pGeo = pTOper.Intersect(pGeo2, esriGeometryDimension.esriGeometry1Dimension)
        Catch ex As Exception
            bMatch = False
            Return False
        End Try

        If Not pGeo.IsEmpty Then 'found a line match.  See if the complete line matches.
            ' A shared line whose ends don't line up is reported only when it is longer than the
            ' tolerance. With a tolerance of 3, a touching segment of length 2 is ignored.
            If No2SidesExactlyMatch(pGeo, pGeo1, pGeo2, dTolerance) Then
                If CommonL.LengthOfLineGeometry(pGeo) > dTolerance Then
                    bMatch = False
                    Return True
                Else
                    bMatch = False
                    Return False
                End If
            Else
                bMatch = True
                Return False
            End If
        End If
        Try
            pGeo = pTOper.Intersect(pGeo2, esriGeometryDimension.esriGeometry2Dimension)
        Catch ex As Exception
            bMatch = False
            Return False
        End Try

        If Not pGeo.IsEmpty Then 'find a polygon match.  See if the line belongs.
            ' For overlapping polygons, a WidthOfPolygon result at or above the tolerance is a
            ' mismatch. Below it, dLength decides between a full match (above tolerance) and no
            ' decision.
            If CommonL.WidthOfPolygon(pGeo, dLength) < dTolerance Then
                If dLength <= dTolerance Then
                    bMatch = False
                    Return False
                Else
                    bMatch = True
                    Return False
                End If
            Else
                bMatch = False
                Return True
            End If
        End If
        bMatch = False
        Return False

    End Function

    ''' <summary>
    ''' pTstGeom must be a polyline, the 1D intersection of pGeo1 and pGeo2. Each end of it is
    ''' snapped onto both polygons. Returns True when, at either end, the two snapped points are
    ''' farther apart than dTolerance. An error is shown and returned as False, which the caller
    ''' treats as a full match.
    ''' </summary>
    Public Shared Function No2SidesExactlyMatch(ByVal pTstGeom As IGeometry4, ByVal pGeo1 As IGeometry4, ByVal pGeo2 As IGeometry4, ByVal dTolerance As Double) As Boolean
        Dim pPt1F, pPt1L, pPt2F, pPt2L As IPoint
        Dim pPt1F1, pPt1L1 As IPoint
        Dim pPt1F2, pPt1L2 As IPoint
        Dim pGeoCrv1, pGeoCrv2 As ICurve

        Dim pGeoPt As IPoint
        Dim pPolyline As IPolyline
        pGeoPt = New ESRI.ArcGIS.Geometry.PointClass

        pPolyline = pTstGeom
        pPt1F = pPolyline.FromPoint
        pPt2F = pPolyline.ToPoint
        pGeoCrv1 = pGeo1
        pGeoCrv2 = pGeo2

        pPt1F1 = New ESRI.ArcGIS.Geometry.PointClass
        pPt1F2 = New ESRI.ArcGIS.Geometry.PointClass
        pPt1L1 = New ESRI.ArcGIS.Geometry.PointClass
        pPt1L2 = New ESRI.ArcGIS.Geometry.PointClass
        Try
            pPt1F1 = CommonL.ClosestPolygonPoint(pPt1F, pGeo1)
            pPt1F2 = CommonL.ClosestPolygonPoint(pPt1F, pGeo2)
            pPt1L1 = CommonL.ClosestPolygonPoint(pPt2F, pGeo1)
            pPt1L2 = CommonL.ClosestPolygonPoint(pPt2F, pGeo2)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        If Not CommonL.TwoPointsWithinDistance(pPt1F1, pPt1F2, dTolerance) Then
            Return True
        End If
        If Not CommonL.TwoPointsWithinDistance(pPt1L1, pPt1L2, dTolerance) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Coordinates must be exactly equal, with no tolerance. From is compared with From, so the
    ''' same line with reversed direction is not equal.
    ''' </summary>
    Public Shared Function EqualEndPoints(ByVal pLine1 As IPolyline, ByVal pLine2 As IPolyline) As Boolean
        If Not pLine1.FromPoint.X = pLine2.FromPoint.X Or Not pLine1.FromPoint.Y = pLine2.FromPoint.Y Then
            Return False
        End If
        If Not pLine1.ToPoint.X = pLine2.ToPoint.X Or Not pLine1.ToPoint.Y = pLine2.ToPoint.Y Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Zooms to the combined extent of both polygons in the clicked row and selects them. The map
    ''' selection is cleared first.
    ''' </summary>
    Private Sub dgPolygons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPolygons.Click

        'zoom to selected row
        Dim iCount, i, j, iFID As Integer
        Dim pFeatureClass2 As IFeatureClass
        Dim pFeatureClass As IFeatureClass
        Dim pFeature As IFeature
        Dim pFeature2 As IFeature
        Dim pDoc As IDocument
        pFeature = Nothing
        pFeature2 = Nothing

        pDoc = pMxDocument
        For iCount = 0 To iTableSize - 1
            If dgPolygons.IsSelected(iCount) = True Then

                '****added in ArcGIS 9****
                Dim pUID As New UID
                i = CType(dgPolygons.Item(iCount, 0), Integer)
                pFeatureClass = pFLayer1.FeatureClass
                pFeature = pFeatureClass.GetFeature(i)
                j = CType(dgPolygons.Item(iCount, 2), Integer)
                If j = -1 Then
                    pMxDocument.ActiveView.Extent = pFeature.Extent
                Else
                    pFeatureClass2 = pFLayer2.FeatureClass
                    pFeature2 = pFeatureClass2.GetFeature(j)
                    pMxDocument.ActiveView.Extent = CommonL.CombinedExtent(pFeature.Extent, pFeature2.Extent)
                End If
                Dim pFSel As IFeatureSelection
                Dim pFSel2 As IFeatureSelection
                pFSel = pFLayer1
                pFSel2 = pFLayer2
                pMap.ClearSelection()
                pFSel.Add(pFeature)
                pFSel2.Add(pFeature2)
                pMxDocument.ActiveView.Refresh()
                Exit For
            End If
        Next iCount


    End Sub

    ''' <summary>
    ''' Double click zooms to the layer 1 polygon only. It selects that polygon and, when column 2
    ''' holds a FID, its layer 2 partner.
    ''' </summary>
    Private Sub dgPolygons_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPolygons.DoubleClick
        'zoom to selected row
        Dim iCount, i, j As Integer
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureClass2 As IFeatureClass
        Dim pFeature As IFeature
        Dim pFeature2 As IFeature
        Dim pDoc As IDocument
        pDoc = pMxDocument
        For iCount = 0 To iTableSize - 1
            If dgPolygons.IsSelected(iCount) = True Then

                '****added in ArcGIS 9****
                Dim pUID As New UID
                i = CType(dgPolygons.Item(iCount, 0), Integer)
                pFeatureClass = pFLayer1.FeatureClass
                pFeature = pFeatureClass.GetFeature(i)
                pMxDocument.ActiveView.Extent = pFeature.Extent
                Dim pFSel As IFeatureSelection
                pFSel = pFLayer1
                pMap.ClearSelection()
                pFSel.Add(pFeature)
                j = CType(dgPolygons.Item(iCount, 2), Integer)
                If j <> -1 Then
                    pFeatureClass2 = pFLayer2.FeatureClass
                    pFeature2 = pFeatureClass2.GetFeature(j)
                    Dim pFSel2 As IFeatureSelection
                    pFSel2 = pFLayer2
                    pFSel2.Add(pFeature2)
                End If
                pMxDocument.ActiveView.Refresh()
                Exit For
            End If
        Next iCount


    End Sub

    Private Sub dgPolygons_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgPolygons.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Right Then
        End If

    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

        ' Converts the tolerance into map units.
        dTolerance = Val(tbError.Text) / MapUnitsToMetersCoversionFactor(pMxDocument)
        ' Feet input is converted to meters by dividing by 3.281. For example, 3 feet in a meters
        ' map becomes about 0.914.
        If cbUnits.Text = "Feet" Then dTolerance /= 3.281


        If cbSurvey2.Text <> "" Then
            lbPercentComplete.Text = "Progress: 0% Complete"
            lbPercentComplete.Update()
            BuildMismatchEdgeFeatureList()
        Else
            If cbSurvey1.Text <> "" Then
                MsgBox("You must first select a survey area 2 value.")
            Else
                MsgBox("You must first select values for survey area 1 and 2.")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns meters per map unit. Unknown units return 1, so the tolerance is used as entered.
    ''' </summary>
    Public Shared Function MapUnitsToMetersCoversionFactor(ByVal pMxDoc As IMxDocument) As Double
        Dim eUnits As esriUnits
        Dim dConvert As Double
        eUnits = pMxDoc.FocusMap.MapUnits
        Select Case eUnits
            Case esriUnits.esriFeet
                dConvert = 0.30478512648582745
            Case esriUnits.esriMeters
                dConvert = 1
            Case esriUnits.esriInches
                dConvert = 0.0254
            Case esriUnits.esriCentimeters
                dConvert = 0.01
            Case esriUnits.esriDecimeters
                dConvert = 0.1
            Case esriUnits.esriKilometers
                dConvert = 1000
            Case esriUnits.esriMiles
                dConvert = 1609.265467845169
            Case esriUnits.esriMillimeters
                dConvert = 0.001
            Case esriUnits.esriNauticalMiles
                dConvert = 1852.0
            Case esriUnits.esriYards
                dConvert = 0.9143553794574825
            Case Else
                dConvert = 1 'unknown - don't do any conversions
        End Select
        MapUnitsToMetersCoversionFactor = dConvert

    End Function


End Class
