' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
        esriSelectionResultAdd = 1
        esriSelectionResultSubtract = 2
        esriSelectionResultAnd = 3
        esriSelectionResultXOR = 4
    End Enum

    Public Enum esriViewDrawPhase
        esriViewNone = 0
        esriViewBackground = 1
        esriViewGeography = 2
        esriViewGeoSelection = 4
        esriViewGraphics = 8
        esriViewGraphicSelection = 16
        esriViewForeground = 32
    End Enum

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
        ReadOnly Property AreaOfInterest As IEnvelope
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Property Selectable As Boolean
    End Interface

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        ReadOnly Property DisplayFeatureClass As IFeatureClass
        Property Renderer As IFeatureRenderer
    End Interface

    Public Interface IRasterLayer
        Inherits ILayer
        ReadOnly Property FilePath As String
        ReadOnly Property Raster As IRaster
        Sub CreateFromFilePath(path As String)
    End Interface

    Public Interface IIdentify
        Function Identify(geom As IGeometry) As IArray
    End Interface

    Public Interface IRasterIdentifyObj
        ReadOnly Property Name As String
    End Interface

    Public Interface IFeatureSelection
        Property SelectionSet As ISelectionSet
        Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean)
        Sub Add(feature As IFeature)
        Sub Clear()
        Sub SelectionChanged()
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
        Sub Reset()
    End Interface

    Public Interface IMap
        Inherits IBasicMap
        Property Name As String
        ReadOnly Property Layer(index As Integer) As ILayer
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer
        Sub AddLayer(layer As ILayer)
        Sub ClearSelection()
        ReadOnly Property SelectionCount As Integer
        ReadOnly Property FeatureSelection As Object
        Sub SelectByShape(shape As IGeometry, env As Object, justOne As Boolean)
        Property MapScale As Double
        Property SpatialReference As ISpatialReference
        ReadOnly Property MapUnits As esriUnits
        ReadOnly Property BasicGraphicsLayer As IGraphicsLayer
    End Interface

    Public Interface IActiveView
        Property Extent As IEnvelope
        ReadOnly Property FullExtent As IEnvelope
        ReadOnly Property ScreenDisplay As IScreenDisplay
        ReadOnly Property FocusMap As IMap
        Sub Refresh()
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope)
        ReadOnly Property GraphicsContainer As IGraphicsContainer
    End Interface

    Friend Class LayerEnum
        Implements IEnumLayer
        Private ReadOnly m_layers As List(Of ILayer)
        Private m_pos As Integer
        Public Sub New(layers As List(Of ILayer))
            m_layers = layers
        End Sub
        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_pos >= m_layers.Count Then Return Nothing
            m_pos += 1
            Return m_layers(m_pos - 1)
        End Function
        Public Sub Reset() Implements IEnumLayer.Reset
            m_pos = 0
        End Sub
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0C01"), CoClass(GetType(FeatureLayerClass))>
    Public Interface FeatureLayer
        Inherits IGeoFeatureLayer
    End Interface

    Public Class FeatureLayerClass
        Inherits LayerExtensionsBase
        Implements FeatureLayer, IFeatureSelection, IFeatureLayerDefinition, ITable
        Private m_class As IFeatureClass
        Private m_selection As New SelectionSet(Nothing)

        ' Object IDs of the selected features, in selection order.
        Public ReadOnly Property SelectedIds As List(Of Integer)
            Get
                Return m_selection.OIDs
            End Get
        End Property
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable

        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_class
            End Get
            Set(value As IFeatureClass)
                m_class = value
                m_selection = New SelectionSet(value)
                If String.IsNullOrEmpty(Name) AndAlso value IsNot Nothing Then Name = CType(value, IDataset).Name
            End Set
        End Property
        Public ReadOnly Property DisplayFeatureClass As IFeatureClass Implements IGeoFeatureLayer.DisplayFeatureClass
            Get
                Return m_class
            End Get
        End Property

        ' The extent of the layer's features.
        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Dim env As IEnvelope = New EnvelopeClass()
                env.SetEmpty()
                Dim cur = m_class.Search(Nothing, False)
                Dim f = cur.NextFeature()
                While f IsNot Nothing
                    If f.Shape IsNot Nothing AndAlso Not f.Shape.IsEmpty Then
                        env.Union(f.Shape.Envelope)
                        env.SpatialReference = f.Shape.SpatialReference
                    End If
                    f = cur.NextFeature()
                End While
                Return env
            End Get
        End Property

        Public Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                Return m_selection
            End Get
            Set(value As ISelectionSet)
                m_selection = New SelectionSet(m_class)
                Dim ids = value.IDs
                Dim i = ids.Next()
                While i <> -1
                    m_selection.Add(i)
                    i = ids.Next()
                End While
            End Set
        End Property

        Public Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            Dim found As New List(Of Integer)
            Dim cur = m_class.Search(filter, False)
            Dim f = cur.NextFeature()
            While f IsNot Nothing
                found.Add(f.OID)
                If justOne Then Exit While
                f = cur.NextFeature()
            End While
            Select Case method
                Case esriSelectionResultEnum.esriSelectionResultNew
                    SelectedIds.Clear()
                    SelectedIds.AddRange(found)
                Case esriSelectionResultEnum.esriSelectionResultAdd
                    SelectedIds.AddRange(found.Where(Function(i) Not SelectedIds.Contains(i)).ToList())
                Case esriSelectionResultEnum.esriSelectionResultSubtract
                    SelectedIds.RemoveAll(Function(i) found.Contains(i))
                Case esriSelectionResultEnum.esriSelectionResultAnd
                    SelectedIds.RemoveAll(Function(i) Not found.Contains(i))
                Case esriSelectionResultEnum.esriSelectionResultXOR
                    For Each i In found
                        If Not SelectedIds.Remove(i) Then SelectedIds.Add(i)
                    Next
            End Select
            MapClass.RaiseSelectionChanged()
        End Sub

        Public Sub Add(feature As IFeature) Implements IFeatureSelection.Add
            If Not SelectedIds.Contains(feature.OID) Then SelectedIds.Add(feature.OID)
        End Sub

        Public Sub Clear() Implements IFeatureSelection.Clear
            SelectedIds.Clear()
        End Sub

        Public Sub SelectionChanged() Implements IFeatureSelection.SelectionChanged
            MapClass.RaiseSelectionChanged()
        End Sub

        Public Property Renderer As IFeatureRenderer = New SimpleRendererClass() Implements IGeoFeatureLayer.Renderer
        ''' <summary>
        ''' This stub stores the expression only. Search, selection and extent here never apply it,
        ''' while an ArcMap feature layer hides the features outside its definition query and does
        ''' not select them.
        ''' </summary>
        Public Property DefinitionExpression As String = "" Implements IFeatureLayerDefinition.DefinitionExpression

        ' The layer as a table: its feature class's fields.
        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return m_class.Fields
            End Get
        End Property
        Public Function FindField(name As String) As Integer Implements IClass.FindField
            Return m_class.FindField(name)
        End Function
    End Class

    ' The map and its view: layers, selection, and a visible extent on an 800 by 600 pixel display.
    Public Class MapClass
        Implements IMap, IActiveView
        Public Const ScreenWidth As Integer = 800
        Public Const ScreenHeight As Integer = 600
        Public ReadOnly LayerList As New List(Of ILayer)
        Private m_extent As IEnvelope
        Private ReadOnly m_display As ScreenDisplayClass
        ''' <summary>
        ''' The event is Shared, so a selection change in any layer of any map is raised once for
        ''' all listeners. ArcMap raises selection events separately for each view.
        ''' </summary>
        Public Shared Event SelectionChangedEvent()

        Public Sub New()
            m_display = New ScreenDisplayClass(Me)
        End Sub

        Friend Shared Sub RaiseSelectionChanged()
            RaiseEvent SelectionChangedEvent()
        End Sub

        Public Property Name As String = "Layers" Implements IMap.Name
        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements IMap.Layer
            Get
                Return LayerList(index)
            End Get
        End Property
        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return LayerList.Count
            End Get
        End Property

        ' A UID names the layer interface to keep: feature layers or raster layers.
        Public ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer Implements IMap.Layers
            Get
                ' Only the three GUIDs listed below filter the layers. Any other UID, or none,
                ' returns every layer. ArcMap returns only the layers that implement the interface
                ' the UID names.
                Dim kind As String = If(uid Is Nothing, "", CStr(uid.Value).ToUpperInvariant())
                Dim keep As New List(Of ILayer)
                ' Recursive: the layers inside group layers follow their group.
                Dim all = If(recursive, LayerList.SelectMany(Function(x) If(TypeOf x Is GroupLayerClass, {x}.Concat(CType(x, GroupLayerClass).LayerList), {x})), LayerList)
                For Each l In all
                    Select Case kind
                        Case "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}", "{40A9E885-5533-11D0-98BE-00805F7CED21}"
                            If TypeOf l Is IFeatureLayer Then keep.Add(l)
                        Case "{D02371C7-35F7-11D2-B1F2-00C04F8EDEFF}"
                            If TypeOf l Is IRasterLayer Then keep.Add(l)
                        Case Else
                            keep.Add(l)
                    End Select
                Next
                Return New LayerEnum(keep)
            End Get
        End Property

        Public Sub AddLayer(layer As ILayer) Implements IMap.AddLayer
            LayerList.Insert(0, layer)
            If m_extent Is Nothing OrElse m_extent.IsEmpty Then
                Dim aoi = layer.AreaOfInterest
                If aoi IsNot Nothing AndAlso Not aoi.IsEmpty Then
                    m_extent = aoi
                    If SpatialReference Is Nothing Then SpatialReference = aoi.SpatialReference
                End If
            End If
        End Sub

        Public ReadOnly Property FeatureLayers As List(Of FeatureLayerClass)
            Get
                Return LayerList.OfType(Of FeatureLayerClass)().ToList()
            End Get
        End Property

        Public Sub ClearSelection() Implements IMap.ClearSelection
            For Each l In FeatureLayers
                l.Clear()
            Next
            RaiseSelectionChanged()
        End Sub

        Public ReadOnly Property SelectionCount As Integer Implements IMap.SelectionCount
            Get
                Return FeatureLayers.Sum(Function(l) l.SelectedIds.Count)
            End Get
        End Property

        ' The selected features of every feature layer, as an IEnumFeature.
        Public ReadOnly Property FeatureSelection As Object Implements IMap.FeatureSelection
            Get
                Dim list As New List(Of IFeature)
                For Each l In FeatureLayers
                    For Each i In l.SelectedIds
                        list.Add(l.FeatureClass.GetFeature(i))
                    Next
                Next
                Return New EnumFeature(list)
            End Get
        End Property

        ''' <summary>
        ''' The env argument is ignored, and the features found are always added to the current
        ''' selection. ArcMap combines them as the selection environment says, and that environment
        ''' starts a new selection by default. Layers with Selectable off are skipped.
        ''' </summary>
        Public Sub SelectByShape(shape As IGeometry, env As Object, justOne As Boolean) Implements IMap.SelectByShape
            For Each l In FeatureLayers
                If Not l.Selectable Then Continue For
                Dim filter As ISpatialFilter = New SpatialFilterClass()
                filter.Geometry = shape
                filter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                l.SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultAdd, justOne)
            Next
        End Sub

        ' Metres across one pixel, at 96 pixels an inch; map units in degrees count 111,320 m a degree.
        Private ReadOnly Property MetresPerUnit As Double
            Get
                If SpatialReference IsNot Nothing AndAlso TypeOf SpatialReference Is IGeographicCoordinateSystem Then Return 111320.0
                Return 1.0
            End Get
        End Property

        Public Property MapScale As Double Implements IMap.MapScale
            Get
                ' Scale is taken from a fixed 800-pixel width at 96 pixels an inch, which is about
                ' 0.2117 m of screen, not from a real window. An extent 1000 m wide therefore
                ' gives 1000 / 0.2117, about 4724. Degrees use the flat 111,320 m a degree,
                ' whatever the latitude.
                Return Extent.Width * MetresPerUnit / (ScreenWidth / 96.0 * 0.0254)
            End Get
            Set(value As Double)
                Dim e = Extent
                Dim w = value * (ScreenWidth / 96.0 * 0.0254) / MetresPerUnit
                Dim h = w * e.Height / Math.Max(e.Width, Double.Epsilon)
                Dim cx = (e.XMin + e.XMax) / 2, cy = (e.YMin + e.YMax) / 2
                Dim n As IEnvelope = New EnvelopeClass()
                n.PutCoords(cx - w / 2, cy - h / 2, cx + w / 2, cy + h / 2)
                n.SpatialReference = e.SpatialReference
                m_extent = n
            End Set
        End Property

        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                If m_extent Is Nothing OrElse m_extent.IsEmpty Then
                    Dim e As IEnvelope = New EnvelopeClass()
                    e.PutCoords(0, 0, ScreenWidth, ScreenHeight)
                    Return e
                End If
                Dim copy As IEnvelope = New EnvelopeClass()
                copy.PutCoords(m_extent.XMin, m_extent.YMin, m_extent.XMax, m_extent.YMax)
                copy.SpatialReference = m_extent.SpatialReference
                Return copy
            End Get
            Set(value As IEnvelope)
                Dim copy As IEnvelope = New EnvelopeClass()
                copy.PutCoords(value.XMin, value.YMin, value.XMax, value.YMax)
                copy.SpatialReference = If(value.SpatialReference, SpatialReference)
                m_extent = copy
            End Set
        End Property

        Public ReadOnly Property FullExtent As IEnvelope Implements IActiveView.FullExtent
            Get
                Dim env As IEnvelope = New EnvelopeClass()
                env.SetEmpty()
                For Each l In LayerList
                    Dim a = l.AreaOfInterest
                    If a IsNot Nothing AndAlso Not a.IsEmpty Then env.Union(a)
                Next
                Return env
            End Get
        End Property

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_display
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' This stub redraws nothing. It only adds one to Refreshes, the same as PartialRefresh
        ''' below, where ArcMap would redraw the view or the given phase and area.
        ''' </summary>
        Public Sub Refresh() Implements IActiveView.Refresh
            Refreshes += 1
        End Sub

        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope) Implements IActiveView.PartialRefresh
            Refreshes += 1
        End Sub

        ' Degrees for a geographic coordinate system; metres or feet as the projected one's linear unit says.
        Public ReadOnly Property MapUnits As esriUnits Implements IMap.MapUnits
            Get
                If TypeOf SpatialReference Is IGeographicCoordinateSystem Then Return esriUnits.esriDecimalDegrees
                Dim p = TryCast(SpatialReference, ProjectedCoordinateSystemClass)
                If p Is Nothing OrElse p.Cs Is Nothing Then Return esriUnits.esriUnknownUnits
                Dim m = CType(p.Cs, ProjNet.CoordinateSystems.ProjectedCoordinateSystem).LinearUnit.MetersPerUnit
                If Math.Abs(m - 1) < 0.000001 Then Return esriUnits.esriMeters
                If Math.Abs(m - 0.3048) < 0.00001 Then Return esriUnits.esriFeet
                Return esriUnits.esriUnknownUnits
            End Get
        End Property
    End Class

End Namespace
