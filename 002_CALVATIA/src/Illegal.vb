Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports EditToolbar

Public Class Illegal

    Dim pMap As IMap
    Dim sDomain As String
    Dim iTableSize As Integer
    Dim pFeatureToModify As IFeature
    Dim pFeatureLayerModify As IFeatureLayer
    Dim pSymHashTable As Hashtable

    'Encapsulations
    Private items As QCItemList

    Private Sub Illegal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pSymHashTable = New Hashtable
        pMap = pMxDocument.FocusMap
        BuildDomainList(pMap)

        Dim pDockWin As IDockableWindow
        Dim pDockWinMgr As IDockableWindowManager
        Dim pUID As New UIDClass
        pUID.Value = "EditToolbar.QCErrorInspectorWindow"
        pDockWinMgr = pApplication
        pDockWin = pDockWinMgr.GetDockableWindow(pUID)

        ' The list is the one held by the error inspector dockable window, so items added here
        ' show up in that window.
        items = pDockWin.UserData

        If pExtentFilter Is Nothing Then
            pExtentFilter = New SpatialFilterClass
        End If

        ' In any other AOI mode the filter geometry keeps whatever it had before. Selection mode
        ' reads from the layer selection, but AccumlateSymbols still searches with this filter.
        If items.AOIMode = QCAOIModes.FullExtent Then
            pExtentFilter.Geometry = pMxDocument.ActiveView.FullExtent
        ElseIf items.AOIMode = QCAOIModes.VisibleExtent Then
            pExtentFilter.Geometry = pMxDocument.ActiveView.Extent
        End If
        pExtentFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
    End Sub

    Private Sub BuildDomainList(ByVal pM As IMap)

        Dim i As Integer
        Dim iNumDomains As Integer = 0
        Dim iNumLayers As Integer
        Dim iMUSYMField As Integer
        Dim aDomains(128) As String
        Dim pFeatureCursor As IFeatureCursor
        Dim j As Integer, k As Integer
        Dim pFeature As IFeature
        Dim pFCLayer As IFeatureLayer
        Dim aLayers(128) As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim sName As String

        'Get an array of all layers in map
        Call CommonL.BuildFeatureLayerList(pM, aLayers, iNumLayers)

        'Loop thru each layer
        For i = 0 To iNumLayers - 1
            pFCLayer = aLayers(i)
            pFeatureClass = pFCLayer.FeatureClass
            iMUSYMField = pFeatureClass.FindField("MUSYM")
            ' Layers without a MUSYM field can never be domains.
            If iMUSYMField = -1 Then GoTo cont

            'Get first feature in featureclass to check shape type.
            'If polygon type then get layer name as domain list name.
            pFeatureCursor = pFeatureClass.Search(Nothing, False)
            pFeature = pFeatureCursor.NextFeature
            ' Only the first feature's shape is checked, so a layer counts as a polygon domain
            ' only if its first feature is a polygon. A layer with no features is never offered.
            If pFeature Is Nothing OrElse pFeature.Shape.GeometryType <> esriGeometryType.esriGeometryPolygon Then GoTo cont

            sName = pFCLayer.Name
            'If no domains have been added then just add layer
            If iNumDomains = 0 Then
                iNumDomains = iNumDomains + 1
                aDomains(0) = sName
                GoTo cont
            End If

            'Loop thru domain array
            For j = 0 To iNumDomains - 1
                'Check to see if layer name is already in array
                If sName = aDomains(j) Then GoTo cont 'Domain already in list
                'Determine where this layer name goes. Alphabetically.
                If sName < aDomains(j) Then
                    'Wedge it, Shove those greater than down one in array
                    For k = iNumDomains To j + 1 Step -1 'Move everybody down
                        aDomains(k) = aDomains(k - 1)
                    Next k
                    aDomains(j) = sName 'Place it
                    iNumDomains = iNumDomains + 1
                    GoTo cont ' get next feature
                End If

                'If got to last element then just add at the end of array
                If j = iNumDomains - 1 Then
                    aDomains(iNumDomains) = sName
                    iNumDomains = iNumDomains + 1
                    GoTo cont ' get next feature
                End If

            Next j 'End Inner For Loop
cont:
        Next i 'End Main for Loop

        For i = 0 To iNumDomains - 1
            cbDomains.Items.Add(aDomains(i))
        Next i

    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Call PopulateDataGrid()
        ' The form is disposed after a single search, so a new search needs a new form.
        Dispose(True)

    End Sub

    Private Sub PopulateDataGrid()
        'Wrapping in a try block will keep exceptions from propagating to ESRI
        Try
            'Ensure that all of the ambiguity items have been removed before processing begins
            items.RemoveAllItemsFromTask("Illegal Symbols")

            If cbNull.Checked Then
                Call PopulateWithNullPolygons(pMap)
            End If

            If cbDomain.Checked Then
                Call PopulateWithExcludedPolygons(pMap)
            End If

        Catch ex As Exception
            'Show the error, so a search cut short is not taken for a full one
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub PopulateWithNullPolygons(ByVal pM As IMap)

        Dim i As Integer
        Dim iNumLayers As Integer = 0

        Dim j As Integer
        Dim pFCLayer As IFeatureLayer

        Dim pFeatureClass As IFeatureClass
        Dim pLayerFeatureCursor As IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim iMUSYMField As Integer
        Dim iOIDField As Integer
        Dim iOID As Integer

        Dim sMUSYM As String

        For i = 0 To pM.LayerCount - 1
            If TypeOf (pM.Layer(i)) Is IFeatureLayer Then
                pFCLayer = pM.Layer(i)
                pFeatureClass = pFCLayer.FeatureClass

                'Ensure that the layer has a MUSYM and OBJECTID or FID
                iMUSYMField = pFeatureClass.FindField("MUSYM")
                iOIDField = pFeatureClass.FindField("OBJECTID")
                If iOIDField = -1 Then
                    iOIDField = pFeatureClass.FindField("FID")
                End If
                If iMUSYMField = -1 Or iOIDField = -1 Then
                    'Layer must contain MUSYM/OBJECTID/FID
                Else
                    'Get the features based upon the specifed area of interest
                    If items.AOIMode = QCAOIModes.SelectedFeatures Then
                        Dim pFeatureSelection As IFeatureSelection = pFCLayer
                        Dim pSelectionSet As ISelectionSet = pFeatureSelection.SelectionSet
                        pSelectionSet.Search(Nothing, False, pLayerFeatureCursor)
                    Else
                        pLayerFeatureCursor = pFeatureClass.Search(pExtentFilter, False)
                    End If

                    'Get each feature and add it to the Display Grid
                    If Not pLayerFeatureCursor Is Nothing Then
                        pFeature = pLayerFeatureCursor.NextFeature
                        While Not pFeature Is Nothing
                            ' Values into variables
                            sMUSYM = Convert.ToString(pFeature.Value(iMUSYMField))
                            iOID = pFeature.Value(iOIDField)
                            ' Only an empty string or a single space counts as null. Two spaces or
                            ' a tab are not flagged here.
                            If sMUSYM = "" Or sMUSYM = " " Then
                                items.AddItem("Illegal Symbols", "Null Polygon", pFeature)
                            End If
                            pFeature = pLayerFeatureCursor.NextFeature
                        End While
                    End If
                End If
            End If
        Next i
    End Sub

    Private Sub PopulateWithExcludedPolygons(ByVal pM As IMap)

        Dim i As Integer
        Dim iNumLayers As Integer = 0
        Dim iErrCounter As Integer = 0

        Dim j As Integer
        Dim pFCLayer As IFeatureLayer

        Dim pFeatureClass As IFeatureClass
        Dim pLayerFeatureCursor As IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim iMUSYMField As Integer
        Dim iOIDField As Integer
        Dim iOID As Integer
        Dim iFeatCount As Integer

        Dim sMUSYM As String

        'Check to see if there are elements in the dropdown
        If sDomain = "" Then Exit Sub

        For i = 0 To pM.LayerCount - 1
            If TypeOf (pM.Layer(i)) Is IFeatureLayer Then
                pFCLayer = pM.Layer(i)
                pFeatureClass = pFCLayer.FeatureClass

                'Ensure that the layer has a MUSYM and OBJECTID or FID
                iMUSYMField = pFeatureClass.FindField("MUSYM")
                iOIDField = pFeatureClass.FindField("OBJECTID")
                If iOIDField = -1 Then
                    iOIDField = pFeatureClass.FindField("FID")
                End If
                ' The domain layer is matched by name, so every layer with that name is left out
                ' of the check, not just the one the symbols came from.
                If pFCLayer.Name = sDomain Or iMUSYMField = -1 Or iOIDField = -1 Then
                    GoTo NextFeatureLayer    'Exclude this map unit domain itself from resulting polygons    
                    'Layer must contain MUSYM/OBJECTID/FID
                Else
                    If items.AOIMode = QCAOIModes.SelectedFeatures Then
                        Dim pFeatureSelection As IFeatureSelection = pFCLayer
                        Dim pSelectionSet As ISelectionSet = pFeatureSelection.SelectionSet
                        pSelectionSet.Search(Nothing, False, pLayerFeatureCursor)
                        iFeatCount = pSelectionSet.Count
                    Else
                        pLayerFeatureCursor = pFeatureClass.Search(pExtentFilter, False)
                        ' This count only sets the progress bar maximum. It is not used to bound
                        ' the loop.
                        iFeatCount = pFeatureClass.FeatureCount(pExtentFilter)
                    End If

                    'Get each feature and add it to the Display Grid
                    If Not pLayerFeatureCursor Is Nothing Then

                        pApplication.StatusBar.ShowProgressBar("Looking for Illegal Symbols...", 0, iFeatCount, 1, True)

                        pFeature = pLayerFeatureCursor.NextFeature
                        While Not pFeature Is Nothing

                            pApplication.StatusBar.StepProgressBar()

                            ' Values into variables
                            sMUSYM = Convert.ToString(pFeature.Value(iMUSYMField))
                            iOID = pFeature.Value(iOIDField)
                            ' Hashtable keys on strings match exactly and case-sensitively, so
                            ' "Ab" is outside a domain that only holds "AB". A blank symbol is
                            ' reported here too unless the domain itself contains a blank.
                            If Not pSymHashTable.ContainsKey(sMUSYM) Then
                                'Add feature to QC Error Items
                                items.AddItem("Illegal Symbols", sMUSYM & " is outside domain", pFeature)
                                iErrCounter = iErrCounter + 1
                            End If
                            pFeature = pLayerFeatureCursor.NextFeature
                        End While

                        pApplication.StatusBar.HideProgressBar()
                    End If
                End If
            End If
NextFeatureLayer:
        Next i
    End Sub

    Private Sub InsertIntoTableAlphabetically(ByVal pTable As DataTable, ByVal pRow As DataRow)
        Dim i As Integer

        For i = 0 To pTable.Rows.Count - 1
            ' Sorts by column 2. A row whose value equals an existing one is placed before that
            ' row, so duplicates are kept.
            If pRow(2) < pTable.Rows(i).Item(2) Then
                pTable.Rows.InsertAt(pRow, i)
                Exit Sub
            ElseIf pRow(2) = pTable.Rows(i).Item(2) Then
                pTable.Rows.InsertAt(pRow, i)
                Exit Sub
            End If
        Next i
        pTable.Rows.Add(pRow)
    End Sub

    Private Sub InsertIntoTableAlphabeticallyIndexedNoDups(ByVal pTable As DataTable, ByVal pRow As DataRow, ByVal j As Integer)
        Dim i As Integer

        For i = 0 To pTable.Rows.Count - 1
            ' Sorts by column j. A row whose value is already present is dropped without being
            ' added.
            If pRow(j) < pTable.Rows(i).Item(j) Then
                pTable.Rows.InsertAt(pRow, i)
                Exit Sub
            ElseIf pRow(j) = pTable.Rows(i).Item(j) Then
                Exit Sub
            End If
        Next i
        pTable.Rows.Add(pRow)
    End Sub

    Private Function SymbolNotInList(ByVal sSymbol As String) As Boolean
        If pSymHashTable.ContainsKey(sSymbol) Then
            SymbolNotInList = False
        Else
            SymbolNotInList = True
        End If
    End Function

    Private Sub cbDomains_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDomains.SelectedIndexChanged
        ' Picking an entry rebuilds the symbol table at once, so the table always reflects the
        ' current choice before a search.
        sDomain = cbDomains.SelectedItem
        Call AccumlateSymbols()
    End Sub

    Private Sub AccumlateSymbols()
        Dim pFL As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim i As Integer
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim iMUSYMField As Integer
        Dim sSymbol As String

        If sDomain = "" Then Exit Sub

        'Check to see if the selected name corresponds to any layer names
        For i = 0 To pMap.LayerCount - 1
            If TypeOf (pMap.Layer(i)) Is IFeatureLayer Then
                pFL = pMap.Layer(i)
                pFeatureClass = pFL.FeatureClass
                iMUSYMField = pFeatureClass.FindField("MUSYM")
                If sDomain = pFL.Name And iMUSYMField <> -1 Then
                    'Gather all of the data in the layer
                    pFeatureCursor = pFeatureClass.Search(pExtentFilter, False)
                    pFeature = pFeatureCursor.NextFeature()
                    If pSymHashTable Is Nothing Then
                        pSymHashTable = New Hashtable
                    Else
                        pSymHashTable.Clear()
                    End If
                    ' When the domain layer has no features in the extent, the table is left
                    ' empty, not holding the symbols from the earlier selection.
                    If pFeature Is Nothing Then GoTo NoFeatures
                    Do While Not pFeature Is Nothing
                        sSymbol = Convert.ToString(pFeature.Value(iMUSYMField))
                        If Not pSymHashTable.ContainsKey(sSymbol) Then
                            ' Each symbol is kept once, with the OID of the first feature that had
                            ' it. The checks read only the keys.
                            pSymHashTable.Add(sSymbol, pFeature.OID)
                        End If
                        pFeature = pFeatureCursor.NextFeature()
                    Loop
                    ' Symbols come only from the first layer whose name matches and that has
                    ' MUSYM.
                    Exit Sub
                End If
            End If
NoFeatures:
        Next i 'effectively I have looped thru all of the elements in the layer that matched the domain
    End Sub

    ''' <summary>
    ''' Walks the extent corners in order and closes the ring at the start. For an extent of
    ''' (0,0)-(10,5) the points are (0,0), (10,0), (10,5), (0,5), (0,0).
    ''' </summary>
    Public Shared Function CreateAPolygonFromExtent(ByVal pExt As IEnvelope) As IPolygon
        Dim pPoly As Polygon
        Dim pPoint As Point

        pPoint = New Point
        pPoly = New Polygon

        pPoint.X = pExt.XMin
        pPoint.Y = pExt.YMin
        CType(pPoly, IPointCollection).AddPoint(pPoint)
        pPoint.X = pExt.XMax
        CType(pPoly, IPointCollection).AddPoint(pPoint)
        pPoint.Y = pExt.YMax
        CType(pPoly, IPointCollection).AddPoint(pPoint)
        pPoint.X = pExt.XMin
        CType(pPoly, IPointCollection).AddPoint(pPoint)
        pPoint.X = pExt.XMin
        pPoint.Y = pExt.YMin
        CType(pPoly, IPointCollection).AddPoint(pPoint)
        Return pPoly
    End Function

End Class
