' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The host's prompt commands for ArcScene (`scene ...`).
Imports System.Text
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.ArcScene
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

Namespace ArcMapStandIn

    Public NotInheritable Class SceneCommands

        ' The ArcScene started last that is still running.
        Public Shared Function Current() As SxApplication
            Return AppROTClass.Running.OfType(Of SxApplication)().LastOrDefault()
        End Function

        ' scene click PROGID | scene toc LAYER... | scene layers | scene close
        Public Shared Function Run(w As String()) As String
            Dim app = Current()
            If app Is Nothing Then Return "no ArcScene is running" & vbLf
            Dim scene = CType(app.Doc.Scene, SceneClass)
            Dim out As New StringBuilder()
            Select Case w(1).ToLowerInvariant()
                Case "click"
                    Dim cmd = app.GetCommand(w(2))
                    If cmd Is Nothing Then Return "no command " & w(2) & vbLf
                    If Not cmd.Enabled Then Return w(2) & " is disabled" & vbLf
                    cmd.OnClick()
                    out.AppendLine("ran " & w(2) & " in ArcScene")
                Case "toc"
                    Dim chosen = w.Skip(2).Select(Function(n) CObj(scene.LayerList.First(Function(l) String.Equals(l.Name, n, StringComparison.OrdinalIgnoreCase)))).ToList()
                    app.Doc.Selected = If(chosen.Count = 1, chosen(0), New SetClass(chosen))
                    out.AppendLine("selected in the scene's table of contents: " & String.Join(", ", w.Skip(2)))
                Case "layers"
                    Dim cam = scene.CameraBox
                    out.AppendLine(String.Format("scene ""{0}"": exaggeration {1}, camera {2}", scene.Name, scene.ExaggerationFactor,
                        If(cam Is Nothing, "not set", String.Format("{0} {1} {2} {3} z {4} {5}", cam.XMin, cam.YMin, cam.XMax, cam.YMax, cam.ZMin, cam.ZMax))))
                    For i = 0 To scene.LayerCount - 1
                        Dim l = scene.Layer(i)
                        out.AppendLine(String.Format("{0} {1}: {2}, {3}, {4}", i, l.Name, If(TypeOf l Is IRasterLayer, "raster layer", "feature layer"),
                            If(l.Visible, "visible", "hidden"), Properties3D(l)))
                    Next
                Case "close"
                    app.Shutdown()
                    out.AppendLine("ArcScene closed")
                Case Else
                    out.AppendLine("unknown command scene " & w(1))
            End Select
            Return out.ToString()
        End Function

        Private Shared Function Properties3D(layer As ILayer) As String
            Dim ext = CType(layer, ILayerExtensions)
            For i = 0 To ext.ExtensionCount - 1
                Dim p = TryCast(ext.Extension(i), I3DProperties)
                If p Is Nothing Then Continue For
                Dim surface = TryCast(p.BaseSurface, IRasterSurface)
                Dim source = If(surface Is Nothing OrElse surface.RasterBand Is Nothing, "no surface", CType(surface.RasterBand, FileRasterBand).Raster.Name)
                Return String.Format("{0} {1}, depth priority {2}", p.BaseOption, source, p.DepthPriorityValue)
            Next
            Return "no 3-D properties"
        End Function
    End Class

End Namespace
