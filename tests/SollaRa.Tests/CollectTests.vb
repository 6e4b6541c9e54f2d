Imports System.IO
Imports System.Windows.Forms
Imports ArcMapStandIn
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports SollaRa

''' <summary>
''' Each test writes point shapefiles with PointFile, starts the host with Start and sets a GPS fix
''' with the gps command. It then drives the collect dialog through ClickDialog, whose steps each
''' run on a dialog as it is shown, and reads the results back from the layer or the written
''' shapefile.
''' </summary>
Public Class CollectTests

    ''' <summary>
    ''' Gathers every feature of the layer through an unfiltered cursor, in cursor order, including
    ''' the first point that PointFile wrote.
    ''' </summary>
    Private Shared Function Points(s As Session, layer As String) As List(Of IFeature)
        Dim list As New List(Of IFeature)
        Dim cur = CType(s.FindLayer(layer), IFeatureLayer).FeatureClass.Search(Nothing, False)
        Dim f = cur.NextFeature()
        While f IsNot Nothing
            list.Add(f)
            f = cur.NextFeature()
        End While
        Return list
    End Function

    Private Shared Function Value(f As IFeature, name As String) As String
        Return Convert.ToString(f.Value(f.Fields.FindField(name)))
    End Function

    ''' <summary>
    ''' Fills in the dialog and presses Store. When an offset is given, it first opens the offset
    ''' entry, types that distance with bearing 90 (due east) and collects the offset point; with no
    ''' offset the fix itself is stored, and a kind of Nothing leaves the combo untouched.
    ''' </summary>
    Private Shared Sub Store(f As Form, site As String, kind As String, Optional offset As String = Nothing)
        If offset IsNot Nothing Then
            CType(Field(f, "btnOffset"), Button).PerformClick()
            Field(f, "txtDistance").Text = offset
            Field(f, "txtBearing").Text = "90"
            CType(Field(f, "btnCollectPoint"), Button).PerformClick()
        End If
        Field(f, "tbSiteID").Text = site
        Field(f, "tbCollBy").Text = "Ann"
        Field(f, "tbNotes").Text = "note " & site
        If kind IsNot Nothing Then Field(f, "cbObsKind").Text = kind
        CType(Field(f, "btnStoreAttributes"), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub CollectsAnOffsetPointAndAPointAtTheFixWithTheirAttributesThenHyperlinksTheLast()
        Dim folder = NewFolder()
        Dim s = Start(PointFile(folder, "obs_op", Utm13, 500000, 3873000))
        ' The workspace's "Observation kind" domain maps P to Soil pit and A to Auger; the combo
        ' lists the descriptions, while the stored obs_kind holds the codes.
        CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(folder, 0), MemoryWorkspace).AddDomain("Observation kind", "P", "Soil pit", "A", "Auger")
        ' 35N 105W lies on the zone 13 central meridian, so the fix projects to easting 500000.
        s.Run("gps 35 -105")
        Dim kinds As String() = Nothing
        ClickDialog(s, "SollaRa.CollectGPSPointCmd", Sub(f)
                                                          kinds = CType(Field(f, "cbObsKind"), ComboBox).Items.Cast(Of String)().ToArray()
                                                          Store(f, "12", "Soil pit", "100")
                                                      End Sub)
        ' A new dialog starts without the last one's offset, and a distance typed then cleared leaves none.
        ClickDialog(s, "SollaRa.CollectGPSPointCmd", Sub(f)
                                                          Field(f, "txtDistance").Text = "100"
                                                          ' The distance typed before Store is replaced by an
                                                          ' empty offset, so this point is stored at the fix.
                                                          Store(f, "13", "Auger", "")
                                                      End Sub)
        Assert.Equal({"Soil pit", "Auger"}, kinds)
        ' Skip(1) drops the point PointFile wrote, leaving the two stored points in the order they
        ' were stored.
        Dim pts = Points(s, "obs_op").Skip(1).ToList()
        Assert.Equal(2, pts.Count)
        Dim offset = CType(pts(0).Shape, IPoint), fix = CType(pts(1).Shape, IPoint)
        Assert.Equal(500000, fix.X, 3)
        ' The offset of 100 at bearing 90 moves the point east only: 500000 + 100 = 500100, with
        ' the northing unchanged.
        Assert.Equal(500100, offset.X, 3)
        Assert.Equal(fix.Y, offset.Y, 3)
        Assert.Equal({"12", "Ann", "note 12", "P"}, {"obs_id", "coll_by", "notes", "obs_kind"}.Select(Function(n) Value(pts(0), n)))
        Assert.Equal({"13", "Ann", "note 13", "A"}, {"obs_id", "coll_by", "notes", "obs_kind"}.Select(Function(n) Value(pts(1), n)))
        ' date_coll holds the first ten characters of today's date as current-culture text.
        Assert.Equal(Mid(CStr(Today), 1, 10), Value(pts(1), "date_coll"))
        ' The hyperlink goes to the last point stored, on the "_op" layer.
        Dim photo = Path.Combine(folder, "pit.jpg")
        File.WriteAllText(photo, "")
        ClickDialog(s, "SollaRa.CollectGPSPointCmd", Sub(f)
                                                          CType(Field(f, "btnHyperlink"), Button).PerformClick()
                                                          f.Close()
                                                      End Sub,
                    Sub(d) s.Run("file " & photo))
        Dim link = CType(s.FindLayer("obs_op"), FeatureLayerClass).Hyperlinks.Single()
        Assert.Equal(photo, link.Link)
        Assert.Equal(pts(1).OID, link.FeatureId)
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    <Fact>
    Public Sub AnOffsetPointIsStoredInTheLayersOwnSystemAndNoDomainLeavesTheKindEmpty()
        Dim folder = NewFolder()
        ' base comes first and is in UTM, while geo_op is the _op layer and is in geographic
        ' degrees.
        Dim s = Start(PointFile(folder, "base", Utm13, 500000, 3873000), PointFile(folder, "geo_op", Wgs84, -105, 35))
        s.Run("gps 35 -105")
        Dim count = -1
        ClickDialog(s, "SollaRa.CollectGPSPointCmd", Sub(f)
                                                          count = CType(Field(f, "cbObsKind"), ComboBox).Items.Count
                                                          Store(f, "7", Nothing, "100")
                                                      End Sub)
        ' The workspace has no domain, so the kind combo has no items.
        Assert.Equal(0, count)
        Dim p = CType(Points(s, "geo_op").Last().Shape, IPoint)
        ' 100 m east of 35N 105W.
        Assert.Equal(-105 + 100 / (111320 * Math.Cos(35 * Math.PI / 180)), p.X, 4)
        Assert.Equal(35, p.Y, 4)
        Assert.Equal("", Value(Points(s, "geo_op").Last(), "obs_kind"))
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    <Fact>
    Public Sub NoOpLayerOrNoFixGivesTheMessage()
        Dim folder = NewFolder()
        Dim s = Start(PointFile(folder, "soils", Utm13, 500000, 3873000))
        s.Run("gps 35 -105")
        ' The only layer, soils, does not end in _op, so there is no survey layer to collect into.
        s.Run("click SollaRa.CollectGPSPointCmd")
        Assert.Equal({"There is no survey dataset in this map.  Load one and try again."}, DialogWatcher.Messages)
        s = Start(PointFile(folder, "obs_op", Utm13, 500000, 3873000))
        ' Start resets the fix with gps 0 0 and no other fix is set here, so the GPS message
        ' appears and the layer keeps only its first point.
        s.Run("click SollaRa.CollectGPSPointCmd")
        Assert.Equal({"Unable to communicate with GPS.  Check connection status."}, DialogWatcher.Messages)
        Assert.Equal(1, Points(s, "obs_op").Count)
    End Sub

    <Fact>
    Public Sub AStoreThatFailsLeavesARowWithNoShapeAndTheNextPointIsSaved()
        Dim folder = NewFolder()
        Dim s = Start(PointFile(folder, "obs_op", Utm13, 500000, 3873000))
        s.Run("gps 35 -105")
        ' An empty site ID makes this store fail, which gives the single message counted below;
        ' the next store still works.
        ClickDialog(s, "SollaRa.CollectGPSPointCmd", Sub(f) Store(f, "", Nothing))
        ClickDialog(s, "SollaRa.CollectGPSPointCmd", Sub(f) Store(f, "13", Nothing))
        Assert.Single(DialogWatcher.Messages)
        Dim saved = NetTopologySuite.IO.Esri.Shapefile.ReadAllFeatures(Path.Combine(folder, "obs_op.shp"))
        ' The failed store leaves a row with an empty obs_id between the first point and point 13.
        Assert.Equal({"1", "", "13"}, saved.Select(Function(x) Convert.ToString(x.Attributes("obs_id"))))
        Assert.True(saved(1).Geometry Is Nothing OrElse saved(1).Geometry.IsEmpty)
    End Sub

End Class
