' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The host's prompt commands on the add-ins' own open forms: show their controls, set them, press buttons, and
' click, double-click or right-click grid rows, as a user would.
Imports System.Text
Imports System.Windows.Forms

Namespace ArcMapStandIn

    Public NotInheritable Class FormPrompt
        Private Sub New()
        End Sub

        ' The open form of that name (Form.Name); the last opened when there are several.
        Public Shared Function OpenForm(name As String) As Form
            Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            If f Is Nothing Then Throw New ArgumentException("No open form " & name)
            Return f
        End Function

        ' The form and all the controls in it.
        Public Shared Function Controls(parent As Control) As List(Of Control)
            Dim all As New List(Of Control) From {parent}
            For Each c As Control In parent.Controls
                all.AddRange(Controls(c))
            Next
            Return all
        End Function

        Public Shared Function Find(formName As String, name As String) As Control
            Dim found = OpenForm(formName).Controls.Find(name, True)
            If found.Length = 0 Then Throw New ArgumentException("No control " & name & " on " & formName)
            Return found(0)
        End Function

        ' The rows a grid shows: its table's view (the first table of a data set).
        Public Shared Function Rows(g As DataGrid) As DataView
            Dim src = g.DataSource
            If TypeOf src Is DataSet Then src = CType(src, DataSet).Tables(0)
            If TypeOf src Is DataTable Then src = CType(src, DataTable).DefaultView
            Return TryCast(src, DataView)
        End Function

        ' The names of the open forms (message boxes aside).
        Public Shared Function List() As String
            Dim names = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not f.GetType().Name.EndsWith("MessageBoxForm")).Select(Function(f) f.Name & ": " & f.Text).ToList()
            Return If(names.Count = 0, "no form is open", String.Join(vbLf, names)) & vbLf
        End Function

        ' The form's controls from top to bottom with their values; a grid with its rows.
        Public Shared Function Show(formName As String) As String
            Dim f = OpenForm(formName)
            Dim out As New StringBuilder()
            out.AppendLine(f.Name & ": " & f.Text)
            Describe(f, out, "  ")
            Return out.ToString()
        End Function

        Private Shared Sub Describe(parent As Control, out As StringBuilder, indent As String)
            For Each c In parent.Controls.Cast(Of Control)().OrderBy(Function(x) x.Top).ThenBy(Function(x) x.Left)
                Dim line = indent & c.Name & If(c.Visible, "", " (hidden)") & ": "
                Dim g = TryCast(c, DataGrid)
                If TypeOf c Is ComboBox Then
                    line &= c.Text & " [" & String.Join(" | ", CType(c, ComboBox).Items.Cast(Of Object)()) & "]"
                ElseIf TypeOf c Is CheckBox OrElse TypeOf c Is RadioButton Then
                    line &= c.Text & " " & CObj(c).Checked.ToString()
                ElseIf TypeOf c Is ListBox Then
                    Dim lb = CType(c, ListBox)
                    Dim clb = TryCast(c, CheckedListBox)
                    line &= "[" & String.Join(" | ", Enumerable.Range(0, lb.Items.Count).Select(Function(i) If(lb.GetSelected(i), "*", "") & lb.GetItemText(lb.Items(i)) & If(clb Is Nothing, "", "=" & clb.GetItemChecked(i).ToString()))) & "]"
                ElseIf TypeOf c Is ESRI.ArcGIS.MapControl.AxMapControl Then
                    line &= CType(CType(c, ESRI.ArcGIS.MapControl.AxMapControl).Map.BasicGraphicsLayer, ESRI.ArcGIS.Carto.GraphicsLayerClass).Elements.Count & " graphics"
                ElseIf Not c.Enabled Then
                    line &= c.Text & " (disabled)"
                ElseIf g IsNot Nothing Then
                    Dim v = Rows(g)
                    line &= If(v Is Nothing, 0, v.Count) & " rows"
                    If v IsNot Nothing AndAlso v.Count > 0 Then
                        Dim cols = v.Table.Columns.Cast(Of DataColumn)().Where(Function(col) col.ColumnMapping <> MappingType.Hidden).ToList()
                        line &= vbLf & indent & "  " & String.Join(" | ", cols.Select(Function(col) col.ColumnName))
                        For i = 0 To v.Count - 1
                            Dim r = v(i)
                            line &= vbLf & indent & "  " & i & ": " & String.Join(" | ", cols.Select(Function(col) Convert.ToString(r(col.ColumnName), Globalization.CultureInfo.InvariantCulture)))
                        Next
                    End If
                Else
                    line &= c.Text
                End If
                out.AppendLine(line)
                If TypeOf c Is GroupBox OrElse TypeOf c Is Panel Then Describe(c, out, indent & "  ")
            Next
        End Sub

        ' Chooses a combo box item (or types the text), selects a list box item, ticks a checked list box item
        ' (ITEM=true/false), checks a check box or radio button (true/false), or types into the control.
        Public Shared Sub SetValue(c As Control, value As String)
            Dim cb = TryCast(c, ComboBox)
            Dim lb = TryCast(c, ListBox)
            Dim clb = TryCast(c, CheckedListBox)
            If clb IsNot Nothing Then
                Dim i = clb.FindStringExact(value.Substring(0, value.LastIndexOf("="c)))
                If i < 0 Then Throw New ArgumentException("No item " & value & " in " & c.Name)
                clb.SetItemChecked(i, Boolean.Parse(value.Substring(value.LastIndexOf("="c) + 1)))
            ElseIf lb IsNot Nothing Then
                Dim i = lb.FindStringExact(value)
                If i < 0 Then Throw New ArgumentException("No item " & value & " in " & c.Name)
                lb.SetSelected(i, True)
            ElseIf cb IsNot Nothing Then
                Dim i = cb.FindStringExact(value)
                If i >= 0 Then cb.SelectedIndex = i Else cb.Text = value
            ElseIf TypeOf c Is CheckBox OrElse TypeOf c Is RadioButton Then
                CObj(c).Checked = Boolean.Parse(value)
            Else
                c.Text = value
            End If
        End Sub

        ' Selects only row n, then clicks, double-clicks or right-clicks it (the right button goes down on its first cell).
        Public Shared Sub RowAction(g As DataGrid, n As Integer, action As String)
            For i = 0 To Rows(g).Count - 1
                g.UnSelect(i)
            Next
            ' The grid scrolls to show row n, as a user scrolls to it before clicking.
            If g.HitTest(g.GetCellBounds(n, 0).Location).Type <> DataGrid.HitTestType.Cell Then
                Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                Dim bar = CType(GetType(DataGrid).GetProperty("VertScrollBar", flags).GetValue(g), ScrollBar)
                GetType(DataGrid).GetMethod("GridVScrolled", flags).Invoke(g, {bar, New ScrollEventArgs(ScrollEventType.ThumbPosition, Math.Min(n, bar.Maximum - bar.LargeChange + 1))})
            End If
            g.Select(n)
            Select Case action
                Case "double"
                    Raise(g, "OnDoubleClick", EventArgs.Empty)
                Case "right"
                    Dim r = g.GetCellBounds(n, 0)
                    Raise(g, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0))
                Case Else
                    Raise(g, "OnClick", EventArgs.Empty)
            End Select
        End Sub

        ' Pops up the control's context menu and clicks the item with that text.
        Public Shared Sub MenuClick(c As Control, text As String)
            Dim m = c.ContextMenu
            GetType(ContextMenu).GetMethod("OnPopup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m, {EventArgs.Empty})
            m.MenuItems.Cast(Of MenuItem)().First(Function(i) i.Text.Replace("&", "") = text).PerformClick()
        End Sub

        Private Shared Sub Raise(c As Control, method As String, e As EventArgs)
            GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
        End Sub
    End Class

End Namespace
