' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' In-memory workspaces, feature classes and features. A feature class keeps its rows in a DataTable: the
' object ID, the shape (a NetTopologySuite geometry) and the attributes. Where clauses are evaluated by
' DataTable.Select, spatial filters by NetTopologySuite predicates.
Imports System.Data
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports NtsGeometry = NetTopologySuite.Geometries.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>
    ''' An in-memory workspace (a personal or file geodatabase stand-in). Stand-in API: New MemoryWorkspace(path),
    ''' Register/Lookup by path (what the Access and file GDB factories open), CreateFeatureClass, AddDomain.
    ''' </summary>
    Public Class MemoryWorkspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspaceEdit, IWorkspaceDomains, IDataset

        Private Shared ReadOnly registry As New Dictionary(Of String, MemoryWorkspace)(StringComparer.OrdinalIgnoreCase)
        Protected ReadOnly Classes As New Dictionary(Of String, MemoryFeatureClass)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly domains As New Dictionary(Of String, IDomain)(StringComparer.OrdinalIgnoreCase)
        Private editing As Boolean
        Private sessionSnapshot As Dictionary(Of MemoryFeatureClass, DataTable)
        Private ReadOnly dirty As New HashSet(Of MemoryFeatureClass)
        Private path As String

        Public Sub New(Optional ByVal pathName As String = "")
            path = pathName
        End Sub

        ''' <summary>Makes ws the workspace that factories open for path (case and slash direction ignored).</summary>
        Public Shared Sub Register(ByVal path As String, ByVal ws As MemoryWorkspace)
            If String.IsNullOrEmpty(ws.path) Then ws.path = path
            registry(PathKey(path)) = ws
        End Sub

        ''' <summary>The workspace registered under path, or Nothing.</summary>
        Public Shared Function Lookup(ByVal path As String) As MemoryWorkspace
            Dim ws As MemoryWorkspace = Nothing
            registry.TryGetValue(PathKey(path), ws)
            Return ws
        End Function

        Friend Shared Function PathKey(ByVal path As String) As String
            Return If(path, "").Replace("\"c, "/"c).TrimEnd("/"c)
        End Function

        ''' <summary>
        ''' Adds an empty feature class with the fields OBJECTID, Shape and the named fields: text unless written
        ''' "NAME:Double", "NAME:Integer" or "NAME:Date" ("NAME:String:10" gives a text length, 254 otherwise).
        ''' </summary>
        Public Overridable Function CreateFeatureClass(ByVal name As String, ByVal shapeType As esriGeometryType, ByVal sr As ISpatialReference, ByVal ParamArray fields() As String) As IFeatureClass
            Return AddClass(New MemoryFeatureClass(Me, name, shapeType, sr, "OBJECTID", 1, ParseFields(fields)))
        End Function

        Protected Function AddClass(ByVal fc As MemoryFeatureClass) As MemoryFeatureClass
            Classes(fc.Name) = fc
            Return fc
        End Function

        Protected Shared Function ParseFields(ByVal specs As IEnumerable(Of String)) As List(Of MemoryField)
            Dim result As New List(Of MemoryField)
            For Each spec In specs
                Dim parts = spec.Split(":"c)
                Dim kind = If(parts.Length > 1, parts(1).ToLowerInvariant(), "string")
                Select Case kind
                    Case "double" : result.Add(New MemoryField(parts(0), esriFieldType.esriFieldTypeDouble, 8))
                    Case "integer" : result.Add(New MemoryField(parts(0), esriFieldType.esriFieldTypeInteger, 4))
                    Case "date" : result.Add(New MemoryField(parts(0), esriFieldType.esriFieldTypeDate, 8))
                    Case Else : result.Add(New MemoryField(parts(0), esriFieldType.esriFieldTypeString, If(parts.Length > 2, CInt(parts(2)), 254)))
                End Select
            Next
            Return result
        End Function

        ''' <summary>Adds a coded-value domain; codesAndNames alternates code and name: "C1", "Name 1", "C2", ...</summary>
        Public Sub AddDomain(ByVal name As String, ByVal ParamArray codesAndNames() As String)
            Dim d As New CodedValueDomain(name)
            For i = 0 To codesAndNames.Length - 2 Step 2
                d.Codes.Add(codesAndNames(i))
                d.Names.Add(codesAndNames(i + 1))
            Next
            domains(name) = d
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return path
            End Get
        End Property

        Public Overridable Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Dim fc As MemoryFeatureClass = Nothing
            If Not Classes.TryGetValue(name, fc) Then Throw New COMException("The feature class " & name & " does not exist in " & path)
            Return fc
        End Function

        Public Function DomainByName(ByVal domainName As String) As IDomain Implements IWorkspaceDomains.DomainByName
            Dim d As IDomain = Nothing
            domains.TryGetValue(domainName, d)
            Return d
        End Function

        Friend Overridable ReadOnly Property FactoryProgID As String
            Get
                Return "esriDataSourcesGDB.AccessWorkspaceFactory"
            End Get
        End Property

#Region "Editing"
        ''' <summary>Called after a feature of fc was stored, created or deleted: saves at once outside an edit session.</summary>
        Friend Sub Changed(ByVal fc As MemoryFeatureClass)
            If editing Then
                dirty.Add(fc)
            Else
                Save(fc)
            End If
        End Sub

        ''' <summary>Writes the class to its storage; nothing for memory.</summary>
        Protected Overridable Sub Save(ByVal fc As MemoryFeatureClass)
        End Sub

        Private Function Snapshot() As Dictionary(Of MemoryFeatureClass, DataTable)
            Dim s As New Dictionary(Of MemoryFeatureClass, DataTable)
            For Each fc In Classes.Values
                s(fc) = fc.Table.Copy()
            Next
            Return s
        End Function

        Private Sub Restore(ByVal s As Dictionary(Of MemoryFeatureClass, DataTable))
            If s Is Nothing Then Return
            For Each kv In s
                kv.Key.ReplaceTable(kv.Value.Copy())
            Next
        End Sub

        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            editing = True
            dirty.Clear()
            sessionSnapshot = Snapshot()
        End Sub

        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If Not editing Then Return
            editing = False
            If saveEdits Then
                For Each fc In dirty
                    Save(fc)
                Next
            Else
                Restore(sessionSnapshot)
            End If
            dirty.Clear()
            sessionSnapshot = Nothing
        End Sub

        ''' <summary>
        ''' Edit operations are not tracked and withUndoRedo is ignored, so there is no undo or
        ''' redo. ArcObjects groups the edits between StartEditOperation and StopEditOperation into
        ''' one undoable operation. Here only StopEditing(False) rolls anything back, to the
        ''' snapshot taken by StartEditing.
        ''' </summary>
        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
        End Sub

        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return editing
        End Function
#End Region

#Region "IDataset"
        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return IO.Path.GetFileName(PathKey(path))
            End Get
        End Property

        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return New WorkspaceNameClass With {.PathName = path, .WorkspaceFactoryProgID = FactoryProgID}
            End Get
        End Property
#End Region
    End Class

    Public Class CodedValueDomain
        Implements ICodedValueDomain
        Private ReadOnly domainName As String
        Friend ReadOnly Codes As New List(Of Object)
        Friend ReadOnly Names As New List(Of String)

        Public Sub New(ByVal name As String)
            domainName = name
        End Sub

        Public ReadOnly Property Name As String Implements IDomain.Name
            Get
                Return domainName
            End Get
        End Property

        Public ReadOnly Property CodeCount As Integer Implements ICodedValueDomain.CodeCount
            Get
                Return Codes.Count
            End Get
        End Property

        Public ReadOnly Property CodeName(ByVal index As Integer) As String Implements ICodedValueDomain.Name
            Get
                Return Names(index)
            End Get
        End Property

        Public ReadOnly Property Value(ByVal index As Integer) As Object Implements ICodedValueDomain.Value
            Get
                Return Codes(index)
            End Get
        End Property
    End Class

    Public Class MemoryField
        Implements IField

        Public Sub New(ByVal name As String, ByVal type As esriFieldType, ByVal length As Integer)
            Me.Name = name
            Me.Type = type
            Me.Length = length
        End Sub

        Public ReadOnly Property Name As String Implements IField.Name
        Public ReadOnly Property Type As esriFieldType Implements IField.Type
        Public ReadOnly Property Length As Integer Implements IField.Length

        Friend Function ColumnType() As System.Type
            Select Case Type
                Case esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeInteger : Return GetType(Integer)
                Case esriFieldType.esriFieldTypeSmallInteger : Return GetType(Short)
                Case esriFieldType.esriFieldTypeSingle : Return GetType(Single)
                Case esriFieldType.esriFieldTypeDouble : Return GetType(Double)
                Case esriFieldType.esriFieldTypeDate : Return GetType(Date)
                Case esriFieldType.esriFieldTypeGeometry : Return GetType(Object)
                Case Else : Return GetType(String)
            End Select
        End Function
    End Class

    Public Class MemoryFields
        Implements IFields
        Friend ReadOnly List As New List(Of MemoryField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return List.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return List(index)
            End Get
        End Property

        ''' <summary>Index of the field (case ignored), -1 when there is none.</summary>
        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return List.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>
    ''' A feature class held in memory. Field 0 is the object ID, field 1 the shape. Stand-in API: Table (the
    ''' rows), SpatialReference, Name, Workspace.
    ''' </summary>
    Public Class MemoryFeatureClass
        Implements IFeatureClass, ITable, IDataset

        Private ReadOnly ws As MemoryWorkspace
        Private ReadOnly fieldList As New MemoryFields
        Private nextOid As Integer
        Private shapeKind As esriGeometryType
        Private sr As ISpatialReference
        Private className As String

        Public Sub New(ByVal ws As MemoryWorkspace, ByVal name As String, ByVal shapeType As esriGeometryType, ByVal sr As ISpatialReference,
                       ByVal oidFieldName As String, ByVal firstOid As Integer, ByVal fields As IEnumerable(Of MemoryField))
            Me.ws = ws
            className = name
            shapeKind = shapeType
            Me.sr = sr
            nextOid = firstOid
            fieldList.List.Add(New MemoryField(oidFieldName, esriFieldType.esriFieldTypeOID, 4))
            fieldList.List.Add(New MemoryField("Shape", esriFieldType.esriFieldTypeGeometry, 0))
            fieldList.List.AddRange(fields)
            Dim t As New DataTable(name)
            For Each f In fieldList.List
                t.Columns.Add(f.Name, f.ColumnType())
            Next
            ReplaceTable(t)
        End Sub

        ''' <summary>The rows: column 0 the object ID, column 1 the NetTopologySuite geometry, then the attributes.</summary>
        Public ReadOnly Property Table As DataTable

        Friend Sub ReplaceTable(ByVal t As DataTable)
            ' With CaseSensitive set, text comparisons in where clauses are case-sensitive. A
            ' personal (Access) geodatabase ignores case in its queries.
            t.CaseSensitive = True
            t.PrimaryKey = New DataColumn() {t.Columns(0)}
            _Table = t
            For Each r As DataRow In t.Rows
                nextOid = Math.Max(nextOid, CInt(r(0)) + 1)
            Next
        End Sub

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return className
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference
            Get
                Return sr
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return ws
            End Get
        End Property

        Friend ReadOnly Property MemoryFields As MemoryFields
            Get
                Return fieldList
            End Get
        End Property

        ''' <summary>Adds a row with the next object ID and no shape; Store fills it.</summary>
        Friend Function AddRow(ByVal shape As NtsGeometry, ByVal values As IDictionary(Of String, Object)) As DataRow
            Dim r = Table.NewRow()
            r(0) = nextOid
            nextOid += 1
            r(1) = If(shape, CObj(DBNull.Value))
            If values IsNot Nothing Then
                For Each kv In values
                    Dim i = fieldList.FindField(kv.Key)
                    If i > 1 Then r(i) = If(kv.Value, DBNull.Value)
                Next
            End If
            Table.Rows.Add(r)
            Return r
        End Function

#Region "IDataset"
        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return className
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Dim wsName = CType(ws.FullName, IWorkspaceName)
                Return New FeatureClassNameClass With {.Name = className, .WorkspaceName = wsName, .ShapeType = shapeKind, .Target = Me}
            End Get
        End Property
#End Region

#Region "IFeatureClass"
        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return fieldList
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IClass.FindField
            Return fieldList.FindField(name)
        End Function

        Public ReadOnly Property AliasName As String Implements IObjectClass.AliasName
            Get
                Return className
            End Get
        End Property

        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return shapeKind
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return "Shape"
            End Get
        End Property

        Public ReadOnly Property FeatureType As esriFeatureType Implements IFeatureClass.FeatureType
            Get
                Return esriFeatureType.esriFTSimple
            End Get
        End Property

        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' Only the fields the filter asks for are fetched: without the shape field the features come without shape.
            Dim fields = If(filter Is Nothing, "*", filter.SubFields)
            Dim withShape = String.IsNullOrWhiteSpace(fields) OrElse fields.Split(","c).Any(Function(f) f.Trim() = "*" OrElse String.Equals(f.Trim(), ShapeFieldName, StringComparison.OrdinalIgnoreCase))
            ' recycling is ignored: each NextFeature gives a new MemoryFeature, whereas ArcObjects
            ' with recycling True reuses one feature object. SubFields only decides whether the
            ' shape is kept; every attribute value is copied whichever fields are listed.
            Return New FeatureCursor(Matching(filter).Select(Function(r) CType(New MemoryFeature(Me, r, withShape), IFeature)))
        End Function

        Public Function [Select](ByVal filter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet Implements IFeatureClass.Select
            ' selType and selectionContainer are ignored, so every set is a plain list of object
            ' IDs whatever selection type was asked for. OnlyOne keeps the lowest matching ID,
            ' because Matching sorts by object ID.
            Dim s As New SelectionSet(Me)
            If selOption = esriSelectionOption.esriSelectionOptionEmpty Then Return s
            For Each r In Matching(filter)
                s.Add(CInt(r(0)))
                If selOption = esriSelectionOption.esriSelectionOptionOnlyOne Then Exit For
            Next
            Return s
        End Function

        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return Matching(filter).Count
        End Function

        Public Function GetFeature(ByVal id As Integer) As IFeature Implements IFeatureClass.GetFeature
            Dim r = Table.Rows.Find(id)
            If r Is Nothing Then Throw New COMException("A feature with the object ID " & id & " does not exist in " & className)
            Return New MemoryFeature(Me, r)
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Dim r = AddRow(Nothing, Nothing)
            Return New MemoryFeature(Me, r)
        End Function
#End Region

#Region "Filtering and storing"
        ''' <summary>The rows passing the filter's where clause and spatial relation, by object ID.</summary>
        Friend Function Matching(ByVal filter As IQueryFilter) As List(Of DataRow)
            Dim rows As DataRow()
            If filter Is Nothing OrElse String.IsNullOrWhiteSpace(filter.WhereClause) Then
                rows = Table.Select("", "[" & Table.Columns(0).ColumnName & "] ASC")
            Else
                ' Only double-quoted names are rewritten, to brackets: "NAME" = 'A' becomes [NAME]
                ' = 'A'. The rest is evaluated by DataTable.Select in ADO.NET expression syntax,
                ' not in the data source's SQL. SQL functions that this syntax lacks therefore
                ' throw here instead of running.
                Dim where = Regex.Replace(filter.WhereClause, """([^""]+)""", "[$1]")
                rows = Table.Select(where, "[" & Table.Columns(0).ColumnName & "] ASC")
            End If
            Dim sf = TryCast(filter, ISpatialFilter)
            If sf Is Nothing OrElse sf.Geometry Is Nothing Then Return rows.ToList()
            Dim q = ToClassGeometry(sf.Geometry)
            Dim rel = sf.SpatialRel
            Return rows.Where(Function(r) Not IsDBNull(r(1)) AndAlso Relates(rel, q, CType(r(1), NtsGeometry))).ToList()
        End Function

        Private Shared Function Relates(ByVal rel As esriSpatialRelEnum, ByVal q As NtsGeometry, ByVal g As NtsGeometry) As Boolean
            Select Case rel
                Case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects, esriSpatialRelEnum.esriSpatialRelIndexIntersects
                    Return q.EnvelopeInternal.Intersects(g.EnvelopeInternal)
                Case esriSpatialRelEnum.esriSpatialRelTouches : Return q.Touches(g)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps : Return q.Overlaps(g)
                Case esriSpatialRelEnum.esriSpatialRelCrosses : Return q.Crosses(g)
                Case esriSpatialRelEnum.esriSpatialRelWithin : Return q.Within(g)
                Case esriSpatialRelEnum.esriSpatialRelContains : Return q.Contains(g)
                Case Else : Return q.Intersects(g)
            End Select
        End Function

        ''' <summary>A copy of g in this class's coordinates (projected when both references are known and differ).</summary>
        Friend Function ToClassGeometry(ByVal g As IGeometry) As NtsGeometry
            If g Is Nothing Then Return Nothing
            Dim n = GeometryBridge.ToNts(g).Copy()
            If sr IsNot Nothing AndAlso g.SpatialReference IsNot Nothing AndAlso GeometryBridge.WktOf(g.SpatialReference) <> GeometryBridge.WktOf(sr) Then
                Dim c = GeometryBridge.FromNts(n, g.SpatialReference)
                c.Project(sr)
                n = GeometryBridge.ToNts(c).Copy()
            End If
            Return n
        End Function

        Friend Function ToFeatureGeometry(ByVal n As NtsGeometry) As IGeometry
            If n Is Nothing Then Return Nothing
            Return GeometryBridge.FromNts(n.Copy(), sr)
        End Function

        Friend Sub StoreRow(ByVal values() As Object)
            Dim r = Table.Rows.Find(values(0))
            If r Is Nothing Then Throw New COMException("The feature " & values(0).ToString() & " was deleted.")
            For i = 1 To values.Length - 1
                r(i) = values(i)
            Next
            ws.Changed(Me)
        End Sub

        Friend Sub DeleteRow(ByVal oid As Integer)
            Dim r = Table.Rows.Find(oid)
            If r Is Nothing Then Return
            Table.Rows.Remove(r)
            ws.Changed(Me)
        End Sub
#End Region
    End Class

    ''' <summary>A feature read from a MemoryFeatureClass: a copy of its row until Store writes it back.</summary>
    Public Class MemoryFeature
        Implements IFeature

        Private ReadOnly fc As MemoryFeatureClass
        Private ReadOnly values() As Object
        Private geom As IGeometry
        Private geomRead As Boolean

        Friend Sub New(ByVal fc As MemoryFeatureClass, ByVal row As DataRow, Optional ByVal withShape As Boolean = True)
            Me.fc = fc
            values = row.ItemArray
            If Not withShape Then values(1) = DBNull.Value
        End Sub

        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return CInt(values(0))
            End Get
        End Property

        Public Property Shape As IGeometry Implements IFeature.Shape
            Get
                If Not geomRead Then
                    geom = If(IsDBNull(values(1)), Nothing, fc.ToFeatureGeometry(CType(values(1), NtsGeometry)))
                    geomRead = True
                End If
                Return geom
            End Get
            Set(ByVal value As IGeometry)
                geom = value
                geomRead = True
            End Set
        End Property

        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Dim g = Shape
                If g Is Nothing Then Return Nothing
                Return GeometryBridge.FromNts(GeometryBridge.ToNts(g).Copy(), g.SpatialReference)
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IFeature.Extent
            Get
                Dim g = Shape
                Return If(g Is Nothing, Nothing, g.Envelope)
            End Get
        End Property

        Public ReadOnly Property Fields As IFields Implements IRow.Fields
            Get
                Return fc.Fields
            End Get
        End Property

        Public ReadOnly Property Table As ITable Implements IRow.Table
            Get
                Return fc
            End Get
        End Property

        Public ReadOnly Property [Class] As IObjectClass Implements IObject.Class
            Get
                Return fc
            End Get
        End Property

        ''' <summary>Field values; null is DBNull. Index 1 is the shape.</summary>
        Public Property Value(ByVal index As Integer) As Object Implements IRow.Value
            Get
                If index = 1 Then Return Shape
                Return values(index)
            End Get
            Set(ByVal v As Object)
                If index = 1 Then
                    Shape = CType(v, IGeometry)
                    Return
                End If
                If index = 0 Then Throw New COMException("The object ID field cannot be edited.")
                Dim f = fc.MemoryFields.List(index)
                If v Is Nothing OrElse IsDBNull(v) Then
                    values(index) = DBNull.Value
                ElseIf f.Type = esriFieldType.esriFieldTypeString Then
                    Dim s = Convert.ToString(v, CultureInfo.CurrentCulture)
                    If f.Length > 0 AndAlso s.Length > f.Length Then Throw New COMException("The value is too long for the field " & f.Name & ".")
                    values(index) = s
                Else
                    values(index) = Convert.ChangeType(v, f.ColumnType(), CultureInfo.CurrentCulture)
                End If
            End Set
        End Property

        Public Sub Store() Implements IRow.Store
            If geomRead Then values(1) = If(geom Is Nothing, CObj(DBNull.Value), fc.ToClassGeometry(geom))
            fc.StoreRow(values)
        End Sub

        Public Sub Delete() Implements IRow.Delete
            fc.DeleteRow(OID)
        End Sub
    End Class

End Namespace
