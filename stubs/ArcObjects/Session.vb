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
        ' Other modal forms are closed with their accept button, as a user pressing OK would.
        Public Shared AcceptForms As Boolean
        ' What the user enters in a modal form before pressing OK (set by a test); the form is then accepted.
        Public Shared FillForm As Action(Of Form)
        <ThreadStatic> Private Shared m_timer As Timer
        Private Shared ReadOnly m_accepted As New HashSet(Of Form)

        Public Shared Sub Start()
            If m_timer IsNot Nothing Then Return
            m_timer = New Timer With {.Interval = 50}
            AddHandler m_timer.Tick, AddressOf Tick
            m_timer.Start()
        End Sub

        Private Shared Sub Tick(sender As Object, e As EventArgs)
            For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                If (AcceptForms OrElse FillForm IsNot Nothing) AndAlso f.Modal AndAlso f.Visible AndAlso f.AcceptButton IsNot Nothing AndAlso Not f.GetType().Name.EndsWith("MessageBoxForm") Then
                    ' A form that refused OK is cancelled, as a user would give up.
                    If m_accepted.Contains(f) Then
                        If f.CancelButton IsNot Nothing Then f.CancelButton.PerformClick() Else f.Close()
                        Continue For
                    End If
                    m_accepted.Add(f)
                    Dim shown = f
                    AddHandler f.VisibleChanged, Sub() If Not shown.Visible Then m_accepted.Remove(shown)
                    If FillForm IsNot Nothing Then FillForm(f)
                    If f.DialogResult = DialogResult.None Then f.AcceptButton.PerformClick()
                    Continue For
                End If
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

        ' The text of the line after its first n words, as typed.
        Private Shared Function Rest(line As String, n As Integer) As String
            Return Text.RegularExpressions.Regex.Match(line.Trim(), "^(\S+\s+){" & n & "}(.*)$").Groups(2).Value
        End Function

        ' The line through the coordinates X Y X Y … that follow the command word.
        Private Function LineOf(w As String()) As IGeometry
            Dim pts As New List(Of NetTopologySuite.Geometries.Coordinate)
            For i = 1 To w.Length - 2 Step 2
                pts.Add(New NetTopologySuite.Geometries.Coordinate(Num(w(i)), Num(w(i + 1))))
            Next
            Return GeometryBridge.FromNts(New NetTopologySuite.Geometries.LineString(pts.ToArray()), Map.SpatialReference)
        End Function

        ' Actions that Later posted and that have not started yet, and those still running.
        Private Shared m_posted, m_running As Integer

        ' In the host program (which echoes what it shows), runs the action after this prompt line, so that the
        ' prompt goes on while a dialog it opens is up; at once otherwise (tests).
        Private Shared Sub Later(action As Action)
            Dim ctx = Threading.SynchronizationContext.Current
            If Not DialogWatcher.Echo OrElse ctx Is Nothing Then
                action()
                Return
            End If
            m_posted += 1
            ctx.Post(Sub(o)
                         m_posted -= 1
                         m_running += 1
                         Try
                             action()
                         Finally
                             m_running -= 1
                         End Try
                     End Sub, Nothing)
        End Sub

        ' The last line has settled once what it posted has started, no message box is up, and what still runs waits
        ' in a modal dialog (the next line answers it).
        Public Shared Function Settled() As Boolean
            Dim shown = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
            If m_posted > 0 OrElse shown.Any(Function(f) f.GetType().Name.EndsWith("MessageBoxForm")) Then Return False
            Return m_running = 0 OrElse shown.Any(Function(f) f.Modal AndAlso f.DialogResult = DialogResult.None)
        End Function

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
                        Later(Sub() App.RunItem(item))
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
                    Dim button = w(0).ToLowerInvariant()
                    Later(Sub()
                              Select Case button
                                  Case "down" : tool.OnMouseDown(1, 0, s.Item1, s.Item2)
                                  Case "move" : tool.OnMouseMove(1, 0, s.Item1, s.Item2)
                                  Case "up" : tool.OnMouseUp(1, 0, s.Item1, s.Item2)
                              End Select
                          End Sub)
                Case "track"
                    RubberLineClass.NextTrack = LineOf(w)
                    out.AppendLine("next track has " & (w.Length - 1) \ 2 & " points")
                Case "edit"
                    Dim ids As New Dictionary(Of String, String) From {{"start", "esriEditor.StartEditingCommand"}, {"stop", "esriEditor.StopEditingCommand"}, {"save", "esriEditor.SaveEditsCommand"}}
                    App.RunBuiltIn(ids(w(1).ToLowerInvariant()))
                    out.AppendLine("edit state " & App.Editor.EditState.ToString())
                Case "topology"
                    App.Topology.TurnOn()
                    out.AppendLine("topology on")
                Case "sketch"
                    App.Editor.FinishSketch(LineOf(w))
                    out.AppendLine("sketch finished")
                Case "log"
                    For Each l In HostLog.Take()
                        out.AppendLine(l)
                    Next
                Case "quit"
                    App.Shutdown()
                Case "scene"
                    out.Append(SceneCommands.Run(w))
                Case "form"
                    out.Append(If(w.Length = 1, FormPrompt.List(), FormPrompt.Show(w(1))))
                Case "set"
                    FormPrompt.SetValue(FormPrompt.Find(w(1), w(2)), Rest(line, 3))
                    out.AppendLine(w(2) & " = " & FormPrompt.Find(w(1), w(2)).Text)
                Case "press"
                    Dim button = CType(FormPrompt.Find(w(1), w(2)), Button)
                    Later(Sub() button.PerformClick())
                    out.AppendLine("pressed " & w(2))
                Case "row"
                    FormPrompt.RowAction(CType(FormPrompt.Find(w(1), w(2)), DataGrid), Integer.Parse(w(3)), If(w.Length > 4, w(4).ToLowerInvariant(), "click"))
                    out.AppendLine(If(w.Length > 4, w(4), "click") & " row " & w(3))
                Case "menu"
                    Dim c = FormPrompt.Find(w(1), w(2))
                    Later(Sub() FormPrompt.MenuClick(c, Rest(line, 3)))
                    out.AppendLine("chose " & Rest(line, 3))
                Case "extent"
                    Dim e = Map.Extent
                    out.AppendLine(String.Format(Globalization.CultureInfo.InvariantCulture, "extent {0} {1} {2} {3}", e.XMin, e.YMin, e.XMax, e.YMax))
                Case "gps"
                    GpsFeed.SetFix(Num(w(1)), Num(w(2)), If(w.Length > 3, Num(w(3)), CType(Nothing, Double?)))
                    out.AppendLine("gps fix " & String.Join(" ", w.Skip(1)))
                Case "file"
                    ' Answers the open or save file dialog: types the path and presses Open or Save.
                    Dim fd = Application.OpenForms.Cast(Of Form)().Last(Function(x) x.Visible AndAlso Not x.GetType().Name.EndsWith("MessageBoxForm"))
                    Dim all = FormPrompt.Controls(fd)
                    all.OfType(Of ComboBox)().First(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown).Text = Rest(line, 1)
                    Dim open = all.OfType(Of Button)().First(Function(x) {"Open", "Save"}.Contains(x.Text.Replace("&", "")))
                    Later(Sub() open.PerformClick())
                    out.AppendLine("file " & Rest(line, 1))
                Case "map"
                    Dim mc = CType(FormPrompt.Find(w(1), w(2)), ESRI.ArcGIS.MapControl.AxMapControl)
                    If w(3).ToLowerInvariant() = "down" Then mc.MouseDownAt(Num(w(4)), Num(w(5))) Else mc.MouseMoveAt(Num(w(4)), Num(w(5)))
                    out.AppendLine("mouse " & w(3) & " on " & w(2))
                Case Else
                    out.AppendLine("unknown command " & w(0))
            End Select
            Return out.ToString()
        End Function
    End Class

End Namespace
