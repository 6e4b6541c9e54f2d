' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Geometry: enumerations, interfaces, the co-class names the parts create with New, and GeometryBridge.
' The classes are in GeometryShapes.vb (shapes) and GeometrySpatialReference.vb (coordinate systems).
Imports NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>
    ''' Declares the geometry enumerations and interfaces under their ArcObjects names, and binds
    ''' Point, Envelope, Polyline, Polygon and Line to the classes that `New` creates through their
    ''' CoClass attributes. GeometryBridge converts shapes to NetTopologySuite by casting to
    ''' GeometryBase and calling ToNtsGeometry, so any other IGeometry implementation fails the
    ''' cast. Converting back, a Point becomes a PointClass; anything else becomes a Polygon,
    ''' Polyline or Multipoint chosen by its type or dimension. Collections are flattened
    ''' recursively, and parts of any other dimension are dropped. Spatial references travel as WKT:
    ''' blank text gives Nothing, and Nothing or a reference that is not a SpatialReferenceBase
    ''' gives "".
    ''' </summary>
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryLine = 13
    End Enum

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
    End Enum

    Public Enum esriTransformDirection
        esriTransformForward = 0
        esriTransformReverse = 1
    End Enum

    ' Values are the EPSG codes the factory takes (the parts also pass plain codes: 4135, 4267, 4269, 4326).
    Public Enum esriSRGeoCSType
        esriSRGeoCS_OldHawaiian = 4135
        esriSRGeoCS_NorthAmerican1927 = 4267
        esriSRGeoCS_NorthAmerican1983 = 4269
        esriSRGeoCS_NAD83 = 4269
        esriSRGeoCS_WGS1984 = 4326
    End Enum

    Public Enum esriSRGeoTransformationType
        esriSRGeoTransformation_NAD1927_To_NAD1983_NADCON = 1241
    End Enum

    Public Enum esriUnits
        esriUnknownUnits = 0
        esriInches = 1
        esriFeet = 3
        esriYards = 4
        esriMiles = 5
        esriNauticalMiles = 6
        esriMillimeters = 7
        esriCentimeters = 8
        esriMeters = 9
        esriKilometers = 10
        esriDecimalDegrees = 11
        esriDecimeters = 12
    End Enum

    ' ---- Spatial references ----

    Public Interface ISpatialReference
        ReadOnly Property Name As String
        ReadOnly Property FactoryCode As Integer
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem
    End Interface

    Public Interface IGeoTransformation
        ReadOnly Property Name As String
        ReadOnly Property FactoryCode As Integer
    End Interface

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem
        Function CreateProjectedCoordinateSystem(ByVal pcsType As Integer) As IProjectedCoordinateSystem
    End Interface

    Public Interface ISpatialReferenceFactory2
        Inherits ISpatialReferenceFactory
        Function CreateGeoTransformation(ByVal gtType As Integer) As IGeoTransformation
    End Interface

    ' ---- Geometry ----

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property Dimension As esriGeometryDimension
        ReadOnly Property Envelope As IEnvelope
        Property SpatialReference As ISpatialReference
        ReadOnly Property IsEmpty As Boolean
        Sub SetEmpty()
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IGeometry2
        Inherits IGeometry
        Sub ProjectEx(ByVal newReferenceSystem As ISpatialReference, ByVal direction As esriTransformDirection,
                      ByVal GeoTransformation As IGeoTransformation, ByVal bAngularDensify As Boolean,
                      ByVal maxSegmentLength As Double, ByVal densificationRatio As Double)
    End Interface

    Public Interface IGeometry4
        Inherits IGeometry2
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Property Z As Double
        Sub PutCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        Property ZMin As Double
        Property ZMax As Double
        Property Width As Double
        Property Height As Double
        Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
        Sub Union(ByVal inEnvelope As IEnvelope)
        Sub Expand(ByVal dx As Double, ByVal dy As Double, ByVal asRatio As Boolean)
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        ReadOnly Property Length As Double
        Property FromPoint As IPoint
        Property ToPoint As IPoint
    End Interface

    Public Interface ICurve3D
        ReadOnly Property Length3D As Double
    End Interface

    Public Interface IPolyline
        Inherits ICurve
    End Interface

    Public Interface IPolygon
        Inherits ICurve
        ReadOnly Property ExteriorRingCount As Integer
    End Interface

    Public Interface IPolygon4
        Inherits IPolygon
    End Interface

    Public Interface ILine
        Inherits ICurve
    End Interface

    Public Interface IMultipoint
        Inherits IGeometry
    End Interface

    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ReadOnly Property Point(ByVal i As Integer) As IPoint
        ReadOnly Property EnumVertices As IEnumVertex
        Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
    End Interface

    Public Interface ISegmentCollection
        Sub AddSegment(ByVal inSegment As ILine, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
    End Interface

    Public Interface IEnumVertex
        ' At the end the point is set empty and both indexes are -1.
        Sub QueryNext(ByVal outVertex As IPoint, <Out()> ByRef outPartIndex As Integer, <Out()> ByRef vertexIndex As Integer)
    End Interface

    Public Interface IArea
        ReadOnly Property Area As Double
        ReadOnly Property Centroid As IPoint
    End Interface

    Public Interface ITopologicalOperator
        Function Union(ByVal other As IGeometry) As IGeometry
        Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry
    End Interface

    Public Interface ITopologicalOperator3
        Inherits ITopologicalOperator
    End Interface

    Public Interface IRelationalOperator
        Function Touches(ByVal other As IGeometry) As Boolean
    End Interface

    Public Interface IZAware
        Property ZAware As Boolean
    End Interface

    ' Implemented by the display elements (Carto); angle in radians, counter-clockwise.
    Public Interface ITransform2D
        Sub Rotate(ByVal Origin As IPoint, ByVal rotationAngle As Double)
    End Interface

    Public Interface IConstructPoint
        ' inAngle in radians counter-clockwise from the x axis.
        Sub ConstructAngleDistance(ByVal p As IPoint, ByVal inAngle As Double, ByVal distance As Double)
    End Interface

    ' ---- Co-class names created with New ----

    <ComImport(), Guid("BF169995-66DC-4355-A825-49FC40746E8C"), CoClass(GetType(PointClass))>
    Public Interface Point
        Inherits IPoint
    End Interface

    <ComImport(), Guid("7961D651-A4F6-4D45-B05A-46358AFA2D10"), CoClass(GetType(EnvelopeClass))>
    Public Interface Envelope
        Inherits IEnvelope
    End Interface

    <ComImport(), Guid("3F57BFA2-1874-49CE-A841-5382B772A33B"), CoClass(GetType(PolylineClass))>
    Public Interface Polyline
        Inherits IPolyline
    End Interface

    <ComImport(), Guid("08178175-8D94-4B2C-BA3F-65ED5320318D"), CoClass(GetType(PolygonClass))>
    Public Interface Polygon
        Inherits IPolygon4
    End Interface

    <ComImport(), Guid("D74A22CC-53FF-4C73-B513-4FF84361AB44"), CoClass(GetType(LineClass))>
    Public Interface Line
        Inherits ILine
    End Interface

    ''' <summary>Contract for the other stand-in namespaces: geometry to and from NetTopologySuite, and
    ''' spatial references to and from WKT.</summary>
    Public NotInheritable Class GeometryBridge
        Private Sub New()
        End Sub

        ''' <summary>Envelope -> polygon (a point or line when it has no area); Nothing -> Nothing.</summary>
        Public Shared Function ToNts(ByVal g As IGeometry) As NetTopologySuite.Geometries.Geometry
            If g Is Nothing Then Return Nothing
            Return CType(g, GeometryBase).ToNtsGeometry()
        End Function

        ''' <summary>Point->PointClass, (Multi)Polygon->PolygonClass, (Multi)LineString->PolylineClass,
        ''' MultiPoint->MultipointClass; a mixed collection gives its highest dimension.</summary>
        Public Shared Function FromNts(ByVal g As NetTopologySuite.Geometries.Geometry, ByVal sr As ISpatialReference) As IGeometry
            If g Is Nothing Then Return Nothing
            If TypeOf g Is NetTopologySuite.Geometries.Point Then
                Dim p As New PointClass()
                If Not g.IsEmpty Then
                    Dim c As Coordinate = g.Coordinate
                    p.X = c.X : p.Y = c.Y : p.Z = c.Z
                End If
                p.SpatialReference = sr
                Return p
            End If
            Dim d As Integer
            If TypeOf g Is MultiPoint Then
                d = 0
            ElseIf TypeOf g Is LineString OrElse TypeOf g Is MultiLineString Then
                d = 1
            ElseIf TypeOf g Is NetTopologySuite.Geometries.Polygon OrElse TypeOf g Is MultiPolygon Then
                d = 2
            Else
                d = Math.Max(0, CInt(g.Dimension))
            End If
            Return FromNtsAs(g, d, sr)
        End Function

        ''' <summary>The parts of g of dimension dimension (0, 1, 2) as a Multipoint, Polyline or Polygon.</summary>
        Friend Shared Function FromNtsAs(ByVal g As NetTopologySuite.Geometries.Geometry, ByVal dimension As Integer, ByVal sr As ISpatialReference) As IGeometry
            Dim result As MultipartGeometry
            If dimension = 2 Then
                result = New PolygonClass()
            ElseIf dimension = 1 Then
                result = New PolylineClass()
            Else
                result = New MultipointClass()
            End If
            AddParts(result, g, dimension)
            result.SpatialReference = sr
            Return result
        End Function

        Private Shared Sub AddParts(ByVal target As MultipartGeometry, ByVal g As NetTopologySuite.Geometries.Geometry, ByVal dimension As Integer)
            If g Is Nothing OrElse g.IsEmpty Then Return
            If TypeOf g Is GeometryCollection Then
                For i As Integer = 0 To g.NumGeometries - 1
                    AddParts(target, g.GetGeometryN(i), dimension)
                Next
            ElseIf TypeOf g Is NetTopologySuite.Geometries.Polygon Then
                If dimension <> 2 Then Return
                Dim pg = DirectCast(g, NetTopologySuite.Geometries.Polygon)
                target.AddPart(pg.ExteriorRing.Coordinates)
                For Each hole In pg.InteriorRings
                    target.AddPart(hole.Coordinates)
                Next
            ElseIf TypeOf g Is LineString Then
                If dimension = 1 Then target.AddPart(g.Coordinates)
            ElseIf TypeOf g Is NetTopologySuite.Geometries.Point Then
                If dimension = 0 Then target.AddCoordinate(g.Coordinate)
            End If
        End Sub

        ''' <summary>Nothing for an empty text.</summary>
        Public Shared Function SpatialReferenceFromWkt(ByVal wkt As String) As ISpatialReference
            If String.IsNullOrWhiteSpace(wkt) Then Return Nothing
            Return SpatialReferences.FromWkt(wkt)
        End Function

        ''' <summary>"" for Nothing.</summary>
        Public Shared Function WktOf(ByVal sr As ISpatialReference) As String
            If sr Is Nothing Then Return ""
            Dim s = TryCast(sr, SpatialReferenceBase)
            If s Is Nothing Then Return ""
            Return s.Wkt
        End Function
    End Class

End Namespace
