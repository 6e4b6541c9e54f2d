' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The display draws nothing: it holds the view's transformation between map units and the 800 by 600 pixel screen.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    ''' <summary>
    ''' Colors, line symbols, the screen display and the rubber line imitate the ArcObjects display
    ''' classes; ScreenDisplayClass is its own display transformation and reads and writes the
    ''' active view's Extent.
    ''' </summary>
    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
        esriSLSDash = 1
        esriSLSDot = 2
        esriSLSDashDot = 3
        esriSLSDashDotDot = 4
        esriSLSNull = 5
        esriSLSInsideFrame = 6
    End Enum

    Public Interface IColor
        Property RGB As Integer
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0D01"), CoClass(GetType(RgbColorClass))>
    Public Interface RgbColor
        Inherits IRgbColor
    End Interface

    Public Class RgbColorClass
        Implements RgbColor
        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue
        Public Property RGB As Integer Implements IColor.RGB
            Get
                Return Red Or (Green << 8) Or (Blue << 16)
            End Get
            Set(value As Integer)
                Red = value And 255 : Green = (value >> 8) And 255 : Blue = (value >> 16) And 255
            End Set
        End Property
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Width As Double
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
        Property Style As esriSimpleLineStyle
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0D02"), CoClass(GetType(SimpleLineSymbolClass))>
    Public Interface SimpleLineSymbol
        Inherits ISimpleLineSymbol
    End Interface

    Public Class SimpleLineSymbolClass
        Implements SimpleLineSymbol
        Public Property Color As IColor Implements ILineSymbol.Color
        Public Property Width As Double = 1 Implements ILineSymbol.Width
        Public Property Style As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
    End Class

    Public Interface IDisplayTransformation
        Property VisibleBounds As IEnvelope
        ReadOnly Property FittedBounds As IEnvelope
        Function ToMapPoint(x As Integer, y As Integer) As IPoint
        Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer)
    End Interface

    Public Interface IScreenDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
    End Interface

    Public Class ScreenDisplayClass
        Implements IScreenDisplay, IDisplayTransformation
        Private ReadOnly m_view As IActiveView
        Public Sub New(view As IActiveView)
            m_view = view
        End Sub
        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IScreenDisplay.DisplayTransformation
            Get
                Return Me
            End Get
        End Property
        Public Property VisibleBounds As IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Return m_view.Extent
            End Get
            Set(value As IEnvelope)
                m_view.Extent = value
            End Set
        End Property
        ''' <summary>
        ''' This returns the same extent as VisibleBounds, while ArcObjects widens the visible
        ''' bounds to fit the window's aspect ratio.
        ''' </summary>
        Public ReadOnly Property FittedBounds As IEnvelope Implements IDisplayTransformation.FittedBounds
            Get
                Return m_view.Extent
            End Get
        End Property
        Public Function ToMapPoint(x As Integer, y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim e = m_view.Extent
            Dim p As IPoint = New PointClass()
            p.PutCoords(e.XMin + x * e.Width / MapClass.ScreenWidth, e.YMax - y * e.Height / MapClass.ScreenHeight)
            p.SpatialReference = e.SpatialReference
            Return p
        End Function
        Public Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer) Implements IDisplayTransformation.FromMapPoint
            Dim e = m_view.Extent
            x = CInt(Math.Round((mapPoint.X - e.XMin) * MapClass.ScreenWidth / e.Width))
            y = CInt(Math.Round((e.YMax - mapPoint.Y) * MapClass.ScreenHeight / e.Height))
        End Sub
    End Class

    Public Interface IRubberBand
        Function TrackNew(display As IScreenDisplay, symbol As ISymbol) As IGeometry
    End Interface

    ' A user drags the rubber line: the host's `track` command gives the shape the next track returns.
    Public Class RubberLineClass
        Implements IRubberBand
        Public Shared NextTrack As IGeometry
        ''' <summary>
        ''' Returns whatever NextTrack holds once and then clears it, ignoring display and symbol,
        ''' where ArcObjects lets the user draw the line with the mouse.
        ''' </summary>
        Public Function TrackNew(display As IScreenDisplay, symbol As ISymbol) As IGeometry Implements IRubberBand.TrackNew
            Dim g = NextTrack
            NextTrack = Nothing
            Return g
        End Function
    End Class

End Namespace
