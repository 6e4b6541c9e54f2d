' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The host's prompt commands for ArcScene (`scene ...`) and for the open forms (`form ...`).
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

    Public NotInheritable Class FormCommands

        Private Shared Function OpenForms() As List(Of Form)
            Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not f.GetType().Name.EndsWith("MessageBoxForm")).ToList()
        End Function

        ' form: what the open forms show | form CONTROL: press it | form CONTROL VALUE: choose the list item or type the text
        Public Shared Function Run(w As String()) As String
            Dim out As New StringBuilder()
            If w.Length = 1 Then
                For Each f In OpenForms()
                    out.AppendLine("form """ & f.Text & """")
                    Describe(f, out)
                Next
                If out.Length = 0 Then out.AppendLine("no form is open")
                Return out.ToString()
            End If
            Dim c = OpenForms().AsEnumerable().Reverse().Select(Function(f) f.Controls.Find(w(1), True).FirstOrDefault()).FirstOrDefault(Function(x) x IsNot Nothing)
            If c Is Nothing Then Return "no control " & w(1) & vbLf
            If Not c.Enabled Then Return w(1) & " is disabled" & vbLf
            Dim value = String.Join(" ", w.Skip(2))
            If TypeOf c Is ListBox Then
                Dim lb = CType(c, ListBox)
                Dim i = lb.FindStringExact(value)
                If i < 0 Then Return "no item " & value & " in " & w(1) & vbLf
                lb.SetSelected(i, True)
                Return w(1) & ": chose " & value & vbLf
            ElseIf TypeOf c Is IButtonControl Then
                CType(c, IButtonControl).PerformClick()
                Return w(1) & ": pressed" & vbLf
            End If
            c.Text = value
            Return w(1) & ": " & value & vbLf
        End Function

        Private Shared Sub Describe(parent As Control, out As StringBuilder)
            For Each c As Control In parent.Controls
                Dim text As String = """" & c.Text & """"
                If TypeOf c Is ListBox Then
                    Dim lb = CType(c, ListBox)
                    text = String.Join(", ", Enumerable.Range(0, lb.Items.Count).Select(Function(i) If(lb.GetSelected(i), "*", "") & lb.GetItemText(lb.Items(i))))
                End If
                out.AppendLine("  " & c.Name & ": " & text & If(c.Enabled, "", " (disabled)"))
                Describe(c, out)
            Next
        End Sub
    End Class

End Namespace
