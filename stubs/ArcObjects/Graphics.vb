' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Graphics: elements (marker, line, text) held in a map's basic graphics layer; the map, page layout and
' document co-class names; the map copy. Nothing is drawn: a view counts its redraws.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.Geometries.Utilities

Namespace ESRI.ArcGIS.Carto

    Public Delegate Sub IActiveViewEvents_SelectionChangedEventHandler()
    Public Delegate Sub IActiveViewEvents_FocusMapChangedEventHandler()

    Public Interface IElement
        Property Geometry As IGeometry
    End Interface

    Public Interface IMarkerElement
        Property Symbol As IMarkerSymbol
    End Interface

    Public Interface ILineElement
        Property Symbol As ILineSymbol
    End Interface

    Public Interface ITextElement
        Property Text As String
        Property Symbol As ITextSymbol
    End Interface

    Public Interface IGraphicsLayer
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(element As IElement, zorder As Integer)
        Sub DeleteElement(element As IElement)
        Sub UpdateElement(element As IElement)
    End Interface

    Public Interface IGraphicsContainerSelect
        Sub UnselectAllElements()
    End Interface

    Public Interface IPageLayout
    End Interface

    ' An element keeps a copy of the geometry it is given; it must have one.
    Public MustInherit Class ElementBase
        Implements IElement
        Private m_geometry As IGeometry
        Public Property Geometry As IGeometry Implements IElement.Geometry
            Get
                Return m_geometry
            End Get
            Set(value As IGeometry)
                If value Is Nothing Then Throw New ArgumentNullException("Geometry", "An element needs a geometry.")
                m_geometry = GeometryBridge.FromNts(GeometryBridge.ToNts(value), value.SpatialReference)
            End Set
        End Property
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D6C01"), CoClass(GetType(MarkerElementClass))>
    Public Interface MarkerElement
        Inherits IMarkerElement
    End Interface

    Public Class MarkerElementClass
        Inherits ElementBase
        Implements MarkerElement
        Public Property Symbol As IMarkerSymbol = New SimpleMarkerSymbolClass() Implements IMarkerElement.Symbol
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D6C02"), CoClass(GetType(LineElementClass))>
    Public Interface LineElement
        Inherits ILineElement
    End Interface

    Public Class LineElementClass
        Inherits ElementBase
        Implements LineElement
        Public Property Symbol As ILineSymbol = New SimpleLineSymbolClass() Implements ILineElement.Symbol
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D6C03"), CoClass(GetType(TextElementClass))>
    Public Interface TextElement
        Inherits ITextElement
    End Interface

    Public Class TextElementClass
        Inherits ElementBase
        Implements TextElement, ITransform2D
        Public Property Text As String = "" Implements ITextElement.Text
        Public Property Symbol As ITextSymbol = New TextSymbolClass() Implements ITextElement.Symbol
        ' Degrees counter-clockwise, from the rotations applied.
        Public Property Angle As Double

        Public Sub Rotate(origin As IPoint, rotationAngle As Double) Implements ITransform2D.Rotate
            Dim g = GeometryBridge.ToNts(Geometry)
            Geometry = GeometryBridge.FromNts(AffineTransformation.RotationInstance(rotationAngle, origin.X, origin.Y).Transform(g), Geometry.SpatialReference)
            Angle = (Angle + rotationAngle * 180 / Math.PI) Mod 360
        End Sub
    End Class

    ' The graphics layer of a map: its elements, first added last.
    Public Class GraphicsLayerClass
        Implements IGraphicsLayer, IGraphicsContainer, IGraphicsContainerSelect
        Public ReadOnly Elements As New List(Of IElement)
        Public Sub AddElement(element As IElement, zorder As Integer) Implements IGraphicsContainer.AddElement
            Elements.Add(element)
        End Sub
        Public Sub DeleteElement(element As IElement) Implements IGraphicsContainer.DeleteElement
            Elements.Remove(element)
        End Sub
        Public Sub UpdateElement(element As IElement) Implements IGraphicsContainer.UpdateElement
            If Not Elements.Contains(element) Then Throw New ArgumentException("The element is not in the container.")
        End Sub
        ''' <summary>
        ''' This does nothing here because the stub keeps no selection, whereas in ArcObjects it
        ''' clears the container's selected elements.
        ''' </summary>
        Public Sub UnselectAllElements() Implements IGraphicsContainerSelect.UnselectAllElements
        End Sub
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D6C04"), CoClass(GetType(MapClass))>
    Public Interface Map
        Inherits IMap, IActiveView
    End Interface

    Partial Public Class MapClass
        Implements Map
        Private ReadOnly m_graphics As New GraphicsLayerClass()
        ' How many times the view was redrawn (Refresh or PartialRefresh).
        Public Refreshes As Integer

        Public ReadOnly Property BasicGraphicsLayer As IGraphicsLayer Implements IMap.BasicGraphicsLayer
            Get
                Return m_graphics
            End Get
        End Property
        Public ReadOnly Property GraphicsContainer As IGraphicsContainer Implements IActiveView.GraphicsContainer
            Get
                Return m_graphics
            End Get
        End Property

        ' A new map with the same layers, spatial reference, extent and graphics.
        Public Function Copy() As MapClass
            Dim c As New MapClass() With {.Name = Name, .SpatialReference = SpatialReference}
            c.LayerList.AddRange(LayerList)
            c.Extent = Extent
            c.m_graphics.Elements.AddRange(m_graphics.Elements)
            Return c
        End Function
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D6C05"), CoClass(GetType(PageLayoutClass))>
    Public Interface PageLayout
        Inherits IPageLayout
    End Interface

    Public Class PageLayoutClass
        Implements PageLayout
    End Class

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D6C06")>
    Public Interface MxDocument
        Inherits IMxDocument
    End Interface

End Namespace

Namespace ArcMapStandIn

    Partial Public Class MxDocument
        Implements ESRI.ArcGIS.ArcMapUI.MxDocument
        Private ReadOnly m_layout As New PageLayoutClass()
        Public ReadOnly Property PageLayout As IPageLayout Implements IMxDocument.PageLayout
            Get
                Return m_layout
            End Get
        End Property
    End Class

End Namespace
