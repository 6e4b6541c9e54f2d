Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports ArcMapStandIn
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers
Imports Xunit

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the application as the host does, on shapefiles each test writes: two survey sub-areas, soils_a west and
''' soils_b east of their shared boundary x = 1000, and a domain layer of the legal symbols 10, 12, 15 and 20
''' (coordinates below are added to X0, Y0; UTM metres).
''' </summary>
Module Host
    Public Const X0 As Double = 500000.25, Y0 As Double = 4100000.25

    ' x1, y1, x2, y2, MUSYM (Nothing for NULL), MUKEY
    Private ReadOnly SoilsA As Object()() = {
        New Object() {0, 0, 1000, 200, "10", "2701"}, New Object() {0, 200, 1000, 400, "10", "2701"},
        New Object() {0, 400, 1000, 600, "10", "2701"}, New Object() {0, 600, 1000, 800, "10", "2701"},
        New Object() {0, 800, 1000, 1000, "20", "2704"}, New Object() {-1000, 0, 0, 400, Nothing, "2705"},
        New Object() {-1000, 600, 0, 1000, "", "2706"}, New Object() {-1000, 400, 0, 600, "12", "2702"}}
    ' Along the boundary: 10, 12, 12, 15 face soils_a's four 10s; the last polygon's top corner is 10 m off.
    Private ReadOnly SoilsB As Object()() = {
        New Object() {1000, 0, 2000, 200, "10", "2701"}, New Object() {1000, 200, 2000, 400, "12", "2702"},
        New Object() {1000, 400, 2000, 600, "12", "2702"}, New Object() {1000, 600, 2000, 800, "15", "2703"},
        New Object() {1000, 800, 2000, 1010, "20", "2704"}, New Object() {2000, 0, 3000, 400, "99", "2799"},
        New Object() {2000, 400, 3000, 1000, "12", "2702"}}
    Private ReadOnly Domain As Object()() = {
        New Object() {-1000, 0, 0, 1010, "10", "2701"}, New Object() {0, 0, 1000, 1010, "12", "2702"},
        New Object() {1000, 0, 2000, 1010, "15", "2703"}, New Object() {2000, 0, 3000, 1010, "20", "2704"}}
    Private Const Utm15 As String = "PROJCS[""NAD_1983_UTM_Zone_15N"",GEOGCS[""GCS_North_American_1983"",DATUM[""D_North_American_1983"",SPHEROID[""GRS_1980"",6378137.0,298.257222101]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",-93.0],PARAMETER[""Scale_Factor"",0.9996],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"

    ''' <summary>Writes soils_a, soils_b and domain into a new folder; returns their .shp paths in that order.</summary>
    Public Function WriteData() As String()
        Dim dir = Path.Combine(Path.GetTempPath(), "calvatia-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return {Write(dir, "soils_a", SoilsA), Write(dir, "soils_b", SoilsB), Write(dir, "domain", Domain)}
    End Function

    Private Function Write(dir As String, name As String, rows As Object()()) As String
        Dim opts As New ShapefileWriterOptions(ShapeType.Polygon)
        opts.AddCharacterField("MUSYM", 10)
        opts.AddCharacterField("MUKEY", 30)
        opts.Projection = Utm15
        Dim shp = Path.Combine(dir, name & ".shp")
        Using w = Shapefile.OpenWrite(shp, opts)
            For Each r In rows
                Dim x1 = X0 + r(0), y1 = Y0 + r(1), x2 = X0 + r(2), y2 = Y0 + r(3)
                w.Geometry = New GeometryFactory().CreatePolygon({New Coordinate(x1, y1), New Coordinate(x1, y2), New Coordinate(x2, y2), New Coordinate(x2, y1), New Coordinate(x1, y1)})
                w.Fields(0).Value = r(4)
                w.Fields(1).Value = r(5)
                w.Write()
            Next
        End Using
        Return shp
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
