Imports System.Windows.Forms
Imports ArcMapStandIn
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.Framework
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts ArcMap as the host does, in a new folder holding the test's data: the part's "C:/temp" lands there.
''' </summary>
Module Host
    Public Const TempFolder As String = "C:/temp/Launch3DView"

    ' soils.shp (four 10 by 10 squares at 0 0, 10 0, 0 10, 50 50), wells.shp (points W1..W5, DEPTH 1..5) and dem.tif.
    Public Function MakeData() As String()
        Dim folder = Path.Combine(Path.GetTempPath(), "l3d-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Directory.SetCurrentDirectory(folder)
        Dim f As New GeometryFactory()
        Dim soils As New ShapefileWriterOptions(ShapeType.Polygon)
        soils.AddCharacterField("MUSYM", 10)
        Using w = Shapefile.OpenWrite(Path.Combine(folder, "soils.shp"), soils)
            For Each c In New Integer()() {New Integer() {0, 0}, New Integer() {10, 0}, New Integer() {0, 10}, New Integer() {50, 50}}
                w.Geometry = f.ToGeometry(New Envelope(c(0), c(0) + 10, c(1), c(1) + 10))
                w.Fields(0).Value = "S" & c(0) & "_" & c(1)
                w.Write()
            Next
        End Using
        Dim wells As New ShapefileWriterOptions(ShapeType.Point)
        wells.AddCharacterField("NAME", 10)
        wells.AddNumericInt32Field("DEPTH")
        Using w = Shapefile.OpenWrite(Path.Combine(folder, "wells.shp"), wells)
            For Each p In New Integer()() {New Integer() {5, 5, 1}, New Integer() {15, 5, 2}, New Integer() {25, 25, 3}, New Integer() {60, 60, 4}, New Integer() {80, 80, 5}}
                w.Geometry = f.CreatePoint(New Coordinate(p(0), p(1)))
                w.Fields(0).Value = "W" & p(2)
                w.Fields(1).Value = p(2)
                w.Write()
            Next
        End Using
        File.WriteAllBytes(Path.Combine(folder, "dem.tif"), {73, 73, 42, 0})
        Return {Path.Combine(folder, "soils.shp"), Path.Combine(folder, "wells.shp"), Path.Combine(folder, "dem.tif")}
    End Function

    ' A new ArcMap with the files as layers; nothing an earlier test started or opened is left.
    Public Function Start(ParamArray files() As String) As Session
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        Dim rot As IAppROT = New AppROTClass()
        While rot.Count > 0
            rot.Item(rot.Count - 1).Shutdown()
        End While
        DialogWatcher.Messages.Clear()
        DialogWatcher.Answer = DialogResult.None
        Return New Session(files)
    End Function

    ' ArcScene 3D Data View with the named layers chosen.
    Public Sub Launch(s As Session, ParamArray layers() As String)
        s.Run("click Launch3dView.btnLaunch3dDataView")
        For Each l In layers
            s.Run("set frmSelect3dViewLayers lsbTOCLayers " & l)
        Next
        s.Run("press frmSelect3dViewLayers btnAdd")
        s.Run("press frmSelect3dViewLayers btnStart3D")
    End Sub

    ' The scene of the ArcScene started last.
    Public Function Scene() As SceneClass
        Return CType(SceneCommands.Current().Doc.Scene, SceneClass)
    End Function

    Public Function Names(scene As SceneClass) As String()
        Return scene.LayerList.Select(Function(l) l.Name).ToArray()
    End Function

    ' The control of that name on the open forms.
    Public Function Control(name As String) As Control
        Return Application.OpenForms.Cast(Of Form)().Select(Function(f) f.Controls.Find(name, True).FirstOrDefault()).First(Function(c) c IsNot Nothing)
    End Function
End Module
