' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Geometry classes. They keep real coordinates; predicates and overlay go through NetTopologySuite,
' projection through GeoProjection (ProjNET) in GeometrySpatialReference.vb.
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.Operation.Linemerge

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>What every shape shares: spatial reference, projection, NTS overlay and predicates.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry4, ITopologicalOperator3, IRelationalOperator, IZAware

        Friend Shared ReadOnly Factory As New GeometryFactory()
        Protected m_sr As ISpatialReference
        Private m_zAware As Boolean

        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public MustOverride ReadOnly Property Dimension As esriGeometryDimension Implements IGeometry.Dimension
        Public MustOverride ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
        Public MustOverride Sub SetEmpty() Implements IGeometry.SetEmpty
        Friend MustOverride Function ToNtsGeometry() As NetTopologySuite.Geometries.Geometry
        ''' <summary>The stored coordinates, changed in place by Project.</summary>
        Friend MustOverride Function Coordinates() As IEnumerable(Of CoordinateZ)

        Public Overridable ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim env As New EnvelopeClass()
                For Each c In Coordinates()
                    ' Only X and Y go into this envelope, so ZMin and ZMax stay NaN even for a
                    ' z-aware shape. ArcObjects gives the envelope of a z-aware geometry its Z
                    ' range as well.
                    env.Union(New EnvelopeClass(c.X, c.Y, c.X, c.Y))
                Next
                env.SpatialReference = m_sr
                Return env
            End Get
        End Property

        Public Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_sr
            End Get
            Set(value As ISpatialReference)
                m_sr = value
            End Set
        End Property

        Public Property ZAware As Boolean Implements IZAware.ZAware
            Get
                Return m_zAware
            End Get
            Set(value As Boolean)
                m_zAware = value
            End Set
        End Property

        ''' <summary>Without a geographic transformation the datum is not shifted.</summary>
        Public Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            ProjectCoordinates(newReferenceSystem, False)
        End Sub

        ''' <summary>With a transformation the datum is shifted by the parameter (Helmert) shifts of the
        ''' two datums, whichever transformation code was given; see GeoProjection.</summary>
        Public Sub ProjectEx(ByVal newReferenceSystem As ISpatialReference, ByVal direction As esriTransformDirection,
                             ByVal GeoTransformation As IGeoTransformation, ByVal bAngularDensify As Boolean,
                             ByVal maxSegmentLength As Double, ByVal densificationRatio As Double) Implements IGeometry2.ProjectEx
            ' Only whether a transformation was passed matters here. direction, bAngularDensify,
            ' maxSegmentLength and densificationRatio are ignored. ArcObjects instead applies the
            ' given transformation in the given direction and densifies segments when asked.
            ProjectCoordinates(newReferenceSystem, GeoTransformation IsNot Nothing)
        End Sub

        Friend Overridable Sub ProjectCoordinates(ByVal target As ISpatialReference, ByVal shiftDatum As Boolean)
            If target Is Nothing Then Return
            Dim op = GeoProjection.Create(m_sr, target, shiftDatum)
            If op IsNot Nothing AndAlso Not IsEmpty Then
                Dim ok As Boolean = True
                For Each c In Coordinates()
                    Dim x As Double = c.X, y As Double = c.Y
                    If op.Apply(x, y) Then
                        c.X = x : c.Y = y
                    Else
                        ok = False
                    End If
                Next
                If Not ok Then SetEmpty()
            End If
            m_sr = target
        End Sub

        Public Function Union(ByVal other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Dim a = ToNtsGeometry()
            Dim b = GeometryBridge.ToNts(other)
            Dim r = If(b Is Nothing, a, a.Union(b))
            Return GeometryBridge.FromNtsAs(r, ResultDimension(), m_sr)
        End Function

        ''' <summary>A 1-D intersection of areas is where their boundaries run together (shared edges),
        ''' merged into the longest lines.</summary>
        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Dim a = ToNtsGeometry()
            Dim b = GeometryBridge.ToNts(other)
            Select Case resultDimension
                Case esriGeometryDimension.esriGeometry2Dimension
                    Return GeometryBridge.FromNtsAs(a.Intersection(b), 2, m_sr)
                Case esriGeometryDimension.esriGeometry1Dimension
                    If a.Dimension = NetTopologySuite.Geometries.Dimension.Surface Then a = a.Boundary
                    If b.Dimension = NetTopologySuite.Geometries.Dimension.Surface Then b = b.Boundary
                    Dim merger As New LineMerger()
                    merger.Add(a.Intersection(b))
                    Dim lines = merger.GetMergedLineStrings().OfType(Of LineString)().ToArray()
                    Return GeometryBridge.FromNtsAs(Factory.CreateMultiLineString(lines), 1, m_sr)
                Case Else
                    Return GeometryBridge.FromNtsAs(a.Intersection(b), 0, m_sr)
            End Select
        End Function

        Public Function Touches(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Touches
            Dim b = GeometryBridge.ToNts(other)
            If b Is Nothing Then Return False
            Return ToNtsGeometry().Touches(b)
        End Function

        Private Function ResultDimension() As Integer
            Select Case Dimension
                Case esriGeometryDimension.esriGeometry2Dimension : Return 2
                Case esriGeometryDimension.esriGeometry1Dimension : Return 1
                Case Else : Return 0
            End Select
        End Function

        Friend Shared Function NewPoint(ByVal c As Coordinate, ByVal sr As ISpatialReference) As PointClass
            Dim p As New PointClass()
            If c IsNot Nothing Then
                p.X = c.X : p.Y = c.Y : p.Z = c.Z
            End If
            p.SpatialReference = sr
            Return p
        End Function

        Friend Shared Function ToCoordinate(ByVal p As IPoint) As CoordinateZ
            Return New CoordinateZ(p.X, p.Y, p.Z)
        End Function
    End Class

    Public Class PointClass
        Inherits GeometryBase
        Implements Point, IPoint, IConstructPoint

        Private ReadOnly m_c As New CoordinateZ(Double.NaN, Double.NaN, Double.NaN)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry0Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_c.X) OrElse Double.IsNaN(m_c.Y)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_c.X = Double.NaN : m_c.Y = Double.NaN : m_c.Z = Double.NaN
        End Sub

        Public Property X As Double Implements IPoint.X
            Get
                Return m_c.X
            End Get
            Set(value As Double)
                m_c.X = value
            End Set
        End Property

        Public Property Y As Double Implements IPoint.Y
            Get
                Return m_c.Y
            End Get
            Set(value As Double)
                m_c.Y = value
            End Set
        End Property

        Public Property Z As Double Implements IPoint.Z
            Get
                Return m_c.Z
            End Get
            Set(value As Double)
                m_c.Z = value
            End Set
        End Property

        Public Sub PutCoords(ByVal X As Double, ByVal Y As Double) Implements IPoint.PutCoords
            m_c.X = X : m_c.Y = Y
        End Sub

        Public Sub ConstructAngleDistance(ByVal p As IPoint, ByVal inAngle As Double, ByVal distance As Double) Implements IConstructPoint.ConstructAngleDistance
            m_c.X = p.X + distance * Math.Cos(inAngle)
            m_c.Y = p.Y + distance * Math.Sin(inAngle)
        End Sub

        Friend Overrides Function Coordinates() As IEnumerable(Of CoordinateZ)
            Return {m_c}
        End Function

        Friend Overrides Function ToNtsGeometry() As NetTopologySuite.Geometries.Geometry
            If IsEmpty Then Return Factory.CreatePoint(CType(Nothing, Coordinate))
            Return Factory.CreatePoint(New CoordinateZ(m_c.X, m_c.Y, m_c.Z))
        End Function
    End Class

    Public Class EnvelopeClass
        Inherits GeometryBase
        Implements Envelope, IEnvelope, IArea

        Private m_xmin As Double = Double.NaN, m_ymin As Double = Double.NaN
        Private m_xmax As Double = Double.NaN, m_ymax As Double = Double.NaN
        Private m_zmin As Double = Double.NaN, m_zmax As Double = Double.NaN

        Public Sub New()
        End Sub

        Friend Sub New(ByVal xmin As Double, ByVal ymin As Double, ByVal xmax As Double, ByVal ymax As Double)
            PutCoords(xmin, ymin, xmax, ymax)
        End Sub

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry2Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_xmin) OrElse Double.IsNaN(m_ymin) OrElse Double.IsNaN(m_xmax) OrElse Double.IsNaN(m_ymax)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_xmin = Double.NaN : m_ymin = Double.NaN : m_xmax = Double.NaN : m_ymax = Double.NaN
            m_zmin = Double.NaN : m_zmax = Double.NaN
        End Sub

        Public Overrides ReadOnly Property Envelope As IEnvelope
            Get
                Dim e As New EnvelopeClass()
                e.m_xmin = m_xmin : e.m_ymin = m_ymin : e.m_xmax = m_xmax : e.m_ymax = m_ymax
                e.m_zmin = m_zmin : e.m_zmax = m_zmax
                e.ZAware = ZAware
                e.SpatialReference = m_sr
                Return e
            End Get
        End Property

        Public Property XMin As Double Implements IEnvelope.XMin
            Get
                Return m_xmin
            End Get
            Set(value As Double)
                m_xmin = value
            End Set
        End Property

        Public Property YMin As Double Implements IEnvelope.YMin
            Get
                Return m_ymin
            End Get
            Set(value As Double)
                m_ymin = value
            End Set
        End Property

        Public Property XMax As Double Implements IEnvelope.XMax
            Get
                Return m_xmax
            End Get
            Set(value As Double)
                m_xmax = value
            End Set
        End Property

        Public Property YMax As Double Implements IEnvelope.YMax
            Get
                Return m_ymax
            End Get
            Set(value As Double)
                m_ymax = value
            End Set
        End Property

        Public Property ZMin As Double Implements IEnvelope.ZMin
            Get
                Return m_zmin
            End Get
            Set(value As Double)
                m_zmin = value
            End Set
        End Property

        Public Property ZMax As Double Implements IEnvelope.ZMax
            Get
                Return m_zmax
            End Get
            Set(value As Double)
                m_zmax = value
            End Set
        End Property

        Public Property Width As Double Implements IEnvelope.Width
            Get
                Return m_xmax - m_xmin
            End Get
            Set(value As Double)
                m_xmax = m_xmin + value
            End Set
        End Property

        Public Property Height As Double Implements IEnvelope.Height
            Get
                Return m_ymax - m_ymin
            End Get
            Set(value As Double)
                m_ymax = m_ymin + value
            End Set
        End Property

        Public Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) Implements IEnvelope.PutCoords
            m_xmin = Math.Min(XMin, XMax) : m_xmax = Math.Max(XMin, XMax)
            m_ymin = Math.Min(YMin, YMax) : m_ymax = Math.Max(YMin, YMax)
        End Sub

        Public Sub Union(ByVal inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then Return
            If m_sr Is Nothing Then m_sr = inEnvelope.SpatialReference
            If IsEmpty Then
                m_xmin = inEnvelope.XMin : m_ymin = inEnvelope.YMin : m_xmax = inEnvelope.XMax : m_ymax = inEnvelope.YMax
                m_zmin = inEnvelope.ZMin : m_zmax = inEnvelope.ZMax
                Return
            End If
            m_xmin = Math.Min(m_xmin, inEnvelope.XMin) : m_ymin = Math.Min(m_ymin, inEnvelope.YMin)
            m_xmax = Math.Max(m_xmax, inEnvelope.XMax) : m_ymax = Math.Max(m_ymax, inEnvelope.YMax)
            If Not Double.IsNaN(inEnvelope.ZMin) Then m_zmin = If(Double.IsNaN(m_zmin), inEnvelope.ZMin, Math.Min(m_zmin, inEnvelope.ZMin))
            If Not Double.IsNaN(inEnvelope.ZMax) Then m_zmax = If(Double.IsNaN(m_zmax), inEnvelope.ZMax, Math.Max(m_zmax, inEnvelope.ZMax))
        End Sub

        ''' <summary>asRatio: width and height are multiplied by dx and dy about the centre; otherwise
        ''' each side moves out by dx or dy.</summary>
        Public Sub Expand(ByVal dx As Double, ByVal dy As Double, ByVal asRatio As Boolean) Implements IEnvelope.Expand
            If IsEmpty Then Return
            If asRatio Then
                Dim cx = (m_xmin + m_xmax) / 2, cy = (m_ymin + m_ymax) / 2
                Dim hw = (m_xmax - m_xmin) * dx / 2, hh = (m_ymax - m_ymin) * dy / 2
                m_xmin = cx - hw : m_xmax = cx + hw : m_ymin = cy - hh : m_ymax = cy + hh
            Else
                m_xmin -= dx : m_xmax += dx : m_ymin -= dy : m_ymax += dy
            End If
        End Sub

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                If IsEmpty Then Return 0
                Return Width * Height
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                If IsEmpty Then Return NewPoint(Nothing, m_sr)
                Return NewPoint(New CoordinateZ((m_xmin + m_xmax) / 2, (m_ymin + m_ymax) / 2, Double.NaN), m_sr)
            End Get
        End Property

        Friend Overrides Function Coordinates() As IEnumerable(Of CoordinateZ)
            Return {New CoordinateZ(m_xmin, m_ymin, m_zmin), New CoordinateZ(m_xmax, m_ymax, m_zmax)}
        End Function

        ''' <summary>Projects the four corners and takes their bounds.</summary>
        Friend Overrides Sub ProjectCoordinates(ByVal target As ISpatialReference, ByVal shiftDatum As Boolean)
            If target Is Nothing Then Return
            Dim op = GeoProjection.Create(m_sr, target, shiftDatum)
            If op IsNot Nothing AndAlso Not IsEmpty Then
                Dim xs = {m_xmin, m_xmax, m_xmax, m_xmin}, ys = {m_ymin, m_ymin, m_ymax, m_ymax}
                Dim ok As Boolean = True
                For i As Integer = 0 To 3
                    If Not op.Apply(xs(i), ys(i)) Then ok = False
                Next
                If ok Then
                    m_xmin = xs.Min() : m_xmax = xs.Max() : m_ymin = ys.Min() : m_ymax = ys.Max()
                Else
                    SetEmpty()
                End If
            End If
            m_sr = target
        End Sub

        ''' <summary>A polygon; an envelope without area gives a point or a line.</summary>
        Friend Overrides Function ToNtsGeometry() As NetTopologySuite.Geometries.Geometry
            If IsEmpty Then Return Factory.CreatePolygon()
            If m_xmax > m_xmin AndAlso m_ymax > m_ymin Then
                Return Factory.CreatePolygon({New Coordinate(m_xmin, m_ymin), New Coordinate(m_xmin, m_ymax),
                    New Coordinate(m_xmax, m_ymax), New Coordinate(m_xmax, m_ymin), New Coordinate(m_xmin, m_ymin)})
            End If
            Return Factory.ToGeometry(New NetTopologySuite.Geometries.Envelope(m_xmin, m_xmax, m_ymin, m_ymax))
        End Function
    End Class

    ''' <summary>Shapes made of parts (paths, rings) of points.</summary>
    Public MustInherit Class MultipartGeometry
        Inherits GeometryBase
        Implements IPointCollection

        Friend ReadOnly Parts As New List(Of List(Of CoordinateZ))

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return PointCount = 0
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            Parts.Clear()
        End Sub

        Friend Sub AddPart(ByVal coords As IEnumerable(Of Coordinate))
            Parts.Add(coords.Select(Function(c) New CoordinateZ(c.X, c.Y, c.Z)).ToList())
        End Sub

        Friend Sub AddCoordinate(ByVal c As Coordinate)
            If Parts.Count = 0 Then Parts.Add(New List(Of CoordinateZ))
            Parts(Parts.Count - 1).Add(New CoordinateZ(c.X, c.Y, c.Z))
        End Sub

        Friend Overrides Function Coordinates() As IEnumerable(Of CoordinateZ)
            Return Parts.SelectMany(Function(p) p)
        End Function

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Parts.Sum(Function(p) p.Count)
            End Get
        End Property

        ''' <summary>A copy of the i-th point, counted over all parts.</summary>
        Public ReadOnly Property Point(ByVal i As Integer) As IPoint Implements IPointCollection.Point
            Get
                For Each part In Parts
                    If i < part.Count Then Return NewPoint(part(i), m_sr)
                    i -= part.Count
                Next
                Throw New ArgumentOutOfRangeException("i")
            End Get
        End Property

        Public ReadOnly Property EnumVertices As IEnumVertex Implements IPointCollection.EnumVertices
            Get
                Return New EnumVertex(Me)
            End Get
        End Property

        ''' <summary>Adds a copy of the point at the end of the last part.</summary>
        Public Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            ' before and after are ignored, so the point always goes at the end of the last part.
            ' In ArcObjects they name the existing index that the new point is inserted before or
            ' after.
            AddCoordinate(ToCoordinate(inPoint))
        End Sub

        Private Class EnumVertex
            Implements IEnumVertex
            Private ReadOnly m_owner As MultipartGeometry
            Private m_part As Integer = 0, m_index As Integer = 0

            Public Sub New(ByVal owner As MultipartGeometry)
                m_owner = owner
            End Sub

            Public Sub QueryNext(ByVal outVertex As IPoint, <Out()> ByRef outPartIndex As Integer, <Out()> ByRef vertexIndex As Integer) Implements IEnumVertex.QueryNext
                While m_part < m_owner.Parts.Count AndAlso m_index >= m_owner.Parts(m_part).Count
                    m_part += 1 : m_index = 0
                End While
                If m_part >= m_owner.Parts.Count Then
                    outVertex.SetEmpty()
                    outPartIndex = -1 : vertexIndex = -1
                    Return
                End If
                Dim c = m_owner.Parts(m_part)(m_index)
                outVertex.X = c.X : outVertex.Y = c.Y : outVertex.Z = c.Z
                outVertex.SpatialReference = m_owner.m_sr
                outPartIndex = m_part : vertexIndex = m_index
                m_index += 1
            End Sub
        End Class
    End Class

    Public Class MultipointClass
        Inherits MultipartGeometry
        Implements IMultipoint

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry0Dimension
            End Get
        End Property

        Friend Overrides Function ToNtsGeometry() As NetTopologySuite.Geometries.Geometry
            Return Factory.CreateMultiPointFromCoords(Coordinates().Select(Function(c) New CoordinateZ(c.X, c.Y, c.Z)).ToArray())
        End Function
    End Class

    ''' <summary>Polylines and polygons: a curve with a length and end points.</summary>
    Public MustInherit Class CurveGeometry
        Inherits MultipartGeometry
        Implements ICurve, ICurve3D

        ''' <summary>Through NetTopologySuite: the 2-D length, for a polygon its perimeter.</summary>
        Public ReadOnly Property Length As Double Implements ICurve.Length
            Get
                Return ToNtsGeometry().Length
            End Get
        End Property

        ''' <summary>The length along the heights too: the sum of the 3-D distances between the vertices.</summary>
        Public ReadOnly Property Length3D As Double Implements ICurve3D.Length3D
            Get
                Return Parts.Sum(Function(p) Enumerable.Range(1, Math.Max(0, p.Count - 1)).Sum(
                    Function(i) Math.Sqrt((p(i).X - p(i - 1).X) ^ 2 + (p(i).Y - p(i - 1).Y) ^ 2 + (p(i).Z - p(i - 1).Z) ^ 2)))
            End Get
        End Property

        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                If IsEmpty Then Return NewPoint(Nothing, m_sr)
                Return NewPoint(Parts.First(Function(p) p.Count > 0).First(), m_sr)
            End Get
            Set(value As IPoint)
                If Parts.Count = 0 OrElse Parts(0).Count = 0 Then
                    AddCoordinate(ToCoordinate(value))
                Else
                    Parts(0)(0) = ToCoordinate(value)
                End If
            End Set
        End Property

        ''' <summary>Setting it on a path of one point adds the end point; otherwise it moves the last point.</summary>
        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                If IsEmpty Then Return NewPoint(Nothing, m_sr)
                Return NewPoint(Parts.Last(Function(p) p.Count > 0).Last(), m_sr)
            End Get
            Set(value As IPoint)
                If Parts.Count = 0 OrElse Parts(Parts.Count - 1).Count < 2 Then
                    AddCoordinate(ToCoordinate(value))
                Else
                    Dim last = Parts(Parts.Count - 1)
                    last(last.Count - 1) = ToCoordinate(value)
                End If
            End Set
        End Property
    End Class

    Public Class PolylineClass
        Inherits CurveGeometry
        Implements Polyline, IPolyline, ISegmentCollection

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        ''' <summary>Continues the last path when the segment starts at its end, else starts a new path.</summary>
        Public Sub AddSegment(ByVal inSegment As ILine, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            ' before and after are ignored here too: the segment always goes at the end.
            ' ArcObjects uses them to insert the segment before or after the given index.
            Dim a = ToCoordinate(inSegment.FromPoint), b = ToCoordinate(inSegment.ToPoint)
            Dim last = If(Parts.Count = 0, Nothing, Parts(Parts.Count - 1))
            If last Is Nothing OrElse last.Count = 0 OrElse Not last(last.Count - 1).Equals2D(a) Then
                Parts.Add(New List(Of CoordinateZ) From {a, b})
            Else
                last.Add(b)
            End If
        End Sub

        Friend Overrides Function ToNtsGeometry() As NetTopologySuite.Geometries.Geometry
            Dim lines = Parts.Where(Function(p) p.Count >= 2).
                Select(Function(p) Factory.CreateLineString(p.Select(Function(c) New CoordinateZ(c.X, c.Y, c.Z)).ToArray())).ToArray()
            If lines.Length = 1 Then Return lines(0)
            Return Factory.CreateMultiLineString(lines)
        End Function
    End Class

    Public Class PolygonClass
        Inherits CurveGeometry
        Implements Polygon, IPolygon4, IArea

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry2Dimension
            End Get
        End Property

        ''' <summary>The number of outer rings; an island inside a hole counts as one.</summary>
        Public ReadOnly Property ExteriorRingCount As Integer Implements IPolygon.ExteriorRingCount
            Get
                Dim g = ToNtsGeometry()
                Return If(g.IsEmpty, 0, g.NumGeometries)
            End Get
        End Property

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return ToNtsGeometry().Area
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Dim g = ToNtsGeometry()
                If g.IsEmpty Then Return NewPoint(Nothing, m_sr)
                Return NewPoint(g.Centroid.Coordinate, m_sr)
            End Get
        End Property

        ''' <summary>Rings are told apart by nesting, not by direction: a ring inside an outer ring is its
        ''' hole, a ring inside a hole is a new outer ring. Open rings are closed.</summary>
        Friend Overrides Function ToNtsGeometry() As NetTopologySuite.Geometries.Geometry
            ' ArcObjects tells a ring's role by its orientation, with clockwise rings exterior and
            ' counterclockwise rings interior. This stub ignores direction entirely, so a polygon
            ' built with a given ring order and winding may split into shells and holes
            ' differently here.
            Dim rings As New List(Of LinearRing)
            For Each part In Parts
                Dim cs = part.Select(Function(c) CType(New CoordinateZ(c.X, c.Y, c.Z), Coordinate)).ToList()
                If cs.Count > 0 AndAlso Not cs(0).Equals2D(cs(cs.Count - 1)) Then cs.Add(New CoordinateZ(cs(0).X, cs(0).Y, cs(0).Z))
                If cs.Count >= 4 Then rings.Add(Factory.CreateLinearRing(cs.ToArray()))
            Next
            Dim ordered = rings.Select(Function(r) Factory.CreatePolygon(r)).OrderByDescending(Function(p) p.Area).ToList()
            Dim isShell As New List(Of Boolean)
            Dim owner As New List(Of Integer)   ' index of the shell a ring belongs to
            For i As Integer = 0 To ordered.Count - 1
                Dim container As Integer = -1
                For j As Integer = i - 1 To 0 Step -1
                    If ordered(j).Covers(ordered(i)) Then container = j : Exit For
                Next
                If container >= 0 AndAlso isShell(container) Then
                    isShell.Add(False) : owner.Add(container)
                Else
                    isShell.Add(True) : owner.Add(i)
                End If
            Next
            Dim polys As New List(Of NetTopologySuite.Geometries.Polygon)
            For i As Integer = 0 To ordered.Count - 1
                If Not isShell(i) Then Continue For
                Dim holes As New List(Of LinearRing)
                For k As Integer = 0 To ordered.Count - 1
                    If Not isShell(k) AndAlso owner(k) = i Then holes.Add(ordered(k).Shell)
                Next
                polys.Add(Factory.CreatePolygon(ordered(i).Shell, holes.ToArray()))
            Next
            If polys.Count = 1 Then Return polys(0)
            If polys.Count = 0 Then Return Factory.CreatePolygon()
            Return Factory.CreateMultiPolygon(polys.ToArray())
        End Function
    End Class

    Public Class LineClass
        Inherits GeometryBase
        Implements Line, ILine

        Private ReadOnly m_from As New CoordinateZ(Double.NaN, Double.NaN, Double.NaN)
        Private ReadOnly m_to As New CoordinateZ(Double.NaN, Double.NaN, Double.NaN)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryLine
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_from.X) OrElse Double.IsNaN(m_to.X)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_from.X = Double.NaN : m_from.Y = Double.NaN : m_to.X = Double.NaN : m_to.Y = Double.NaN
        End Sub

        ''' <summary>Copies the point's coordinates.</summary>
        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return NewPoint(m_from, m_sr)
            End Get
            Set(value As IPoint)
                m_from.X = value.X : m_from.Y = value.Y : m_from.Z = value.Z
            End Set
        End Property

        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Return NewPoint(m_to, m_sr)
            End Get
            Set(value As IPoint)
                m_to.X = value.X : m_to.Y = value.Y : m_to.Z = value.Z
            End Set
        End Property

        Public ReadOnly Property Length As Double Implements ICurve.Length
            Get
                If IsEmpty Then Return 0
                Return m_from.Distance(m_to)
            End Get
        End Property

        Friend Overrides Function Coordinates() As IEnumerable(Of CoordinateZ)
            Return {m_from, m_to}
        End Function

        Friend Overrides Function ToNtsGeometry() As NetTopologySuite.Geometries.Geometry
            If IsEmpty Then Return Factory.CreateLineString()
            Return Factory.CreateLineString({New CoordinateZ(m_from.X, m_from.Y, m_from.Z), New CoordinateZ(m_to.X, m_to.Y, m_to.Z)})
        End Function
    End Class

End Namespace
