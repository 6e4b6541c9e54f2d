' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The host's prompt: each command a line, run on the WinForms thread, answered with what the host shows.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI

Namespace ArcMapStandIn

    ' Closes each message box as a user would, keeping its text: the first button is pressed unless Answer names another.
    Public NotInheritable Class DialogWatcher
        Public Shared ReadOnly Messages As New List(Of String)
        Public Shared Answer As DialogResult = DialogResult.None
        Public Shared Echo As Boolean
        <ThreadStatic> Private Shared m_timer As Timer

        Public Shared Sub Start()
            If m_timer IsNot Nothing Then Return
            m_timer = New Timer With {.Interval = 50}
            AddHandler m_timer.Tick, AddressOf Tick
            m_timer.Start()
        End Sub

        Private Shared Sub Tick(sender As Object, e As EventArgs)
            For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                If Not f.GetType().Name.EndsWith("MessageBoxForm") OrElse Not f.Visible Then Continue For
                Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                Dim text = CStr(f.GetType().GetField("msgbox_text", flags).GetValue(f))
                Dim buttons = CType(f.GetType().GetField("buttons", flags).GetValue(f), Button()).Where(Function(b) b IsNot Nothing).ToList()
                Dim pressed = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer.ToString())
                If pressed Is Nothing Then pressed = buttons.First()
                Messages.Add(text)
                If Echo Then Console.WriteLine("message: " & text.Replace(vbLf, " / ") & " [" & pressed.Text.Replace("&", "") & "]")
                pressed.PerformClick()
            Next
        End Sub
    End Class

    Public Class Session
        Public ReadOnly App As MxApplication

        Public Sub New(files As IEnumerable(Of String), Optional folder As String = Nothing)
            DialogWatcher.Start()
            App = MxApplication.Start(files, folder)
        End Sub

        Private ReadOnly Property Map As MapClass
            Get
                Return App.Doc.Map
            End Get
        End Property

        Public Function FindLayer(name As String) As ILayer
            For Each l In Map.LayerList
                If String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase) Then Return l
            Next
            Throw New ArgumentException("No layer " & name)
        End Function

        Private Function ScreenOf(x As String, y As String) As Tuple(Of Integer, Integer)
            Dim p As IPoint = New PointClass()
            p.PutCoords(Double.Parse(x, Globalization.CultureInfo.InvariantCulture), Double.Parse(y, Globalization.CultureInfo.InvariantCulture))
            Dim sx, sy As Integer
            Map.ScreenDisplay.DisplayTransformation.FromMapPoint(p, sx, sy)
            Return Tuple.Create(sx, sy)
        End Function

        Private Shared Function Num(s As String) As Double
            Return Double.Parse(s, Globalization.CultureInfo.InvariantCulture)
        End Function

        ' In the host program (which echoes what it shows), runs the action after this prompt line, so that the
        ' prompt goes on while a dialog it opens is up; at once otherwise (tests).
        Private Shared Sub Later(action As Action)
            Dim ctx = Threading.SynchronizationContext.Current
            If DialogWatcher.Echo AndAlso ctx IsNot Nothing Then ctx.Post(Sub(o) action(), Nothing) Else action()
        End Sub

        ' Runs one prompt line and returns what the host shows for it.
        Public Function Run(line As String) As String
            Dim w = line.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If w.Length = 0 Then Return ""
            Dim out As New StringBuilder()
            Select Case w(0).ToLowerInvariant()
                Case "layers"
                    For i = 0 To Map.LayerCount - 1
                        Dim l = Map.Layer(i)
                        Dim fl = TryCast(l, FeatureLayerClass)
                        If fl IsNot Nothing Then
                            out.AppendLine(String.Format("{0} {1}: feature layer, {2} features, {3} selected", i, l.Name, fl.FeatureClass.FeatureCount(Nothing), fl.SelectedIds.Count))
                        Else
                            out.AppendLine(String.Format("{0} {1}: {2}", i, l.Name, l.GetType().Name))
                        End If
                    Next
                Case "features"
                    Dim fl = CType(FindLayer(w(1)), IFeatureLayer)
                    Dim cur = fl.FeatureClass.Search(Nothing, False)
                    Dim f = cur.NextFeature()
                    While f IsNot Nothing
                        Dim parts As New List(Of String)
                        For i = 0 To f.Fields.FieldCount - 1
                            Dim fld = f.Fields.Field(i)
                            If fld.Type = esriFieldType.esriFieldTypeGeometry Then Continue For
                            parts.Add(fld.Name & "=" & Convert.ToString(f.Value(i), Globalization.CultureInfo.InvariantCulture))
                        Next
                        Dim g = GeometryBridge.ToNts(f.Shape)
                        out.AppendLine(String.Join(" ", parts) & " " & If(g Is Nothing, "(no shape)", g.ToText()))
                        f = cur.NextFeature()
                    End While
                Case "toc"
                    App.Doc.Selected = FindLayer(w(1))
                    out.AppendLine("selected in the table of contents: " & w(1))
                Case "select"
                    If w(1).ToLowerInvariant() = "none" Then
                        Map.ClearSelection()
                    Else
                        Dim fl = CType(FindLayer(w(1)), FeatureLayerClass)
                        For Each oid In w.Skip(2)
                            fl.Add(fl.FeatureClass.GetFeature(Integer.Parse(oid)))
                        Next
                        fl.SelectionChanged()
                    End If
                    out.AppendLine(Map.SelectionCount & " selected")
                Case "zoom"
                    Dim e As IEnvelope = New EnvelopeClass()
                    e.PutCoords(Num(w(1)), Num(w(2)), Num(w(3)), Num(w(4)))
                    Map.Extent = e
                    out.AppendLine("extent " & String.Join(" ", w.Skip(1)))
                Case "toolbars"
                    For Each b In App.Toolbars
                        out.AppendLine(String.Format("{0} [{1}{2}]: {3}", b.BarCaption, If(b.Visible, "visible", "hidden"),
                            If(b.Visible, ", docked " & b.DockSide.ToString(), ""), String.Join(", ", b.Items.Select(Function(i) i.ItemId))))
                    Next
                Case "click"
                    Dim item = App.FindItem(w(1), If(w.Length > 2, Integer.Parse(w(2)), 0), False)
                    If item Is Nothing OrElse item.Command Is Nothing Then
                        out.AppendLine("no command " & w(1))
                    ElseIf Not item.Command.Enabled Then
                        out.AppendLine(w(1) & " is disabled")
                    Else
                        App.RunItem(item)
                        out.AppendLine("ran " & w(1))
                    End If
                Case "tool"
                    Dim item = App.FindItem(w(1), 0, False)
                    App.RunItem(item)
                    out.AppendLine("current tool " & w(1))
                Case "down", "move", "up"
                    Dim tool = TryCast(App.CurrentTool?.Command, ITool)
                    If tool Is Nothing Then Return "no current tool" & vbLf
                    Dim s = ScreenOf(w(1), w(2))
                    Select Case w(0).ToLowerInvariant()
                        Case "down" : tool.OnMouseDown(1, 0, s.Item1, s.Item2)
                        Case "move" : tool.OnMouseMove(1, 0, s.Item1, s.Item2)
                        Case "up" : tool.OnMouseUp(1, 0, s.Item1, s.Item2)
                    End Select
                Case "track"
                    Dim coords = w.Skip(1).Select(Function(v) Num(v)).ToList()
                    Dim pts As New List(Of NetTopologySuite.Geometries.Coordinate)
                    For i = 0 To coords.Count - 2 Step 2
                        pts.Add(New NetTopologySuite.Geometries.Coordinate(coords(i), coords(i + 1)))
                    Next
                    RubberLineClass.NextTrack = GeometryBridge.FromNts(New NetTopologySuite.Geometries.LineString(pts.ToArray()), Map.SpatialReference)
                    out.AppendLine("next track has " & pts.Count & " points")
                Case "log"
                    For Each l In HostLog.Take()
                        out.AppendLine(l)
                    Next
                Case "quit"
                    App.Shutdown()
                Case "gps"
                    ESRI.ArcGIS.ArcMapUI.GpsExtensionClass.Fix = New esriGpsPositionInfo With {.latitude = Num(w(1)), .longitude = Num(w(2)), .altitude = If(w.Length > 3, Num(w(3)), 0)}
                    out.AppendLine("gps fix " & String.Join(" ", w.Skip(1)))
                Case "dialog"
                    Dim item = App.FindItem(w(1), 0, False)
                    If item Is Nothing OrElse item.Command Is Nothing Then Return "no command " & w(1) & vbLf
                    Later(Sub() App.RunItem(item))
                    out.AppendLine("ran " & w(1))
                Case "form", "type", "press", "file", "map"
                    Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible AndAlso Not x.GetType().Name.EndsWith("MessageBoxForm"))
                    If f Is Nothing Then Return "no form" & vbLf
                    Dim all As New List(Of Control)
                    Dim add As Action(Of Control) = Sub(c)
                                                        all.Add(c)
                                                        For Each k As Control In c.Controls
                                                            add(k)
                                                        Next
                                                    End Sub
                    add(f)
                    Dim rest = line.Trim().Substring(w(0).Length).Trim()
                    Dim named = all.FirstOrDefault(Function(c) w.Length > 1 AndAlso c.Name = w(1))
                    Select Case w(0).ToLowerInvariant()
                        Case "form"
                            out.AppendLine(f.Text)
                            For Each c In all.Where(Function(x) x.Visible)
                                Dim mc = TryCast(c, ESRI.ArcGIS.MapControl.AxMapControl)
                                If TypeOf c Is TextBox OrElse TypeOf c Is ComboBox Then out.AppendLine(c.Name & ": " & c.Text)
                                If mc IsNot Nothing Then out.AppendLine(c.Name & ": " & CType(mc.Map.BasicGraphicsLayer, GraphicsLayerClass).Elements.Count & " graphics")
                            Next
                        Case "type"
                            If named Is Nothing Then Return "no field " & w(1) & vbLf
                            named.Text = rest.Substring(w(1).Length).Trim()
                        Case "press"
                            Dim b = all.OfType(Of Button)().FirstOrDefault(Function(x) x.Text.Replace("&", "") = rest)
                            If b Is Nothing Then Return "no button " & rest & vbLf
                            Later(Sub() b.PerformClick())
                        Case "file"
                            all.OfType(Of ComboBox)().First(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown).Text = rest
                            Dim b = all.OfType(Of Button)().First(Function(x) x.Text.Replace("&", "") = "Open")
                            Later(Sub() b.PerformClick())
                        Case "map"
                            Dim mc = CType(named, ESRI.ArcGIS.MapControl.AxMapControl)
                            If w(2).ToLowerInvariant() = "down" Then mc.MouseDownAt(Num(w(3)), Num(w(4))) Else mc.MouseMoveAt(Num(w(3)), Num(w(4)))
                    End Select
                Case Else
                    out.AppendLine("unknown command " & w(0))
            End Select
            Return out.ToString()
        End Function
    End Class

End Namespace
