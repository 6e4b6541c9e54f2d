Imports System.IO
Imports System.Windows.Forms
Imports ArcMapStandIn
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports SollaRa

''' <summary>
''' Tests drive the GPS toolbar commands and the NavigationDisplay form, and call
''' NavigationDisplay's shared helpers directly. The form updates on its timer, so checks against it
''' poll with WaitFor.
''' </summary>
Public Class GpsTests

    <Fact>
    Public Sub GpsCommandsOfTheGpsToolbarRunTheHostItemsTheyName()
        Dim s = Start(PointFile(NewFolder(), "obs_op", Utm13, 500000, 3873000))
        Dim bar = s.App.Toolbars.Single(Function(b) b.BarCaption = "SRITB - GPS Toolbar")
        ' Taking the log first empties it, so the later Take returns only the four host commands
        ' these clicks ran, in click order.
        HostLog.Take()
        For Each cmd In {"GPSActivateCmd", "GPSAutoConnectCmd", "GPSClearGPSDisplayCmd", "GPSInformationCmd"}
            Assert.NotNull(bar.Find("SollaRa." & cmd))
            ' Carriage returns are stripped so the check does not depend on the line ending of the
            ' session's output.
            Assert.Equal("ran SollaRa." & cmd & vbLf, s.Run("click SollaRa." & cmd).Replace(vbCr, ""))
        Next
        Assert.Equal({"ran esriArcMapUI.GpsOpenConnectionCommand", "ran esriArcMapUI.GpsConnectionPropertiesCommand",
                      "ran esriArcMapUI.GpsClearDisplayCommand", "ran esriArcMapUI.GpsPositionInfoWindowCommand"}, HostLog.Take())
    End Sub

    ''' <summary>
    ''' The fix is the diamond marker among AxMapControl1's graphics; the result is Nothing when no
    ''' diamond is drawn.
    ''' </summary>
    Private Shared Function GpsMarker(nav As Form) As IPoint
        Dim mc = CType(Field(nav, "AxMapControl1"), ESRI.ArcGIS.MapControl.AxMapControl)
        Return CType(CType(mc.Map.BasicGraphicsLayer, GraphicsLayerClass).Elements.OfType(Of MarkerElementClass)().
            SingleOrDefault(Function(e) CType(e.Symbol, ESRI.ArcGIS.Display.ISimpleMarkerSymbol).Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSDiamond)?.Geometry, IPoint)
    End Function

    Private Shared Sub WaitText(nav As Form, name As String, text As String)
        WaitFor(Function() Field(nav, name).Text = text)
        Assert.Equal(text, Field(nav, name).Text)
    End Sub

    <Fact>
    Public Sub NavigationShowsDistanceAndBearingToTheMarkAndSurvivesALostFix()
        Dim s = Start(PointFile(NewFolder(), "obs_op", Utm13, 500000, 3873000))
        s.Run("gps 35 -105")
        s.Run("click SollaRa.GPSNavigationCmd")
        Dim nav = Application.OpenForms.OfType(Of NavigationDisplay)().Single(Function(f) Not f.IsDisposed)
        Dim rosette = CType(Field(nav, "AxMapControl2"), ESRI.ArcGIS.MapControl.AxMapControl)
        Assert.True(CType(rosette.Map, MapClass).Refreshes > 0)
        ' The fix is marked where it projects: on the zone's central meridian, easting 500 000.
        Dim gps = GpsMarker(nav)
        Assert.Equal(500000, gps.X, 3)
        ' One metre a pixel around the fix, so that the MARK clicked falls where asked.
        Dim view = CType(CType(Field(nav, "AxMapControl1"), ESRI.ArcGIS.MapControl.AxMapControl).Map, IActiveView)
        Dim env As IEnvelope = New EnvelopeClass()
        env.PutCoords(gps.X - 400, gps.Y - 300, gps.X + 400, gps.Y + 300)
        view.Extent = env
        ' A MARK 300 m east and 400 m north: 500 m away; from the MARK the fix bears 216.87, the way there 36.87.
        s.Run(String.Format(Globalization.CultureInfo.InvariantCulture, "map NavigationDisplay AxMapControl1 down {0} {1}", gps.X + 300, gps.Y + 400))
        WaitText(nav, "tbDistance", "500.00")
        Assert.Equal("216.87", Field(nav, "tbBearing").Text)
        Assert.Equal("36.87", Field(nav, "tbTravelBearing").Text)
        s.Run("set NavigationDisplay cbDistUnits Feet")
        ' 500 m × 3.281 = 1640.50 ft.
        WaitText(nav, "tbDistance", "1640.50")
        ' The fix is lost: the display goes on without the GPS marker, and marks it again when it comes back.
        s.Run("gps 0 0")
        Assert.True(WaitFor(Function() GpsMarker(nav) Is Nothing))
        s.Run("gps 35.001 -105")
        ' 0.001° of latitude is about 111 m, so the returned marker lies more than 100 m north of
        ' the first one.
        Assert.True(WaitFor(Function() GpsMarker(nav) IsNot Nothing AndAlso GpsMarker(nav).Y > gps.Y + 100))
        Dim moved = GpsMarker(nav)
        ' This is the expected bearing from the MARK (gps.X + 300, gps.Y + 400) to the moved fix,
        ' taken as atan2(dx, dy) clockwise from north and wrapped into 0–360.
        WaitText(nav, "tbBearing", ((Math.Atan2(moved.X - gps.X - 300, moved.Y - gps.Y - 400) * 180 / Math.PI + 360) Mod 360).ToString("0.00"))
        s.Run("press NavigationDisplay btnNextMark")
        Assert.Contains("AxMapControl1: 2 graphics", s.Run("form NavigationDisplay"))
        s.Run("press NavigationDisplay btnExit")
        Assert.True(nav.IsDisposed)
        Assert.Empty(DialogWatcher.Messages)
    End Sub

    <Fact>
    Public Sub NavigationWithoutAFixSaysSoAndCloses()
        Dim s = Start(PointFile(NewFolder(), "obs_op", Utm13, 500000, 3873000))
        s.Run("click SollaRa.GPSNavigationCmd")
        Assert.Equal({"Unable to communicate with GPS.  Check connection status."}, DialogWatcher.Messages)
        Assert.Empty(Application.OpenForms.OfType(Of NavigationDisplay)().Where(Function(f) Not f.IsDisposed))
    End Sub

    <Fact>
    Public Sub FeetAreMetresTimes3281WhateverTheMapUnits()
        For Each prj In {Utm13, Wgs84}
            Dim s = Start(PointFile(NewFolder(), "obs_op", prj, 1, 1))
            ' For both a projected and a geographic map, the feet factor divided by the metres
            ' factor is 3.281 to nine places.
            Assert.Equal(3.281, NavigationDisplay.MapUnitsToFeetCoversionFactor(s.App.Doc) / NavigationDisplay.MapUnitsToMetersCoversionFactor(s.App.Doc), 9)
        Next
    End Sub

    <Fact>
    Public Sub BearingsFollowTheCompass()
        Dim p = Function(x As Double, y As Double) As IPoint
                    Dim q As IPoint = New PointClass()
                    q.PutCoords(x, y)
                    Return q
                End Function
        Dim o = p(0, 0)
        ' Compass bearings clockwise from north, in every quadrant and on the axes.
        For Each c In {({1.0, 1.0, 45.0}), ({1.0, -1.0, 135.0}), ({-1.0, -1.0, 225.0}), ({-1.0, 1.0, 315.0}), ({0.0, -1.0, 180.0}), ({-1.0, 0.0, 270.0})}
            Assert.Equal(c(2), NavigationDisplay.BearingToPointMU(o, p(c(0), c(1))), 4)
        Next
        ' The rosette arrow's angle is counter-clockwise from east.
        Assert.Equal(135.0, NavigationDisplay.BearingToPointMUSymOrientation(o, p(-1, 1)), 4)
        Assert.Equal(315.0, NavigationDisplay.BearingToPointMUSymOrientation(o, p(1, -1)), 4)
    End Sub

End Class
