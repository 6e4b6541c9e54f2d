' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Data access: the interfaces and enumerations the parts call, query and spatial filters, names, selection
' sets, feature enumerations and the topology cache. The in-memory data itself is in GeodatabaseMemory.vb.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

#Region "Enumerations"
    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelUndefined = 0
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelIndexIntersects = 3
        esriSpatialRelTouches = 4
        esriSpatialRelOverlaps = 5
        esriSpatialRelCrosses = 6
        esriSpatialRelWithin = 7
        esriSpatialRelContains = 8
    End Enum

    Public Enum esriSelectionType
        esriSelectionTypeIDSet = 1
        esriSelectionTypeSnapshot = 2
        esriSelectionTypeHybrid = 3
    End Enum

    Public Enum esriSelectionOption
        esriSelectionOptionNormal = 1
        esriSelectionOptionOnlyOne = 2
        esriSelectionOptionEmpty = 3
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum
#End Region

#Region "Workspaces and datasets"
    Public Interface IWorkspace
        ReadOnly Property PathName As String
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
        Function IsWorkspace(ByVal fileName As String) As Boolean
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StopEditing(ByVal saveEdits As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Function IsBeingEdited() As Boolean
    End Interface

    Public Interface IWorkspaceDomains
        Function DomainByName(ByVal domainName As String) As IDomain
    End Interface

    Public Interface IDomain
        ReadOnly Property Name As String
    End Interface

    Public Interface ICodedValueDomain
        Inherits IDomain
        ReadOnly Property CodeCount As Integer
        Overloads ReadOnly Property Name(ByVal index As Integer) As String
        ReadOnly Property Value(ByVal index As Integer) As Object
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property BrowseName As String
        ReadOnly Property Workspace As IWorkspace
        ReadOnly Property FullName As IName
    End Interface
#End Region

#Region "Names"
    Public Interface IWorkspaceName
        Property PathName As String
        Property WorkspaceFactoryProgID As String
    End Interface

    Public Interface IDatasetName
        Property Name As String
        Property WorkspaceName As IWorkspaceName
    End Interface

    Public Interface IFeatureClassName
        Property FeatureType As esriFeatureType
        Property ShapeType As esriGeometryType
        Property ShapeFieldName As String
    End Interface

    ''' <summary>A workspace by path and factory: Open gives the shapefile workspace over the folder, or the
    ''' in-memory workspace registered under the path.</summary>
    Public Class WorkspaceNameClass
        Implements IWorkspaceName, IName
        Public Property PathName As String = "" Implements IWorkspaceName.PathName
        Public Property WorkspaceFactoryProgID As String = "" Implements IWorkspaceName.WorkspaceFactoryProgID

        Public Function Open() As Object Implements IName.Open
            ' A ProgID containing "shapefile" opens the folder through the shapefile factory. Any
            ' other ProgID, whatever factory it names, is looked up among the registered in-memory
            ' workspaces and throws COMException when none is registered under the path.
            ' ArcObjects instead opens the data on disk through the named factory.
            If WorkspaceFactoryProgID.IndexOf("shapefile", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Return New DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(PathName, 0)
            End If
            Dim ws = MemoryWorkspace.Lookup(PathName)
            If ws Is Nothing Then Throw New COMException("No workspace at " & PathName)
            Return ws
        End Function
    End Class

    ''' <summary>A feature class by name inside a workspace name. A name taken from a class (IDataset.FullName)
    ''' opens that same class.</summary>
    Public Class FeatureClassNameClass
        Implements IFeatureClassName, IDatasetName, IName
        Friend Target As IFeatureClass
        Public Property Name As String = "" Implements IDatasetName.Name
        Public Property WorkspaceName As IWorkspaceName Implements IDatasetName.WorkspaceName
        Public Property FeatureType As esriFeatureType = esriFeatureType.esriFTSimple Implements IFeatureClassName.FeatureType
        Public Property ShapeType As esriGeometryType Implements IFeatureClassName.ShapeType
        Public Property ShapeFieldName As String = "Shape" Implements IFeatureClassName.ShapeFieldName

        Public Function Open() As Object Implements IName.Open
            If Target IsNot Nothing Then Return Target
            Dim ws = CType(CType(WorkspaceName, IName).Open(), IFeatureWorkspace)
            Return ws.OpenFeatureClass(Name)
        End Function
    End Class
#End Region

#Region "Tables, rows, features"
    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Length As Integer
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IClass
        ReadOnly Property Fields As IFields
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface ITable
        Inherits IClass
    End Interface

    Public Interface IObjectClass
        Inherits IClass
        ReadOnly Property AliasName As String
    End Interface

    Public Interface IFeatureClass
        Inherits IObjectClass
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property FeatureType As esriFeatureType
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        Function [Select](ByVal filter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet
        Function FeatureCount(ByVal filter As IQueryFilter) As Integer
        Function GetFeature(ByVal id As Integer) As IFeature
        Function CreateFeature() As IFeature
    End Interface

    Public Interface IRow
        ReadOnly Property OID As Integer
        ReadOnly Property Fields As IFields
        ReadOnly Property Table As ITable
        Property Value(ByVal index As Integer) As Object
        Sub Store()
        Sub Delete()
    End Interface

    Public Interface IObject
        Inherits IRow
        ReadOnly Property [Class] As IObjectClass
    End Interface

    Public Interface IFeature
        Inherits IObject
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
        ReadOnly Property Extent As IEnvelope
    End Interface

    Public Interface ICursor
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Public Interface IEnumIDs
        Function [Next]() As Integer
        Sub Reset()
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        ReadOnly Property IDs As IEnumIDs
        Sub Add(ByVal OID As Integer)
        Sub Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor)
    End Interface

    Public Interface IEnumFeature
        Function [Next]() As IFeature
        Sub Reset()
    End Interface

    Public Interface IEnumFeatureSetup
        Property AllFields As Boolean
    End Interface
#End Region

#Region "Filters"
    Public Interface IQueryFilter
        Property WhereClause As String
        Property SubFields As String
        Sub AddField(ByVal fieldName As String)
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
    End Interface

    <ComImport, Guid("8f1aa5df-06f9-4ee7-9ecb-d6c74222cfc3"), CoClass(GetType(QueryFilterClass))>
    Public Interface QueryFilter
        Inherits IQueryFilter
    End Interface

    <ComImport, Guid("0cfe1978-9e28-4602-8ed8-23fa116c65df"), CoClass(GetType(SpatialFilterClass))>
    Public Interface SpatialFilter
        Inherits ISpatialFilter
    End Interface

    Public Class QueryFilterClass
        Implements QueryFilter
        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause
        Public Property SubFields As String = "*" Implements IQueryFilter.SubFields

        Public Sub AddField(ByVal fieldName As String) Implements IQueryFilter.AddField
            If SubFields = "*" OrElse SubFields = "" Then SubFields = fieldName Else SubFields &= "," & fieldName
        End Sub
    End Class

    Public Class SpatialFilterClass
        Inherits QueryFilterClass
        Implements SpatialFilter
        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String = "Shape" Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISpatialFilter.SpatialRel
    End Class
#End Region

#Region "Selection sets and feature enumerations"
    ''' <summary>A set of object IDs of one feature class. Stand-in API: New SelectionSet(featureClass), Add, OIDs.</summary>
    Public Class SelectionSet
        Implements ISelectionSet
        Public ReadOnly FeatureClass As IFeatureClass
        Public ReadOnly OIDs As New List(Of Integer)

        Public Sub New(ByVal featureClass As IFeatureClass)
            Me.FeatureClass = featureClass
        End Sub

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return OIDs.Count
            End Get
        End Property

        Public ReadOnly Property IDs As IEnumIDs Implements ISelectionSet.IDs
            Get
                Return New EnumIDs(OIDs)
            End Get
        End Property

        Public Sub Add(ByVal OID As Integer) Implements ISelectionSet.Add
            If Not OIDs.Contains(OID) Then OIDs.Add(OID)
        End Sub

        ''' <summary>The features of the set that pass the filter (Nothing: all), in set order.</summary>
        Public Sub Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            Dim passing As New HashSet(Of Integer)
            Dim c = FeatureClass.Search(filter, False)
            Dim f = c.NextFeature()
            While f IsNot Nothing
                passing.Add(f.OID)
                f = c.NextFeature()
            End While
            Dim found As New List(Of IFeature)
            For Each id In OIDs
                If passing.Contains(id) Then found.Add(FeatureClass.GetFeature(id))
            Next
            cursor = New FeatureCursor(found)
        End Sub
    End Class

    Public Class EnumIDs
        Implements IEnumIDs
        Private ReadOnly ids As List(Of Integer)
        Private pos As Integer

        Public Sub New(ByVal ids As IEnumerable(Of Integer))
            Me.ids = New List(Of Integer)(ids)
        End Sub

        Public Function [Next]() As Integer Implements IEnumIDs.Next
            If pos >= ids.Count Then Return -1
            pos += 1
            Return ids(pos - 1)
        End Function

        Public Sub Reset() Implements IEnumIDs.Reset
            pos = 0
        End Sub
    End Class

    ''' <summary>A cursor over features already found.</summary>
    Public Class FeatureCursor
        Implements IFeatureCursor, ICursor
        Private ReadOnly items As List(Of IFeature)
        Private pos As Integer

        Public Sub New(ByVal features As IEnumerable(Of IFeature))
            items = New List(Of IFeature)(features)
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If pos >= items.Count Then Return Nothing
            pos += 1
            Return items(pos - 1)
        End Function
    End Class

    ''' <summary>An enumeration of features (a map's or the editor's selection). Stand-in API: New EnumFeature(features).</summary>
    Public Class EnumFeature
        Implements IEnumFeature, IEnumFeatureSetup
        Private ReadOnly items As List(Of IFeature)
        Private pos As Integer

        Public Sub New(ByVal features As IEnumerable(Of IFeature))
            items = New List(Of IFeature)(features)
        End Sub

        ''' <summary>
        ''' AllFields is only stored and changes nothing, because the features were fixed when the
        ''' enumeration was built. In ArcObjects, setting it to True makes the enumerated features
        ''' carry all their fields.
        ''' </summary>
        Public Property AllFields As Boolean Implements IEnumFeatureSetup.AllFields

        Public Function [Next]() As IFeature Implements IEnumFeature.Next
            If pos >= items.Count Then Return Nothing
            pos += 1
            Return items(pos - 1)
        End Function

        Public Sub Reset() Implements IEnumFeature.Reset
            pos = 0
        End Sub
    End Class
#End Region

#Region "Topology"
    Public Interface IEnumTopologyEdge
        ReadOnly Property Count As Integer
    End Interface

    Public Interface ITopologyGraph
        ReadOnly Property EdgeSelection As IEnumTopologyEdge
    End Interface

    Public Interface ITopology
        ReadOnly Property Cache As ITopologyGraph
    End Interface

    ''' <summary>A topology whose cache holds the selected edges. Stand-in API: SelectedEdges (the edges' shapes).</summary>
    Public Class TopologyCache
        Implements ITopology, ITopologyGraph, IEnumTopologyEdge
        ''' <summary>
        ''' This cache needs no building and has no edges of its own: EdgeSelection just counts the
        ''' shapes put into SelectedEdges. An ArcObjects topology graph must be built from the
        ''' topology's features before it holds any edges.
        ''' </summary>
        Public ReadOnly SelectedEdges As New List(Of IGeometry)

        Public ReadOnly Property Cache As ITopologyGraph Implements ITopology.Cache
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property EdgeSelection As IEnumTopologyEdge Implements ITopologyGraph.EdgeSelection
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements IEnumTopologyEdge.Count
            Get
                Return SelectedEdges.Count
            End Get
        End Property
    End Class
#End Region

End Namespace
