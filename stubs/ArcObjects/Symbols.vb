' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Marker, fill and text symbols, the line callout, the rubber envelope, and the OLE font they use: plain values.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
        esriSMSSquare = 1
        esriSMSCross = 2
        esriSMSX = 3
        esriSMSDiamond = 4
    End Enum

    ''' <summary>
    ''' Holds only the solid and null styles of the ArcObjects enum, with the same values; the
    ''' hatched styles are absent.
    ''' </summary>
    Public Enum esriSimpleFillStyle
        esriSFSSolid = 0
        esriSFSNull = 1
    End Enum

    ''' <summary>
    ''' Lacks the ArcObjects full-justification member; the other three values match.
    ''' </summary>
    Public Enum esriTextHorizontalAlignment
        esriTHALeft = 0
        esriTHACenter = 1
        esriTHARight = 2
    End Enum

    Public Enum esriTextVerticalAlignment
        esriTVATop = 0
        esriTVACenter = 1
        esriTVABaseline = 2
        esriTVABottom = 3
    End Enum

    Public Interface IMarkerSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Size As Double
        Property Angle As Double
    End Interface

    Public Interface ISimpleMarkerSymbol
        Inherits IMarkerSymbol
        Property Style As esriSimpleMarkerStyle
    End Interface

    Public Interface IArrowMarkerSymbol
        Inherits IMarkerSymbol
        Property Length As Double
        Property Width As Double
    End Interface

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Outline As ILineSymbol
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
        Property Style As esriSimpleFillStyle
    End Interface

    ''' <summary>
    ''' Declares none of the members that the ArcObjects text background interface has.
    ''' </summary>
    Public Interface ITextBackground
    End Interface

    Public Interface ILineCallout
        Inherits ITextBackground
        Property Border As IFillSymbol
        Property Gap As Double
        Property AccentBar As ILineSymbol
        Property LeaderLine As ILineSymbol
    End Interface

    Public Interface ITextSymbol
        Inherits ISymbol
        Property Font As stdole.IFontDisp
        Property Color As IColor
        Property Size As Double
        Property HorizontalAlignment As esriTextHorizontalAlignment
        Property VerticalAlignment As esriTextVerticalAlignment
    End Interface

    Public Interface IFormattedTextSymbol
        Inherits ITextSymbol
        Property Background As ITextBackground
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D5D01"), CoClass(GetType(SimpleMarkerSymbolClass))>
    Public Interface SimpleMarkerSymbol
        Inherits ISimpleMarkerSymbol
    End Interface

    Public Class SimpleMarkerSymbolClass
        Implements SimpleMarkerSymbol
        Public Property Color As IColor Implements IMarkerSymbol.Color
        Public Property Size As Double = 8 Implements IMarkerSymbol.Size
        Public Property Angle As Double Implements IMarkerSymbol.Angle
        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D5D02"), CoClass(GetType(ArrowMarkerSymbolClass))>
    Public Interface ArrowMarkerSymbol
        Inherits IArrowMarkerSymbol
    End Interface

    Public Class ArrowMarkerSymbolClass
        Implements ArrowMarkerSymbol
        Public Property Color As IColor Implements IMarkerSymbol.Color
        Public Property Size As Double = 8 Implements IMarkerSymbol.Size
        ' Degrees counter-clockwise from east.
        Public Property Angle As Double Implements IMarkerSymbol.Angle
        Public Property Length As Double Implements IArrowMarkerSymbol.Length
        Public Property Width As Double Implements IArrowMarkerSymbol.Width
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D5D03"), CoClass(GetType(SimpleFillSymbolClass))>
    Public Interface SimpleFillSymbol
        Inherits ISimpleFillSymbol
    End Interface

    Public Class SimpleFillSymbolClass
        Implements SimpleFillSymbol
        ''' <summary>
        ''' Color and Outline start as Nothing here, whereas a new ArcObjects simple fill symbol
        ''' comes with a default color and outline.
        ''' </summary>
        Public Property Color As IColor Implements IFillSymbol.Color
        Public Property Outline As ILineSymbol Implements IFillSymbol.Outline
        Public Property Style As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D5D04"), CoClass(GetType(LineCalloutClass))>
    Public Interface LineCallout
        Inherits ILineCallout
    End Interface

    Public Class LineCalloutClass
        Implements LineCallout
        Public Property Border As IFillSymbol Implements ILineCallout.Border
        Public Property Gap As Double Implements ILineCallout.Gap
        Public Property AccentBar As ILineSymbol Implements ILineCallout.AccentBar
        Public Property LeaderLine As ILineSymbol Implements ILineCallout.LeaderLine
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D5D05"), CoClass(GetType(TextSymbolClass))>
    Public Interface TextSymbol
        Inherits IFormattedTextSymbol
    End Interface

    Public Class TextSymbolClass
        Implements TextSymbol
        ''' <summary>
        ''' Font and Color start as Nothing, unlike a new ArcObjects text symbol, which has a
        ''' default font and color.
        ''' </summary>
        Public Property Font As stdole.IFontDisp Implements ITextSymbol.Font
        Public Property Color As IColor Implements ITextSymbol.Color
        Public Property Size As Double = 10 Implements ITextSymbol.Size
        Public Property HorizontalAlignment As esriTextHorizontalAlignment Implements ITextSymbol.HorizontalAlignment
        Public Property VerticalAlignment As esriTextVerticalAlignment Implements ITextSymbol.VerticalAlignment
        Public Property Background As ITextBackground Implements IFormattedTextSymbol.Background
    End Class

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D5D06"), CoClass(GetType(RubberEnvelopeClass))>
    Public Interface RubberEnvelope
        Inherits IRubberBand
    End Interface

    ' The envelope of the shape the host's `track` command gave.
    Public Class RubberEnvelopeClass
        Implements RubberEnvelope
        Public Function TrackNew(display As IScreenDisplay, symbol As ISymbol) As IGeometry Implements IRubberBand.TrackNew
            Dim g = New RubberLineClass().TrackNew(display, symbol)
            Return If(g Is Nothing, Nothing, g.Envelope)
        End Function
    End Class

End Namespace

Namespace stdole

    ''' <summary>
    ''' Only three of the OLE font's properties; size, italic and weight are absent.
    ''' </summary>
    Public Interface IFontDisp
        Property Name As String
        Property Bold As Boolean
        Property Underline As Boolean
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D5D07"), CoClass(GetType(StdFontClass))>
    Public Interface StdFont
        Inherits IFontDisp
    End Interface

    Public Class StdFontClass
        Implements StdFont
        Public Property Name As String = "Arial" Implements IFontDisp.Name
        Public Property Bold As Boolean Implements IFontDisp.Bold
        Public Property Underline As Boolean Implements IFontDisp.Underline
    End Class

End Namespace
