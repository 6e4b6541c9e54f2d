' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Spatial references, the spatial reference factory and projection, all through ProjNET.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>A coordinate system read by ProjNET, with the WKT it came from.</summary>
    Public MustInherit Class SpatialReferenceBase
        Implements ISpatialReference

        Friend ReadOnly Cs As CoordinateSystem   ' Nothing when ProjNET could not read the WKT
        Friend ReadOnly Wkt As String
        Private ReadOnly m_name As String
        Private ReadOnly m_code As Integer

        Friend Sub New(ByVal cs As CoordinateSystem, ByVal wkt As String, ByVal name As String, ByVal code As Integer)
            Me.Cs = cs : Me.Wkt = wkt : m_name = name : m_code = code
        End Sub

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
            Get
                Return m_code
            End Get
        End Property
    End Class

    Public Class GeographicCoordinateSystemClass
        Inherits SpatialReferenceBase
        Implements IGeographicCoordinateSystem

        Friend Sub New(ByVal cs As CoordinateSystem, ByVal wkt As String, ByVal name As String, ByVal code As Integer)
            MyBase.New(cs, wkt, name, code)
        End Sub
    End Class

    Public Class ProjectedCoordinateSystemClass
        Inherits SpatialReferenceBase
        Implements IProjectedCoordinateSystem

        Friend Sub New(ByVal cs As CoordinateSystem, ByVal wkt As String, ByVal name As String, ByVal code As Integer)
            MyBase.New(cs, wkt, name, code)
        End Sub

        Public ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem Implements IProjectedCoordinateSystem.GeographicCoordinateSystem
            Get
                Dim g = DirectCast(Cs, ProjectedCoordinateSystem).GeographicCoordinateSystem
                Return DirectCast(SpatialReferences.Wrap(g, g.WKT), IGeographicCoordinateSystem)
            End Get
        End Property
    End Class

    ''' <summary>A coordinate system ProjNET cannot read: kept as text; projecting to or from it leaves
    ''' coordinates as they are.</summary>
    Public Class UnknownCoordinateSystemClass
        Inherits SpatialReferenceBase

        Friend Sub New(ByVal cs As CoordinateSystem, ByVal wkt As String, ByVal name As String)
            MyBase.New(cs, wkt, name, 0)
        End Sub
    End Class

    Public Class GeoTransformationClass
        Implements IGeoTransformation

        Private ReadOnly m_code As Integer

        Friend Sub New(ByVal code As Integer)
            m_code = code
        End Sub

        Public ReadOnly Property Name As String Implements IGeoTransformation.Name
            Get
                Return "GeoTransformation " & m_code.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property FactoryCode As Integer Implements IGeoTransformation.FactoryCode
            Get
                Return m_code
            End Get
        End Property
    End Class

    ''' <summary>The spatial reference factory: EPSG codes for the geographic systems NAD27 (4267),
    ''' NAD83 (4269), WGS84 (4326), Old Hawaiian (4135), and the UTM north zones NAD83 (26900+zone),
    ''' NAD27 (26700+zone), WGS84 (32600+zone, south 32700+zone).</summary>
    Public Class SpatialReferenceEnvironmentClass
        Implements ISpatialReferenceFactory2

        Public Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            Dim wkt = SpatialReferences.GeographicWkt(gcsType)
            If wkt Is Nothing Then Throw New ArgumentException("Unknown geographic coordinate system " & gcsType)
            Return DirectCast(SpatialReferences.FromWkt(wkt), IGeographicCoordinateSystem)
        End Function

        Public Function CreateProjectedCoordinateSystem(ByVal pcsType As Integer) As IProjectedCoordinateSystem Implements ISpatialReferenceFactory.CreateProjectedCoordinateSystem
            Dim wkt = SpatialReferences.ProjectedWkt(pcsType)
            If wkt Is Nothing Then Throw New ArgumentException("Unknown projected coordinate system " & pcsType)
            Return DirectCast(SpatialReferences.FromWkt(wkt), IProjectedCoordinateSystem)
        End Function

        ''' <summary>Any code is taken. ProjectEx shifts by the datums' parameters, not by the code: see
        ''' GeoProjection.</summary>
        Public Function CreateGeoTransformation(ByVal gtType As Integer) As IGeoTransformation Implements ISpatialReferenceFactory2.CreateGeoTransformation
            Return New GeoTransformationClass(gtType)
        End Function
    End Class

    ''' <summary>The coordinate systems the factory knows, as WKT, and reading WKT.</summary>
    Friend NotInheritable Class SpatialReferences
        Private Sub New()
        End Sub

        Private Class DatumInfo
            Public Code As Integer, GcsName As String, DatumName As String, Spheroid As String
            Public A As Double, InvF As Double, Shift As Double()
        End Class

        ' Shift: the three-parameter (geocentric translation, metres) shift to WGS84 of each datum.
        ' NAD27 -> NAD83 is a grid shift (NADCON) that ProjNET cannot do; it becomes the nearest
        ' parameter shift, NAD27's CONUS mean translation (-8, 160, 176) to WGS84, with NAD83 taken as
        ' WGS84 (0, 0, 0). Old Hawaiian uses its mean translation (61, -285, -181).
        Private Shared ReadOnly Datums As DatumInfo() = {
            New DatumInfo With {.Code = 4267, .GcsName = "GCS_North_American_1927", .DatumName = "D_North_American_1927",
                .Spheroid = "Clarke_1866", .A = 6378206.4, .InvF = 294.9786982, .Shift = {-8, 160, 176}},
            New DatumInfo With {.Code = 4269, .GcsName = "GCS_North_American_1983", .DatumName = "D_North_American_1983",
                .Spheroid = "GRS_1980", .A = 6378137.0, .InvF = 298.257222101, .Shift = {0, 0, 0}},
            New DatumInfo With {.Code = 4326, .GcsName = "GCS_WGS_1984", .DatumName = "D_WGS_1984",
                .Spheroid = "WGS_1984", .A = 6378137.0, .InvF = 298.257223563, .Shift = {0, 0, 0}},
            New DatumInfo With {.Code = 4135, .GcsName = "GCS_Old_Hawaiian", .DatumName = "D_Old_Hawaiian",
                .Spheroid = "Clarke_1866", .A = 6378206.4, .InvF = 294.9786982, .Shift = {61, -285, -181}}}

        Private Shared Function N(ByVal v As Double) As String
            Return v.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function GeographicWkt(ByVal code As Integer) As String
            Dim d = Datums.FirstOrDefault(Function(x) x.Code = code)
            If d Is Nothing Then Return Nothing
            Return "GEOGCS[""" & d.GcsName & """,DATUM[""" & d.DatumName & """,SPHEROID[""" & d.Spheroid & """," &
                N(d.A) & "," & N(d.InvF) & "],TOWGS84[" & N(d.Shift(0)) & "," & N(d.Shift(1)) & "," & N(d.Shift(2)) &
                ",0,0,0,0]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433],AUTHORITY[""EPSG""," &
                """" & code & """]]"
        End Function

        ''' <summary>UTM: 269zz NAD83 (zones 1-23), 267zz NAD27 (1-22), 326zz WGS84 north, 327zz south (1-60).</summary>
        Friend Shared Function ProjectedWkt(ByVal code As Integer) As String
            Dim zone As Integer = code Mod 100
            Dim gcs As Integer, prefix As String, maxZone As Integer, south As Boolean = False
            Select Case code \ 100
                Case 269 : gcs = 4269 : prefix = "NAD_1983" : maxZone = 23
                Case 267 : gcs = 4267 : prefix = "NAD_1927" : maxZone = 22
                Case 326 : gcs = 4326 : prefix = "WGS_1984" : maxZone = 60
                Case 327 : gcs = 4326 : prefix = "WGS_1984" : maxZone = 60 : south = True
                Case Else : Return Nothing
            End Select
            If zone < 1 OrElse zone > maxZone Then Return Nothing
            Dim name = prefix & "_UTM_Zone_" & zone & If(south, "S", "N")
            Return "PROJCS[""" & name & """," & GeographicWkt(gcs) & ",PROJECTION[""Transverse_Mercator""]," &
                "PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing""," & If(south, "10000000.0", "0.0") & "]," &
                "PARAMETER[""Central_Meridian""," & N(-183 + 6 * zone) & "],PARAMETER[""Scale_Factor"",0.9996]," &
                "PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0],AUTHORITY[""EPSG"",""" & code & """]]"
        End Function

        ''' <summary>The factory code of a system named as the factory names it (for WKT without AUTHORITY).</summary>
        Private Shared Function KnownCode(ByVal name As String) As Integer
            Dim d = Datums.FirstOrDefault(Function(x) x.GcsName = name)
            If d IsNot Nothing Then Return d.Code
            Dim m = Regex.Match(If(name, ""), "^(NAD_1983|NAD_1927|WGS_1984)_UTM_Zone_(\d+)([NS])$")
            If Not m.Success Then Return 0
            Dim code As Integer = CInt(m.Groups(2).Value)
            Select Case m.Groups(1).Value
                Case "NAD_1983" : code += If(m.Groups(3).Value = "N", 26900, 0)
                Case "NAD_1927" : code += If(m.Groups(3).Value = "N", 26700, 0)
                Case Else : code += If(m.Groups(3).Value = "N", 32600, 32700)
            End Select
            Return If(ProjectedWkt(code) Is Nothing, 0, code)
        End Function

        Friend Shared Function FromWkt(ByVal wkt As String) As ISpatialReference
            Dim cs As CoordinateSystem
            Try
                cs = New CoordinateSystemFactory().CreateFromWkt(wkt)
            Catch ex As Exception
                Dim m = Regex.Match(wkt, """([^""]*)""")
                Return New UnknownCoordinateSystemClass(Nothing, wkt, If(m.Success, m.Groups(1).Value, ""))
            End Try
            Return Wrap(cs, wkt)
        End Function

        Friend Shared Function Wrap(ByVal cs As CoordinateSystem, ByVal wkt As String) As SpatialReferenceBase
            Dim code As Integer
            If String.Equals(cs.Authority, "EPSG", StringComparison.OrdinalIgnoreCase) AndAlso cs.AuthorityCode > 0 Then
                code = CInt(cs.AuthorityCode)
            Else
                code = KnownCode(cs.Name)
            End If
            If TypeOf cs Is ProjectedCoordinateSystem Then Return New ProjectedCoordinateSystemClass(cs, wkt, cs.Name, code)
            If TypeOf cs Is GeographicCoordinateSystem Then Return New GeographicCoordinateSystemClass(cs, wkt, cs.Name, code)
            Return New UnknownCoordinateSystemClass(cs, wkt, cs.Name)
        End Function

        ''' <summary>The parameter shift to WGS84 of a datum known by name, Nothing if unknown.</summary>
        Friend Shared Function ShiftOfDatum(ByVal datumName As String) As Wgs84ConversionInfo
            Dim key = Regex.Replace(If(datumName, "").ToLowerInvariant(), "[^a-z0-9]", "")
            Dim code As Integer
            If key.Contains("1927") Then
                code = 4267
            ElseIf key.Contains("oldhawaiian") Then
                code = 4135
            ElseIf key.Contains("1983") Then
                code = 4269
            ElseIf key.Contains("wgs1984") OrElse key.Contains("wgs84") Then
                code = 4326
            Else
                Return Nothing
            End If
            Dim s = Datums.First(Function(x) x.Code = code).Shift
            Return New Wgs84ConversionInfo(s(0), s(1), s(2), 0, 0, 0, 0)
        End Function
    End Class

    ''' <summary>Moves coordinates from one spatial reference to another through ProjNET: inverse
    ''' projection to the source's geographic system, then (only with a geographic transformation) the
    ''' datum shift, then projection. Without a transformation the latitude and longitude are carried
    ''' over unchanged between datums. The datum shift is the three-parameter (Helmert) shift of each
    ''' datum to WGS84 (see SpatialReferences.Datums); grid shifts such as NADCON become that nearest
    ''' parameter shift, whichever transformation code was given, in either direction.</summary>
    Friend NotInheritable Class GeoProjection
        Private ReadOnly m_steps As New List(Of MathTransform)

        ''' <summary>Nothing when nothing is to be done (same system, or one of them unknown).</summary>
        Friend Shared Function Create(ByVal source As ISpatialReference, ByVal target As ISpatialReference, ByVal shiftDatum As Boolean) As GeoProjection
            Dim s = TryCast(source, SpatialReferenceBase), d = TryCast(target, SpatialReferenceBase)
            If s Is Nothing OrElse d Is Nothing OrElse s.Cs Is Nothing OrElse d.Cs Is Nothing Then Return Nothing
            If s Is d OrElse s.Wkt = d.Wkt Then Return Nothing
            Dim sg = GeographicOf(s.Cs), dg = GeographicOf(d.Cs)
            If sg Is Nothing OrElse dg Is Nothing Then Return Nothing
            Dim fac As New CoordinateTransformationFactory()
            Dim op As New GeoProjection()
            If TypeOf s.Cs Is ProjectedCoordinateSystem Then op.m_steps.Add(fac.CreateFromCoordinateSystems(s.Cs, sg).MathTransform)
            If shiftDatum Then op.m_steps.Add(fac.CreateFromCoordinateSystems(WithShift(sg), WithShift(dg)).MathTransform)
            If TypeOf d.Cs Is ProjectedCoordinateSystem Then op.m_steps.Add(fac.CreateFromCoordinateSystems(dg, d.Cs).MathTransform)
            Return op
        End Function

        ''' <summary>False when the point cannot be projected.</summary>
        Friend Function Apply(ByRef x As Double, ByRef y As Double) As Boolean
            Dim p As Double() = {x, y}
            Try
                For Each t In m_steps
                    p = t.Transform(p)
                Next
            Catch ex As Exception
                Return False
            End Try
            If Double.IsNaN(p(0)) OrElse Double.IsNaN(p(1)) OrElse Double.IsInfinity(p(0)) OrElse Double.IsInfinity(p(1)) Then Return False
            x = p(0) : y = p(1)
            Return True
        End Function

        Private Shared Function GeographicOf(ByVal cs As CoordinateSystem) As GeographicCoordinateSystem
            If TypeOf cs Is GeographicCoordinateSystem Then Return DirectCast(cs, GeographicCoordinateSystem)
            If TypeOf cs Is ProjectedCoordinateSystem Then Return DirectCast(cs, ProjectedCoordinateSystem).GeographicCoordinateSystem
            Return Nothing
        End Function

        ''' <summary>The system with its datum's shift to WGS84 filled in when the WKT had none.</summary>
        Private Shared Function WithShift(ByVal g As GeographicCoordinateSystem) As GeographicCoordinateSystem
            If g.HorizontalDatum.Wgs84Parameters IsNot Nothing Then Return g
            Dim shift = SpatialReferences.ShiftOfDatum(g.HorizontalDatum.Name)
            If shift Is Nothing Then Return g
            Dim f As New CoordinateSystemFactory()
            Dim datum = f.CreateHorizontalDatum(g.HorizontalDatum.Name, DatumType.HD_Geocentric, g.HorizontalDatum.Ellipsoid, shift)
            Return f.CreateGeographicCoordinateSystem(g.Name, g.AngularUnit, datum, g.PrimeMeridian, g.GetAxis(0), g.GetAxis(1))
        End Function
    End Class

End Namespace
