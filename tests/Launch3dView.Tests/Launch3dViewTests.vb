Imports ArcMapStandIn
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.ArcScene
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.IO.Esri

''' <summary>
''' Each test writes fresh data with MakeData and starts a new ArcMap through Start, which first
''' closes every open form and shuts down each running application. It then drives the add-in with
''' text commands to the session and checks three things: the ArcScene document, the files written
''' under TempFolder, and the messages DialogWatcher caught.
''' </summary>
Public Class Launch3dViewTests

    <Fact>
    Public Sub View3DDataStartsArcSceneWithTheChosenLayersCutToTheView()
        Dim s = Start(MakeData())
        ' The view 0 0 30 30 holds wells W1 (5,5), W2 (15,5) and W3 (25,25), while W4 (60,60) and
        ' W5 (80,80) lie outside it; the definition query DEPTH > 1 then drops W1, leaving only W2
        ' and W3 for the export check below.
        s.Run("zoom 0 0 30 30")
        CType(s.FindLayer("wells"), IFeatureLayerDefinition).DefinitionExpression = "DEPTH > 1"
        Launch(s, "wells", "dem.tif")

        Dim sc = Scene()
        Assert.Equal("Layers", sc.Name)
        Assert.Equal({"wells", "dem.tif"}, Names(sc))
        ' The scene's wells layer must carry its own renderer object rather than share the ArcMap
        ' layer's, and that renderer is a simple renderer.
        Assert.NotSame(CType(s.FindLayer("wells"), IGeoFeatureLayer).Renderer, CType(sc.Layer(0), IGeoFeatureLayer).Renderer)
        Assert.IsType(Of SimpleRendererClass)(CType(sc.Layer(0), IGeoFeatureLayer).Renderer)
        ' Only the wells in the view that pass the layer's definition query are exported (C:/temp was missing).
        Assert.Equal({"W2", "W3"}, Shapefile.ReadAllFeatures(TempFolder & "/wells.shp").Select(Function(f) CStr(f.Attributes("NAME"))))
        ' The scene's raster layer points at the copy written under TempFolder, not at the source
        ' file MakeData made.
        Assert.Equal(TempFolder & "/dem.tif", CType(sc.Layer(1), IRasterLayer).FilePath)
        Assert.True(File.Exists(TempFolder & "/dem.tif"))
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    <Fact>
    Public Sub ASecondLaunchReadsTheArcMapDocumentAndClosingTheSceneRemovesTheTempFolder()
        Dim s = Start(MakeData())
        ' soils sits in a group whose first layer is a raster, so the group's layers are listed.
        Dim group As New GroupLayerClass With {.Name = "survey"}
        ' The group's first layer is dem.tif, the raster that makes the add-in list the group's
        ' members.
        group.LayerList.AddRange({s.FindLayer("dem.tif"), s.FindLayer("soils")})
        ' The moved layers are taken off the map's top level, so each appears in the table of
        ' contents only once, inside the group.
        s.App.Doc.Map.LayerList.RemoveAll(AddressOf group.LayerList.Contains)
        s.App.Doc.Map.LayerList.Add(group)
        Launch(s, "wells")
        ' The first launch's scene is kept to check that the second launch opens another one and
        ' that closing the second returns to it.
        Dim first = SceneCommands.Current()
        Launch(s, "soils")
        Assert.NotSame(first, SceneCommands.Current())
        Assert.Equal({"soils"}, Names(Scene()))
        Assert.True(File.Exists(TempFolder & "/soils.shp"))
        ' Closing the scene deletes the whole TempFolder, including the soils.shp the second
        ' launch wrote.
        s.Run("scene close")
        Assert.False(Directory.Exists(TempFolder))
        Assert.Same(first, SceneCommands.Current())
        Assert.Empty(DialogWatcher.Messages)
        ' With only ArcScene left in the running-object table the form opens with no layers instead of waiting.
        s.App.Shutdown()
        s.Run("click Launch3dView.btnLaunch3dDataView")
        Assert.Empty(CType(Control("lsbTOCLayers"), System.Windows.Forms.ListBox).Items)
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    <Fact>
    Public Sub AddRemoveAndCancelKeepView3DDataEnabledOnlyWhileLayersAreChosen()
        Dim s = Start(MakeData())
        s.Run("click Launch3dView.btnLaunch3dDataView")
        s.Run("press frmSelect3dViewLayers btnAdd")
        ' Add with no layer chosen only shows the message and leaves lsbSelected empty.
        Assert.Equal({"Please select a layer before clicking the add button"}, DialogWatcher.Messages)
        s.Run("set frmSelect3dViewLayers lsbTOCLayers wells")
        s.Run("set frmSelect3dViewLayers lsbTOCLayers soils")
        s.Run("set frmSelect3dViewLayers lsbTOCLayers dem.tif")
        s.Run("press frmSelect3dViewLayers btnAdd")
        s.Run("set frmSelect3dViewLayers lsbSelected wells")
        s.Run("press frmSelect3dViewLayers btnRemove")
        ' btnStart3D stays enabled while at least one layer remains chosen.
        Assert.True(Control("btnStart3D").Enabled)
        s.Run("set frmSelect3dViewLayers lsbSelected soils")
        s.Run("press frmSelect3dViewLayers btnRemove")
        s.Run("set frmSelect3dViewLayers lsbSelected dem.tif")
        s.Run("press frmSelect3dViewLayers btnRemove")
        ' Once the last chosen layer is removed, both Start and Remove are disabled.
        Assert.False(Control("btnStart3D").Enabled)
        Assert.False(Control("btnRemove").Enabled)
        s.Run("press frmSelect3dViewLayers btnCancel")
        ' The first Cancel closes the form, so a second press finds no such form and the session
        ' throws ArgumentException; no scene was ever started.
        Assert.Throws(Of ArgumentException)(Function() s.Run("press frmSelect3dViewLayers btnCancel"))
        Assert.Null(SceneCommands.Current())
        ' A map of 37 layers lists them all.
        s = Start(Enumerable.Repeat(MakeData()(1), 37).ToArray())
        s.Run("click Launch3dView.btnLaunch3dDataView")
        ' The same wells file is added 37 times, and every copy appears in the list.
        Assert.Equal(37, CType(Control("lsbTOCLayers"), System.Windows.Forms.ListBox).Items.Count)
    End Sub

    <Fact>
    Public Sub RastersGoToTheBottomWithGridHiddenAndOtherFormatsRefused()
        Dim files = MakeData()
        ' elev is a folder holding hdr.adf, an ESRI GRID; ortho.sid is MrSID; dem.asc is an ASCII
        ' grid, a format the add-in refuses.
        Directory.CreateDirectory("elev")
        File.WriteAllText("elev/hdr.adf", "grid")
        File.WriteAllText("ortho.sid", "msid")
        File.WriteAllText("dem.asc", "ncols 1 nrows 1 xllcorner 0 yllcorner 0 cellsize 10 7")
        Dim s = Start(files(1), Path.GetFullPath("elev"), Path.GetFullPath("ortho.sid"), Path.GetFullPath("dem.asc"))
        ' An ArcScene already runs, so ArcMap is not the last application in the running-object table.
        Launch(s, "wells")
        ' The rasters are named before wells, yet wells comes out on top.
        Launch(s, "dem.asc", "ortho.sid", "elev", "wells")

        ' dem.asc is dropped and produces the single format message checked below; the GRID and
        ' MrSID layers follow the feature layer.
        Assert.Equal({"wells", "elev", "ortho.sid.sid"}, Names(Scene()))
        ' The GRID layer is added hidden and the MrSID layer visible.
        Assert.False(Scene().Layer(1).Visible)
        Assert.True(Scene().Layer(2).Visible)
        Assert.True(File.Exists(TempFolder & "/elev/hdr.adf"))
        Assert.Equal({"Please use ESRI GRID, TIFF, IMAGINE or MrSID raster formats"}, DialogWatcher.Messages)
    End Sub

    <Fact>
    Public Sub Set3DPropertiesDrapesTheSceneOnTheSelectedRasterAndZoomsToTheSelection()
        Dim files = MakeData()
        ' A GRID named by its year.
        File.WriteAllText(Directory.CreateDirectory("2010").FullName & "/hdr.adf", "grid")
        Dim s = Start(files.Concat({Path.GetFullPath("2010")}).ToArray())
        s.Run("zoom 0 0 30 30")
        Launch(s, "wells", "soils", "dem.tif", "2010")
        ' Of the selected layers, dem.tif is the only raster, so every scene layer is draped on
        ' its copy.
        s.Run("scene toc wells dem.tif")
        s.Run("scene click Launch3dView.btnSxSet3DProps")

        Dim sc = Scene()
        Dim surface = Function(l As ILayer) CType(CType(CType(CType(l, ILayerExtensions).Extension(0), I3DProperties).BaseSurface, IRasterSurface).RasterBand, FileRasterBand).Raster.FilePath
        Assert.Equal({"soils", "wells", "dem.tif", "2010"}, Names(sc))
        For Each l In sc.LayerList
            Dim p = CType(CType(l, ILayerExtensions).Extension(0), I3DProperties)
            Assert.Equal(esriBaseOption.esriBaseSurface, p.BaseOption)
            Assert.Equal(TempFolder & "/dem.tif", surface(l))
            ' Raster layers get depth priority 10 and all other layers 0.
            Assert.Equal(If(TypeOf l Is IRasterLayer, 10, 0), CInt(p.DepthPriorityValue))
        Next
        ' The raster copy has the extent it was clipped to: the view.
        Assert.Equal({0.0, 0.0, 30.0, 30.0}, {sc.CameraBox.XMin, sc.CameraBox.YMin, sc.CameraBox.XMax, sc.CameraBox.YMax})
        ' Each selected raster takes its own heights, 2010 by its name; the other layers take the first one's.
        Dim own = {TempFolder & "/dem.tif", TempFolder & "/dem.tif", TempFolder & "/dem.tif", TempFolder & "/2010"}
        ' With two rasters selected, each raster drapes on its own file, and the non-raster layers
        ' use dem.tif, the first one selected.
        s.Run("scene toc dem.tif 2010")
        s.Run("scene click Launch3dView.btnSxSet3DProps")
        Assert.Equal(own, sc.LayerList.Select(surface))
        ' With no raster selected the surfaces stay.
        s.Run("scene toc wells")
        ' With only a feature layer selected there is no raster to drape on, so the surfaces from
        ' the previous press remain.
        s.Run("scene click Launch3dView.btnSxSet3DProps")
        Assert.Equal(own, sc.LayerList.Select(surface))
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    <Fact>
    Public Sub SetVerticalExaggerationSetsTheFactorEnteredAndRefusesOtherText()
        Dim s = Start(MakeData())
        Launch(s, "wells")
        s.Run("scene click Launch3dView.btnSetXF")
        ' The dialog opens showing the current factor, 1.
        Assert.Equal("1", Control("txtFactor").Text)
        s.Run("set frmVerticalExaggeration txtFactor abc")
        ' The text abc is refused with a message, and the factor stays 1.0.
        s.Run("press frmVerticalExaggeration btnOK")
        Assert.Equal(1.0, Scene().ExaggerationFactor)
        Assert.Equal({"Please enter a number for the vertical exaggeration"}, DialogWatcher.Messages)
        s.Run("set frmVerticalExaggeration txtFactor 3")
        ' The value 3 is accepted and the dialog closes, so a further OK finds no form and throws.
        s.Run("press frmVerticalExaggeration btnOK")
        Assert.Equal(3.0, Scene().ExaggerationFactor)
        Assert.Throws(Of ArgumentException)(Function() s.Run("press frmVerticalExaggeration btnOK"))
    End Sub

End Class
