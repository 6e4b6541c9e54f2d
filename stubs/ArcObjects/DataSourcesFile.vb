' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The shapefile workspace factory: a folder of real .shp/.dbf/.prj files, read and written with
' NetTopologySuite.IO.Esri.Shapefile. A feature class is read whole into memory; edits are written back
' at once, or when an edit session stops with saving.
Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers
Imports NtsGeometry = NetTopologySuite.Geometries.Geometry

Namespace ESRI.ArcGIS.DataSourcesFile

    <ProgId("esriDataSourcesFile.ShapefileWorkspaceFactory")>
    Public Class ShapefileWorkspaceFactoryClass
        Implements IWorkspaceFactory

        Private Shared ReadOnly opened As New Dictionary(Of String, ShapefileWorkspace)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The workspace over the folder; the same object each time for the same folder. A Windows path
        ''' ("C:\temp\x") is read with forward slashes.</summary>
        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            fileName = fileName.Replace("\"c, "/"c)
            If Not Directory.Exists(fileName) Then Throw New COMException("The folder " & fileName & " does not exist.")
            Dim key = MemoryWorkspace.PathKey(fileName)
            Dim ws As ShapefileWorkspace = Nothing
            If Not opened.TryGetValue(key, ws) Then
                ws = New ShapefileWorkspace(fileName)
                opened(key) = ws
            End If
            Return ws
        End Function

        Public Function IsWorkspace(ByVal fileName As String) As Boolean Implements IWorkspaceFactory.IsWorkspace
            Return Directory.Exists(fileName)
        End Function
    End Class

    ''' <summary>A folder of shapefiles. OpenFeatureClass reads NAME.shp (".shp" may be given); stored edits,
    ''' deletes and new classes are written to the files.</summary>
    Public Class ShapefileWorkspace
        Inherits MemoryWorkspace

        Private ReadOnly folder As String
        Private ReadOnly stamps As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal folder As String)
            MyBase.New(folder)
            Me.folder = folder
        End Sub

        Private Shared Function BareName(ByVal name As String) As String
            If name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then Return name.Substring(0, name.Length - 4)
            Return name
        End Function

        ''' <summary>The .shp path of the class: the existing file whatever its case, or folder/name.shp.</summary>
        Private Function ShpPath(ByVal name As String) As String
            Dim p = Path.Combine(folder, name & ".shp")
            If File.Exists(p) OrElse Not Directory.Exists(folder) Then Return p
            For Each f In Directory.GetFiles(folder, "*.shp")
                If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return p
        End Function

        Public Overrides Function OpenFeatureClass(ByVal name As String) As IFeatureClass
            name = BareName(name)
            Dim shp = ShpPath(name)
            If Not File.Exists(shp) Then Throw New COMException("The shapefile " & shp & " does not exist.")
            Dim fc As MemoryFeatureClass = Nothing
            If Classes.TryGetValue(name, fc) Then
                Dim stamp As Date
                If IsBeingEdited() OrElse (stamps.TryGetValue(name, stamp) AndAlso stamp = File.GetLastWriteTimeUtc(shp)) Then Return fc
            End If
            fc = ReadClass(shp, name)
            AddClass(fc)
            stamps(name) = File.GetLastWriteTimeUtc(shp)
            Return fc
        End Function

        ''' <summary>
        ''' Unlike IFeatureWorkspace.CreateFeatureClass in ArcObjects, which takes an IFields
        ''' collection, class IDs, a feature type, a shape field name and a configuration keyword,
        ''' this stub takes the fields as strings, names the ID field FID and writes the shapefile
        ''' straight away through Save.
        ''' </summary>
        Public Overrides Function CreateFeatureClass(ByVal name As String, ByVal shapeType As esriGeometryType, ByVal sr As ISpatialReference, ByVal ParamArray fields() As String) As IFeatureClass
            Dim fc = AddClass(New MemoryFeatureClass(Me, BareName(name), shapeType, sr, "FID", 0, ParseFields(fields)))
            Save(fc)
            Return fc
        End Function

        Friend Overrides ReadOnly Property FactoryProgID As String
            Get
                Return "esriDataSourcesFile.ShapefileWorkspaceFactory"
            End Get
        End Property

        Private Function ReadClass(ByVal shp As String, ByVal name As String) As MemoryFeatureClass
            Dim prj = Path.ChangeExtension(shp, ".prj")
            Dim sr = If(File.Exists(prj), GeometryBridge.SpatialReferenceFromWkt(File.ReadAllText(prj).Trim()), Nothing)
            Using r = Shapefile.OpenRead(shp)
                Dim fields As New List(Of MemoryField)
                For Each f In r.Fields
                    fields.Add(New MemoryField(f.Name, FieldTypeOf(f), f.Length))
                Next
                Dim fc As New MemoryFeatureClass(Me, name, GeometryTypeOf(r.ShapeType), sr, "FID", 0, fields)
                Dim deleted As Boolean
                While r.Read(deleted)
                    If deleted Then Continue While
                    Dim values As New Dictionary(Of String, Object)
                    For Each f In r.Fields
                        values(f.Name) = ValueOf(f)
                    Next
                    Dim g = r.Geometry
                    fc.AddRow(If(g Is Nothing OrElse g.IsEmpty, Nothing, g), values)
                End While
                Return fc
            End Using
        End Function

        ''' <summary>Writes the class over its .shp/.shx/.dbf (and .prj when it has a spatial reference).</summary>
        Protected Overrides Sub Save(ByVal fc As MemoryFeatureClass)
            Dim shp = ShpPath(fc.Name)
            Dim opts As New ShapefileWriterOptions(ShapeTypeOf(fc.ShapeType))
            Dim fields = fc.Fields
            For i = 2 To fields.FieldCount - 1
                Dim f = fields.Field(i)
                Select Case f.Type
                    Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSmallInteger : opts.AddNumericInt32Field(f.Name)
                    Case esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeSingle : opts.AddNumericDoubleField(f.Name)
                    Case esriFieldType.esriFieldTypeDate : opts.AddDateField(f.Name)
                    Case Else : opts.AddCharacterField(f.Name, Math.Max(1, Math.Min(254, f.Length)))
                End Select
            Next
            Dim wkt = GeometryBridge.WktOf(fc.SpatialReference)
            If wkt <> "" Then opts.Projection = wkt
            Using w = Shapefile.OpenWrite(shp, opts)
                For Each r In fc.Table.Select("", "[" & fc.Table.Columns(0).ColumnName & "] ASC")
                    w.Geometry = If(IsDBNull(r(1)), NullShapeOf(fc.ShapeType), CType(r(1), NtsGeometry))
                    For i = 2 To fields.FieldCount - 1
                        w.Fields(i - 2).Value = If(IsDBNull(r(i)), Nothing, r(i))
                    Next
                    w.Write()
                Next
            End Using
            stamps(fc.Name) = File.GetLastWriteTimeUtc(shp)
        End Sub

        Private Shared Function FieldTypeOf(ByVal f As DbfField) As esriFieldType
            If TypeOf f Is DbfCharacterField OrElse TypeOf f Is DbfLogicalField Then Return esriFieldType.esriFieldTypeString
            If TypeOf f Is DbfDateField Then Return esriFieldType.esriFieldTypeDate
            If TypeOf f Is DbfNumericInt32Field Then Return esriFieldType.esriFieldTypeInteger
            Return esriFieldType.esriFieldTypeDouble
        End Function

        Private Shared Function ValueOf(ByVal f As DbfField) As Object
            Dim v = f.Value
            If v Is Nothing Then Return DBNull.Value
            If TypeOf f Is DbfLogicalField Then Return If(CBool(v), "T", "F")
            If TypeOf f Is DbfCharacterField OrElse TypeOf f Is DbfDateField OrElse TypeOf f Is DbfNumericInt32Field Then Return v
            Return Convert.ToDouble(v)
        End Function

        Private Shared Function GeometryTypeOf(ByVal t As ShapeType) As esriGeometryType
            Select Case t
                Case ShapeType.Point, ShapeType.PointM, ShapeType.PointZM : Return esriGeometryType.esriGeometryPoint
                Case ShapeType.MultiPoint, ShapeType.MultiPointM, ShapeType.MultiPointZM : Return esriGeometryType.esriGeometryMultipoint
                Case ShapeType.PolyLine, ShapeType.PolyLineM, ShapeType.PolyLineZM : Return esriGeometryType.esriGeometryPolyline
                Case ShapeType.Polygon, ShapeType.PolygonM, ShapeType.PolygonZM : Return esriGeometryType.esriGeometryPolygon
                Case Else : Return esriGeometryType.esriGeometryNull
            End Select
        End Function

        ' An empty geometry of the kind the class holds: the writer stores it as a null shape.
        Private Shared Function NullShapeOf(ByVal t As esriGeometryType) As NtsGeometry
            Select Case t
                Case esriGeometryType.esriGeometryPoint : Return NetTopologySuite.Geometries.Point.Empty
                Case esriGeometryType.esriGeometryMultipoint : Return NetTopologySuite.Geometries.MultiPoint.Empty
                Case esriGeometryType.esriGeometryPolyline : Return NetTopologySuite.Geometries.MultiLineString.Empty
                Case Else : Return NetTopologySuite.Geometries.MultiPolygon.Empty
            End Select
        End Function

        Private Shared Function ShapeTypeOf(ByVal t As esriGeometryType) As ShapeType
            Select Case t
                Case esriGeometryType.esriGeometryPoint : Return ShapeType.Point
                Case esriGeometryType.esriGeometryMultipoint : Return ShapeType.MultiPoint
                Case esriGeometryType.esriGeometryPolyline : Return ShapeType.PolyLine
                Case Else : Return ShapeType.Polygon
            End Select
        End Function
    End Class

End Namespace
