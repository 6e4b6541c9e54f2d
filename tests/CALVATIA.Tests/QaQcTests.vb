Imports System.Windows.Forms
Imports ArcMapStandIn
Imports ESRI.ArcGIS.Geometry
Imports Xunit

Public Class QaQcTests

    ' The toolbar's four items exist and each opens its form; 001's QC toolbar finds the three it names.
    <Fact>
    Public Sub ToolbarItemsAllRunAndOpenTheirForms()
        Dim s = Host.Start(Host.CopyData())
        Dim bar = s.App.Toolbars.Single(Function(b) b.BarCaption = "CALTAVO Domain QA/QC Tools")
        Dim ids = {"CALVATIA.SetExtent", "CALVATIA.IllegalSymbols", "CALVATIA.CommonLines", "CALVATIA.EdgeMismatches"}
        Dim forms = {"Extent", "Illegal", "CommonL", "EdgeMM"}
        Assert.Equal(ids, bar.Items.Select(Function(i) i.ItemId).ToArray())
        For i = 0 To 3
            Assert.Equal("ran " & ids(i), s.Run("click " & ids(i)).Trim())
            Assert.True(FormPrompt.OpenForm(forms(i)).Visible)
        Next
        Assert.Contains("cbDomains:  [domain | soils_a | soils_b]", s.Run("form Illegal"))
        Dim qc = s.App.Toolbars.Single(Function(b) b.BarCaption = "SRITB - QC Toolbar")
        Assert.All(qc.Items.Where(Function(i) i.ItemId.StartsWith("CALVATIA.")), Sub(i) Assert.NotNull(i.Command))
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    ' The work extent chosen is the area of interest the searches use.
    <Fact>
    Public Sub WorkExtentChosenLimitsTheSearch()
        Dim s = Host.Start(Host.CopyData())
        Host.Run(s, "click CALVATIA.SetExtent", "set Extent cbExtent Visible Extent", "press Extent btnDone", Host.Zoom(-1100, 500, 3100, 1100))
        Assert.Equal(EditToolbar.QCAOIModes.VisibleExtent, Host.Items(s).AOIMode)
        Host.Run(s, "click CALVATIA.IllegalSymbols", "set Illegal cbDomains domain", "press Illegal btnSearch")
        Assert.Equal({"soils_a 6 Null Polygon", "soils_a 6  is outside domain"}, Host.IllegalItems(s))
        ' soils_b has no polygon in view, so after soils_a it gives an empty domain, not soils_a's symbols.
        Host.Run(s, Host.Zoom(-900, 650, 900, 950), "click CALVATIA.IllegalSymbols", "set Illegal cbDomains soils_a", "set Illegal cbDomains soils_b", "set Illegal cbNull false", "press Illegal btnSearch")
        Assert.Equal({"domain 0 10 is outside domain", "domain 1 12 is outside domain", "soils_a 3 10 is outside domain", "soils_a 4 20 is outside domain", "soils_a 6  is outside domain"}, Host.IllegalItems(s))

        Host.Run(s, "click CALVATIA.SetExtent", "set Extent cbExtent Full Extent", "press Extent btnDone")
        Assert.Equal(EditToolbar.QCAOIModes.FullExtent, Host.Items(s).AOIMode)
        Host.Run(s, "click CALVATIA.IllegalSymbols", "set Illegal cbDomains domain", "press Illegal btnSearch")
        Assert.Equal(5, Host.IllegalItems(s).Length)
    End Sub

    ' NULL and empty symbols, and symbols the domain lacks, become items of the QC inspector; each check on its
    ' own, and the domain chosen decides what is outside.
    <Fact>
    Public Sub IllegalSymbolsFillTheInspector()
        Dim s = Host.Start(Host.CopyData())
        Host.Run(s, "click CALVATIA.IllegalSymbols", "set Illegal cbDomains domain", "press Illegal btnSearch")
        Assert.Equal({"soils_a 5 Null Polygon", "soils_a 6 Null Polygon", "soils_b 5 99 is outside domain",
                      "soils_a 5  is outside domain", "soils_a 6  is outside domain"}, Host.IllegalItems(s))
        Assert.Empty(Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Name = "Illegal"))

        Host.Run(s, "click CALVATIA.IllegalSymbols", "set Illegal cbDomains domain", "set Illegal cbDomain false", "press Illegal btnSearch")
        Assert.Equal({"soils_a 5 Null Polygon", "soils_a 6 Null Polygon"}, Host.IllegalItems(s))
        ' soils_a as the domain: its symbols (a NULL and an empty one among them) are 10, 20, 12 and the blank.
        Host.Run(s, "click CALVATIA.IllegalSymbols", "set Illegal cbDomains soils_a", "set Illegal cbNull false", "press Illegal btnSearch")
        Assert.Equal({"domain 2 15 is outside domain", "soils_b 3 15 is outside domain", "soils_b 5 99 is outside domain"}, Host.IllegalItems(s))
        ' The inspector then replaces the symbol of an item's polygon.
        DialogWatcher.FillForm = Sub(f) f.Controls.OfType(Of TextBox)().Single().Text = "12"
        Host.Run(s, "click EditToolbar.QCErrorInspectorCommand", "row QCErrorInspector dataGrid1 0 right", "menu QCErrorInspector dataGrid1 Replace Symbol")
        DialogWatcher.FillForm = Nothing
        Dim domainClass = CType(s.FindLayer("domain"), ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass
        Assert.Equal("12", domainClass.GetFeature(2).Value(domainClass.FindField("MUSYM")))
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    ' Only the pair whose symbol pairing is not the dominant one is listed; the grid's actions; Replace Symbol.
    <Fact>
    Public Sub LabelMismatchesListTheMinorityPairing()
        Dim files = Host.CopyData()
        Dim s = Host.Start(files)
        Host.Run(s, "click CALVATIA.CommonLines")
        ClickGrid("CommonL")
        Host.Run(s, "press CommonL btnSearch", "set CommonL cbSurvey1 soils_a", "press CommonL btnSearch")
        Assert.Equal({"You must first select values for survey area 1 and 2.", "You must first select a survey area 2 value."}, DialogWatcher.Messages)
        ' A soils_b polygon lying broadly over soils_a's 12, with a 1 m step in its outline, shares no edge with it.
        Dim b = CType(s.FindLayer("soils_b"), ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass
        Dim over = b.CreateFeature()
        over.Shape = Shape({-900, -500, -500, -899, -899, -900}, {420, 420, 580, 580, 579, 579})
        over.Value(b.FindField("MUSYM")) = "15"
        over.Store()
        Host.Run(s, "set CommonL cbSurvey2 soils_b", "press CommonL btnSearch")
        Assert.Equal({"3|10|3|15"}, Host.Rows("CommonL", "dgPolygons"))
        ' 10 meets 12 twice, 10 and 15 once each; the self-pairing 10-10 does not hide the others, and the overlap
        ' over 12 is no common edge.
        Assert.Equal({"&&&|15|1", "10|10|1", "10|12|2"}, Host.Rows("CommonL", "dgSymbolMap"))
        Host.Run(s, "press CommonL btnSymbolMap")
        Assert.True(FormPrompt.Find("CommonL", "dgSymbolMap").Visible)

        s.Run("row CommonL dgPolygons 0")
        Assert.Equal({0, 600, 2000, 800}, Host.Extent(s))
        Assert.Equal({"soils_b 3", "soils_a 3"}, Host.Selected(s))
        s.Run("zoom 0 0 1 1")
        s.Run("row CommonL dgPolygons 0 double")
        Assert.Equal({0, 600, 1000, 800}, Host.Extent(s))
        Assert.Equal({"soils_b 3", "soils_a 3"}, Host.Selected(s))

        Host.Run(s, "row CommonL dgPolygons 0 right")
        Assert.True(FormPrompt.Find("CommonL", "gbNewSymbol").Visible)
        Assert.Contains("cbEditSymbols:  [10 | 15]", s.Run("form CommonL"))
        Host.Run(s, "set CommonL cbEditSymbols 15", "set CommonL tbNewSymbol 12", "press CommonL btnNewOk")
        Assert.Equal({"3|10|3|12"}, Host.Rows("CommonL", "dgPolygons"))
        Assert.Equal({"10", "12", "12", "12", "20", "99", "12", "15"}, Host.SymbolsOnDisk(files(1)))
        ' Searched by MUKEY, the replace writes MUKEY and keeps MUSYM.
        Host.Run(s, "set CommonL cbSearchKey MUKEY", "press CommonL btnSearch", "row CommonL dgPolygons 0 right", "set CommonL cbEditSymbols 2703", "set CommonL tbNewSymbol 2702", "press CommonL btnNewOk")
        Assert.Equal({"3|2701|3|2702"}, Host.Rows("CommonL", "dgPolygons"))
        Assert.Equal({"10", "12", "12", "12", "20", "99", "12", "15"}, Host.SymbolsOnDisk(files(1)))
        Assert.Equal({"2701", "2702", "2702", "2702", "2704", "2799", "2702", ""}, Host.SymbolsOnDisk(files(1), 1))
        Assert.Equal(2, DialogWatcher.Messages.Count)
    End Sub

    ' The layer-1 polygon whose shared edge is off by more than the tolerance; click and double-click.
    <Fact>
    Public Sub EdgeMismatchesListTheOffsetEdge()
        Dim s = Host.Start(Host.CopyData())
        Host.Run(s, "click CALVATIA.EdgeMismatches")
        ClickGrid("EdgeMM")
        Host.Run(s, "set EdgeMM cbSurvey1 soils_a", "press EdgeMM btnSearch")
        Assert.Equal({"You must first select a survey area 2 value."}, DialogWatcher.Messages)
        ' A 1 m by 190 m soils_b sliver inside soils_a's 12, with a vertex every 10 m along its sides, is no mismatch.
        Dim b = CType(s.FindLayer("soils_b"), ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass
        Dim sliver = b.CreateFeature()
        Dim ys = Enumerable.Range(0, 20).Select(Function(i) 405.0 + 10 * i).ToArray()
        sliver.Shape = Shape(Enumerable.Repeat(-998.5, 20).Concat(Enumerable.Repeat(-999.5, 20)).ToArray(), ys.Concat(ys.Reverse()).ToArray())
        sliver.Value(b.FindField("MUSYM")) = "12"
        sliver.Store()
        Host.Run(s, "set EdgeMM cbSurvey2 soils_b", "press EdgeMM btnSearch")
        Assert.Equal({"4|20|4|20"}, Host.Rows("EdgeMM", "dgPolygons"))

        s.Run("row EdgeMM dgPolygons 0")
        Assert.Equal({0, 800, 2000, 1010}, Host.Extent(s))
        Assert.Equal({"soils_b 4", "soils_a 4"}, Host.Selected(s))
        Host.Run(s, "select none", "row EdgeMM dgPolygons 0 double")
        Assert.Equal({0, 800, 1000, 1000}, Host.Extent(s))
        Assert.Equal({"soils_b 4", "soils_a 4"}, Host.Selected(s))

        ' The 10 m offset is within 12 m, and beyond 30 feet.
        Host.Run(s, "set EdgeMM tbError 12", "press EdgeMM btnSearch")
        Assert.Empty(Host.Rows("EdgeMM", "dgPolygons"))
        ClickGrid("EdgeMM")
        Host.Run(s, "set EdgeMM tbError 30", "set EdgeMM cbUnits Feet", "press EdgeMM btnSearch")
        Assert.Equal({"4|20|4|20"}, Host.Rows("EdgeMM", "dgPolygons"))
        Assert.Single(DialogWatcher.Messages)
    End Sub

    ' The selected-features area of interest (001's QC extent): both sub-areas need a selection, and the search keeps
    ' to the selected polygons' envelope.
    <Fact>
    Public Sub SelectedFeaturesAreaNeedsASelectionInBothSubAreas()
        Dim s = Host.Start(Host.CopyData())
        Host.Run(s, "select soils_a 3", "click EditToolbar.QCExtentSelected")
        Assert.Equal(EditToolbar.QCAOIModes.SelectedFeatures, Host.Items(s).AOIMode)
        Host.Run(s, "click CALVATIA.EdgeMismatches", "set EdgeMM cbSurvey1 soils_a", "set EdgeMM cbSurvey2 soils_b", "press EdgeMM btnSearch")
        Assert.Equal({"No features selected in one or both layers."}, DialogWatcher.Messages)
        Host.Run(s, "select soils_b 2", "click CALVATIA.CommonLines", "set CommonL cbSurvey1 soils_a", "set CommonL cbSurvey2 soils_b", "press CommonL btnSearch")
        ' The envelope of both selections touches rows 1 to 4 of both sub-areas: 10 meets 12 twice and 15 once.
        Assert.Equal({"3|10|3|15"}, Host.Rows("CommonL", "dgPolygons"))
        Assert.Equal({"&&&|15|1", "10|12|2"}, Host.Rows("CommonL", "dgSymbolMap"))
    End Sub

    ' A click on the form's result grid where no row is, as on an empty grid.
    Private Shared Sub ClickGrid(form As String)
        For Each m In {"OnClick", "OnDoubleClick"}
            GetType(Control).GetMethod(m, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(FormPrompt.Find(form, "dgPolygons"), {EventArgs.Empty})
        Next
    End Sub

    Private Shared Function Shape(xs As Double(), ys As Double()) As IGeometry
        Dim p As IPointCollection = New Polygon()
        For i = 0 To xs.Length
            Dim pt As IPoint = New Point()
            pt.PutCoords(Host.X0 + xs(i Mod xs.Length), Host.Y0 + ys(i Mod xs.Length))
            p.AddPoint(pt)
        Next
        Return p
    End Function

    Private Shared Function Box(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As IGeometry4
        Dim p As IPointCollection = New Polygon()
        Dim xs = {x1, x2, x2, x1, x1}, ys = {y1, y1, y2, y2, y1}
        For i = 0 To 4
            Dim pt As IPoint = New Point()
            pt.PutCoords(xs(i), ys(i))
            p.AddPoint(pt)
        Next
        Return p
    End Function

    ' The edge rule with a 3 m tolerance: a shared edge lines up or not, an overlap is wide or a sliver, or apart.
    <Theory>
    <InlineData(1000, 0, 2000, 200, False, True)>
    <InlineData(1000, 0, 2000, 210, True, False)>
    <InlineData(990, 50, 2000, 150, True, False)>
    <InlineData(999, 50, 2000, 150, False, True)>
    <InlineData(1050, 0, 2000, 200, False, False)>
    Public Sub EdgesMatchWithinTheTolerance(x1 As Double, y1 As Double, x2 As Double, y2 As Double, mismatch As Boolean, match As Boolean)
        Dim bMatch As Boolean
        Assert.Equal(mismatch, CALVATIA.EdgeMM.TheEdgesDontMatch(Box(0, 0, 1000, 200), Box(x1, y1, x2, y2), bMatch, 3))
        Assert.Equal(match, bMatch)
    End Sub
End Class
