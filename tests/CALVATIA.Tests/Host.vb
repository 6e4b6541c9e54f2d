Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports ArcMapStandIn
Imports NetTopologySuite.IO.Esri
Imports Xunit

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the application as the host does, on a copy of the sample data in 002_CALVATIA/data: two survey sub-areas,
''' soils_a west and soils_b east of their shared boundary x = 1000, and a domain layer of the legal symbols 10, 12, 15
''' and 20 (coordinates below are added to X0, Y0; UTM metres). Along the boundary soils_b's 10, 12, 12, 15 face
''' soils_a's four 10s, and its fifth polygon's top corner is 10 m off.
''' </summary>
Module Host
    Public Const X0 As Double = 500000.25, Y0 As Double = 4100000.25

    ''' <summary>Copies soils_a, soils_b and domain into a new folder; returns their .shp paths in that order.</summary>
    Public Function CopyData() As String()
        Dim dir = Path.Combine(Path.GetTempPath(), "calvatia-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        Return {"soils_a", "soils_b", "domain"}.Select(Function(n) Path.Combine(dir, n & ".shp")).ToArray()
    End Function

    ''' <summary>MUSYM (field 0) or MUKEY (1) of each record in the file on disk.</summary>
    Public Function SymbolsOnDisk(shp As String, Optional field As Integer = 0) As String()
        Dim list As New List(Of String)
        Using r = Shapefile.OpenRead(shp)
            Dim deleted As Boolean
            While r.Read(deleted)
                list.Add(Convert.ToString(r.Fields(field).Value))
            End While
        End Using
        Return list.ToArray()
    End Function

    Public Function Start(ParamArray files() As String) As Session
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        DialogWatcher.Messages.Clear()
        DialogWatcher.Answer = DialogResult.None
        Return New Session(files)
    End Function

    ''' <summary>Runs prompt lines as the host does; returns what they printed.</summary>
    Public Function Run(s As Session, ParamArray lines() As String) As String
        Return String.Concat(lines.Select(Function(l) s.Run(l)))
    End Function

    Public Function Zoom(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As String
        Return String.Format(CultureInfo.InvariantCulture, "zoom {0} {1} {2} {3}", X0 + x1, Y0 + y1, X0 + x2, Y0 + y2)
    End Function

    ''' <summary>The visible extent relative to X0, Y0.</summary>
    Public Function Extent(s As Session) As Double()
        Dim e = s.App.Doc.Map.Extent
        Return {e.XMin - X0, e.YMin - Y0, e.XMax - X0, e.YMax - Y0}
    End Function

    ''' <summary>A grid's rows, their values joined by "|".</summary>
    Public Function Rows(form As String, grid As String) As String()
        Dim v = FormPrompt.Rows(CType(FormPrompt.Find(form, grid), DataGrid))
        If v Is Nothing Then Return {}
        Return v.Cast(Of DataRowView)().Select(Function(r) String.Join("|", r.Row.ItemArray)).ToArray()
    End Function

    ''' <summary>The QC inspector's list, which 002 fills.</summary>
    Public Function Items(s As Session) As EditToolbar.QCItemList
        Dim u As New ESRI.ArcGIS.esriSystem.UIDClass()
        u.Value = "EditToolbar.QCErrorInspectorWindow"
        Return s.App.GetDockableWindow(u).UserData
    End Function

    ''' <summary>Each item as "class OID reason"; all have the task "Illegal Symbols".</summary>
    Public Function IllegalItems(s As Session) As String()
        Dim rows = Items(s).itemsTable.Select()
        Assert.All(rows, Sub(r) Assert.Equal("Illegal Symbols", r("Task Name")))
        Return rows.Select(Function(r) CStr(r("Feature Class 1")) & " " & CStr(r("Feature 1")) & " " & CStr(r("Reason"))).ToArray()
    End Function

    Public Function Selected(s As Session) As String()
        Return s.App.Doc.Map.FeatureLayers.Where(Function(l) l.SelectedIds.Count > 0).Select(Function(l) l.Name & " " & String.Join(",", l.SelectedIds)).ToArray()
    End Function
End Module
