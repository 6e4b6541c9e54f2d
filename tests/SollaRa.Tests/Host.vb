Imports System.IO
Imports System.Windows.Forms
Imports ArcMapStandIn
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts the application as the host does, on shapefiles the tests write.
Module Host
    Public Const Utm13 As String = "PROJCS[""NAD_1983_UTM_Zone_13N"",GEOGCS[""GCS_North_American_1983"",DATUM[""D_North_American_1983"",SPHEROID[""GRS_1980"",6378137.0,298.257222101]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",-105.0],PARAMETER[""Scale_Factor"",0.9996],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"
    Public Const Wgs84 As String = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"
    Private m_last As Session

    Public Function NewFolder() As String
        Dim d = Path.Combine(Path.GetTempPath(), "sollara-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", d)
        Return d
    End Function

    ' A point shapefile with the observation fields and one point at (x, y).
    Public Function PointFile(folder As String, name As String, prj As String, x As Double, y As Double) As String
        Dim o As New ShapefileWriterOptions(ShapeType.Point) With {.Projection = prj}
        o.AddCharacterField("date_coll", 20)
        o.AddNumericInt32Field("obs_id")
        o.AddCharacterField("coll_by", 30)
        o.AddCharacterField("notes", 80)
        o.AddCharacterField("obs_kind", 10)
        Dim file = Path.Combine(folder, name & ".shp")
        Using w = Shapefile.OpenWrite(file, o)
            w.Geometry = New NetTopologySuite.Geometries.Point(x, y)
            w.Fields(1).Value = 1
            w.Write()
        End Using
        Return file
    End Function

    Public Function Start(ParamArray files() As String) As Session
        If m_last IsNot Nothing Then m_last.Run("quit")
        DialogWatcher.Messages.Clear()
        DialogWatcher.Answer = DialogResult.None
        m_last = New Session(files)
        m_last.Run("gps 0 0")
        Return m_last
    End Function

    Public Function Field(f As Form, name As String) As Control
        Return f.Controls.Find(name, True).Single()
    End Function

    ' Lets the form's timer and the message boxes run until the condition holds (at most 5 s).
    Public Function WaitFor(cond As Func(Of Boolean)) As Boolean
        Dim until = DateTime.Now.AddSeconds(5)
        While Not cond() AndAlso DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    ' Clicks the command, then runs each step on the dialog it opens (one step a dialog shown), as a user would.
    Public Sub ClickDialog(s As Session, progId As String, ParamArray steps() As Action(Of Form))
        Dim queue As New Queue(Of Action(Of Form))(steps)
        Dim seen As Form = Nothing
        Dim ticks = 0
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ticks += 1
                               Dim f = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible AndAlso Not x.GetType().Name.EndsWith("MessageBoxForm"))
                               If ticks > 100 Then
                                   t.Stop()
                                   If f IsNot Nothing Then f.Close()
                               ElseIf f IsNot Nothing AndAlso f IsNot seen AndAlso queue.Count > 0 Then
                                   seen = f
                                   ' Run from the message loop, not this tick, so that the timer also ticks in a dialog the step opens.
                                   Dim [step] = queue.Dequeue()
                                   f.BeginInvoke(Sub() [step](f))
                               End If
                           End Sub
        t.Start()
        s.Run("click " & progId)
        t.Stop()
        Assert.Empty(queue)
    End Sub
End Module
