Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
#Region "Namespaces"
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System
Imports System.IO 'for serializer
Imports System.Xml.Serialization 'for serializer
Imports System.Windows.Forms
Imports System.Windows.Forms.MessageBox
Imports System.Array
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.TOCControl
#End Region

''' <summary>
''' Navigation form. It follows the GPS on a copy of the focus map and lets the user click one MARK.
''' It shows distance, bearing, reverse bearing and a compass arrow for that MARK.
''' </summary>
Public Class NavigationDisplay
    Inherits System.Windows.Forms.Form

#Region "Global Variable Declarations"
    Private pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Private pMap As IMap
    Private pActiveView As IActiveView
    Private m_pApp As IApplication
    Private pApplication As IApplication
    Private pAppROT As IAppROT
    Private m_strMapSR As String
    Private m_pSRp As ISpatialReference
    Private m_pSRg As ISpatialReference
    Private m_pPCS As IProjectedCoordinateSystem
    Private bLatDegFocus, bLatMinFocus, bLatSecFocus, bLongDegFocus, bLongMinFocus, bLongSecFocus, bLatFocus, bLongFocus, bEastingFocus As Boolean
    Private bNorthingFocus As Boolean
    Private m_pPoint As IPoint
    Public Shared m_blnEnableCTMouse As Boolean
    Public Shared optMouse As Boolean
    Public Shared blnSaveClick As Boolean
    Private m_pFlayer As IFeatureLayer

    Private pEditor As IEditor

    Private pActiveViewGraphicContainer As IGraphicsContainer
    Private pMapControlGraphicContainer As IGraphicsContainer
    Private pRosetteGraphicContainer As IGraphicsContainer
    Private pMapControlMap As IMap
    Private pFullExtent As IEnvelope
    Private pPrevExtent(99) As IEnvelope
    Private iPrevCnt As Integer

    'for drawing on the map:
    Private pMarkPoint As IPoint
    Private pLine As IPolyline
    Private pCompassArrow As IArrowMarkerSymbol
    Private pCompassArrowElement As IElement
    Private pArrowLocation As IPoint
    Private pBearingArrow As IArrowMarkerSymbol
    Private pBearingArrowElement As IElement
    Private pBearingColor As IColor
    Private sProj As String 'used to show whether data frame is projected or GCS

    Private pCurrentGPSPoint As IPoint
    Private pCurrentMarkElement As IElement
    Private pCurrentMarkTextElement As IElement
    Private pCurrentGPSElement As IElement

    'for GPS connection
    Private g_ExtMgr As IExtensionManager
    Private g_GPSExt As ESRI.ArcGIS.ArcMapUI.IGpsExtension
    Private g_GPSFeedManager As IRealTimeFeedManager
    Private pGpsDisplay As IGpsDisplayProperties
    Private dFudge As Double = 0
#End Region

    Private Sub NavigationDisplay_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Cache the application object, document, and map. 
        pAppROT = New AppROTClass()
        ' The document, map and GPS extension all come from the first application in the running
        ' object table.
        pApplication = pAppROT.Item(0)
        pMxDoc = CType(pApplication.Document, IMxDocument)
        pMap = pMxDoc.FocusMap
        pActiveView = pMap

        ' GPS Setup  *******************************************************************************
        cbDistUnits.SelectedIndex = 0
        ' The application object also implements IExtensionManager; this assignment casts to it.
        g_ExtMgr = pApplication

        'Get a reference to the extension.
        Dim g_ExtObj As IExtension
        Dim g_ExtUID As UID = New UIDClass
        g_ExtUID.Value = "esriArcMapUI.GpsExtension"
        g_ExtObj = g_ExtMgr.FindExtension(g_ExtUID)
        g_GPSExt = g_ExtObj

        pCurrentMarkElement = Nothing
        pActiveViewGraphicContainer = pActiveView.GraphicsContainer
        AxMapControl1.MousePointer = esriControlsMousePointer.esriPointerCrosshair 'set the pointer to a crosshair

        'need a color with which to draw the bearing arrow
        pBearingColor = New RgbColor
        pBearingColor.RGB = RGB(255, 0, 0)

        ' The control shows a copy of the focus map. The MARK, GPS and bearing graphics are added
        ' to the copy, not the document's map.
        AxMapControl1.Map = CopyMap(pMap)
        ' pPrevExtent is an extent history. Slot 0 holds the full extent and slot 1 the current
        ' one. iPrevCnt counts the filled slots, so the current extent sits at iPrevCnt - 1.
        pFullExtent = pActiveView.FullExtent
        pPrevExtent(0) = pFullExtent
        pPrevExtent(1) = pActiveView.Extent
        iPrevCnt = 2
        pMapControlMap = AxMapControl1.Map
        pMapControlGraphicContainer = CType(pMapControlMap.BasicGraphicsLayer, IGraphicsContainer)
        pMarkPoint = Nothing
        pLine = Nothing

        'create the projected and geographic SR objects for transforming lat-long to map units and back
        'set m_pSRG (esriImportedType.esriImportedTypeGEO_SPATIALREFERENCE) to the SR Geographic system, can get this from the projected coordinate system
        If pMap.SpatialReference.Name Like "*GCS*" Then
            m_pSRg = pMap.SpatialReference
            sProj = "GCS" 'the data frame is not projected
        Else 'the data frame is a projected coordinate system
            m_pSRp = pMap.SpatialReference
            m_pPCS = m_pSRp
            m_pSRg = m_pPCS.GeographicCoordinateSystem
            sProj = "Proj" 'the data frame is projected
        End If
        pRosetteGraphicContainer = AxMapControl2.Map.BasicGraphicsLayer

        'define the location of the compass rosette
        pArrowLocation = New Point
        ' The rosette sits at the centre of the second control's current extent.
        With AxMapControl2.ActiveView.Extent
            pArrowLocation.X = .XMin + (.XMax - .XMin) / 2
            pArrowLocation.Y = .YMin + (.YMax - .YMin) / 2
        End With

        'draw the compass rosette in the graphics layer of the second map control so that the graphics follow that map control
        DrawRosette(pArrowLocation, 400)
        pCurrentGPSPoint = GetGpsLocationInMapUnits()

        'If pCurrentGPSPoint is Nothing Then abort the init process.
        If pCurrentGPSPoint Is Nothing Then
            MsgBox("Unable to communicate with GPS.  Check connection status.")
            Me.Dispose()
            Exit Sub
        End If

        'show the point of the GPS location
        pCurrentGPSElement = AddToGraphicContainer(pMapControlGraphicContainer, pCurrentGPSPoint, AxMapControl1.ActiveView, esriSimpleMarkerStyle.esriSMSDiamond, 10)

        'set up and start timer
        Timer1.Interval = 1000
        Timer1.Start()

    End Sub


#Region "Functions"

    Public Shared Function CopyMap(ByVal pMap As IMap) As IMap

        Dim pCopy As Object
        Dim pObjCopy As IObjectCopy
        pObjCopy = New ObjectCopyClass
        pCopy = pObjCopy.Copy(pMap)

        'Return the copied map
        CopyMap = CType(pCopy, IMap)

    End Function
    ''' <summary>
    ''' Factors use 3.281 feet per meter, so 100 map feet give 100 / 3.281, about 30.48 m. Units not
    ''' listed are treated as meters.
    ''' </summary>
    Public Shared Function MapUnitsToMetersCoversionFactor(ByVal pMxDoc As IMxDocument) As Double
        'returns a factor to convert a distance in map units
        'to a distance in meters.
        'The MxDocument is used to get the units of the focus map
        'to allow the conversion factor to be calculated.

        Select Case pMxDoc.FocusMap.MapUnits
            Case esriUnits.esriFeet
                MapUnitsToMetersCoversionFactor = 1 / 3.281 'feet to meters conversion

            Case esriUnits.esriMeters
                MapUnitsToMetersCoversionFactor = 1 'meters to meters conversion

            Case esriUnits.esriInches
                MapUnitsToMetersCoversionFactor = 0.0254 'inches into meter conversion

            Case esriUnits.esriCentimeters
                MapUnitsToMetersCoversionFactor = 0.01 'centimeters to meter conversion

            Case esriUnits.esriDecimeters
                MapUnitsToMetersCoversionFactor = 0.1 'decimeters to meter conversion

            Case esriUnits.esriKilometers
                MapUnitsToMetersCoversionFactor = 1000 'kilometers to meter conversion

            Case esriUnits.esriMiles
                MapUnitsToMetersCoversionFactor = 5280 / 3.281 ' miles to meter conversion

            Case esriUnits.esriMillimeters
                MapUnitsToMetersCoversionFactor = 0.001 'millimeters to meter conversion

            Case esriUnits.esriNauticalMiles
                MapUnitsToMetersCoversionFactor = 1852 'nauticalmiles to meter conversion

            Case esriUnits.esriYards
                MapUnitsToMetersCoversionFactor = 3 / 3.281 'yards to meter conversion

            Case Else
                MapUnitsToMetersCoversionFactor = 1 'for any other unit of map return the same as meters
        End Select

    End Function

    ''' <summary>
    ''' A map in meters multiplies by 3.281, so 10 m shows as 32.81 ft. Units come from the
    ''' document's focus map, which AxMapControl1 shows a copy of.
    ''' </summary>
    Public Shared Function MapUnitsToFeetCoversionFactor(ByVal pMxDoc As IMxDocument) As Double
        'returns a factor to convert a distance in map units
        'to a distance in feet.

        Select Case pMxDoc.FocusMap.MapUnits
            Case esriUnits.esriFeet
                MapUnitsToFeetCoversionFactor = 1 'feet to feet conversion

            Case esriUnits.esriMeters
                MapUnitsToFeetCoversionFactor = 3.281 'meters to feet conversion

            Case esriUnits.esriInches
                MapUnitsToFeetCoversionFactor = 1 / 12 'inches to feet conversion

            Case esriUnits.esriCentimeters
                MapUnitsToFeetCoversionFactor = 0.03281 'centimeters to feet conversion

            Case esriUnits.esriDecimeters
                MapUnitsToFeetCoversionFactor = 0.3281 'decimeters to feet conversion

            Case esriUnits.esriKilometers
                MapUnitsToFeetCoversionFactor = 3281 'kilometers to feet conversion

            Case esriUnits.esriMiles
                MapUnitsToFeetCoversionFactor = 5280 ' miles to feet conversion

            Case esriUnits.esriMillimeters
                MapUnitsToFeetCoversionFactor = 0.003281 'millimeters to feet conversion

            Case esriUnits.esriNauticalMiles
                MapUnitsToFeetCoversionFactor = 6076.1155 'nauticalmiles to feet conversion

            Case esriUnits.esriYards
                MapUnitsToFeetCoversionFactor = 3 'yards to feet conversion

            Case Else
                MapUnitsToFeetCoversionFactor = 3.281 'for any other unit of map return the same as meters, in feet
        End Select

    End Function

#End Region

#Region "Events"

    Private Sub AxMapControl1_OnMouseDown(ByVal sender As Object, ByVal e As ESRI.ArcGIS.MapControl.IMapControlEvents2_OnMouseDownEvent) Handles AxMapControl1.OnMouseDown
        'MARK a new navigation point

        Dim pPoint As IPoint
        Dim pColor As IColor
        Dim pLineSymbol As ISimpleLineSymbol
        Dim pFillSymbol As ISimpleFillSymbol
        Dim pCallout As ILineCallout
        Dim pTextElement As ITextElement
        pPoint = New Point
        pColor = New RgbColor

        ' Only one MARK at a time. Clicks are ignored until Go To Next MARK clears
        ' pCurrentMarkElement.
        If Not pCurrentMarkElement Is Nothing Then
            Exit Sub
        End If

        'define a reticle and special graphic at the point it was MARKED
        pPoint = AxMapControl1.ToMapPoint(e.x, e.y)
        ' pMarkPoint is what the timer measures against each second.
        pMarkPoint = pPoint
        pCurrentMarkElement = AddToGraphicContainer(pMapControlGraphicContainer, pPoint, AxMapControl1.ActiveView, esriSimpleMarkerStyle.esriSMSCross, 18)

        'create the color for the line, the line, the fill, and the callout
        pColor = New RgbColor
        pColor.RGB = RGB(0, 0, 0)

        pLineSymbol = New SimpleLineSymbol
        pLineSymbol.Width = 2
        pLineSymbol.Color = pColor
        pLineSymbol.Style = esriSimpleLineStyle.esriSLSSolid

        pFillSymbol = New SimpleFillSymbol
        pFillSymbol.Outline = pLineSymbol
        pFillSymbol.Style = esriSimpleFillStyle.esriSFSSolid
        pFillSymbol.Color = pColor

        ' With no accent bar and no leader line, the callout is a black filled box behind the
        ' white MARK text.
        pCallout = New LineCallout
        pCallout.Border = pFillSymbol
        pCallout.Gap = 0.5
        pCallout.AccentBar = Nothing
        pCallout.LeaderLine = Nothing
        pTextElement = MakeMarkTextElement(pPoint, "MARK", pCallout)
        pMapControlGraphicContainer.AddElement(pTextElement, 0)
        'keep the text element so that it can be deleted with the MARK
        pCurrentMarkTextElement = pTextElement

    End Sub

    Private Sub AxMapControl1_OnMouseMove(ByVal sender As Object, ByVal e As ESRI.ArcGIS.MapControl.IMapControlEvents2_OnMouseMoveEvent) Handles AxMapControl1.OnMouseMove
        Dim pPoint As IPoint
        Dim pPoint1 As IPoint
        pPoint = New Point
        pPoint1 = New Point

        ' While a MARK exists, the bearing follows the MARK on the timer instead of the cursor.
        If Not pCurrentMarkElement Is Nothing Then
            Exit Sub
        End If

        If Not pCurrentGPSPoint Is Nothing Then
            pPoint = AxMapControl1.ToMapPoint(e.x, e.y)
            ' A second point 30 pixels to the right. Its X distance from the first gives the
            ' bearing line a length in map units that stays 30 pixels on screen at any zoom.
            pPoint1 = AxMapControl1.ToMapPoint(e.x + 30, e.y)
            UpdateBearingGraphics(pPoint, pPoint1)
        Else
            tbBearing.Text = ""
            tbDistance.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Draws from pPoint, the target (cursor or MARK), toward the GPS position. pPoint1 only
    ''' supplies the line length through its X offset. pCurrentGPSPoint must not be Nothing here.
    ''' </summary>
    Private Sub UpdateBearingGraphics(ByVal pPoint As IPoint, ByVal pPoint1 As IPoint)
        'updates the bearing line on the main map control and the arrow on the compass rosette
        Dim dX As Double = Math.Abs(pPoint1.X - pPoint.X)
        Dim dRange As Double
        Dim dAngle As Double
        Dim dDeltaX As Double = pCurrentGPSPoint.X - pPoint.X
        Dim dCompAng As Double
        Dim dDeltaY As Double = pCurrentGPSPoint.Y - pPoint.Y
        Dim dDistance As Double

        'distance in map units between GPS location and the mouse's current location
        dRange = Math.Sqrt(dDeltaX ^ 2 + dDeltaY ^ 2)

        'range display on label
        If cbDistUnits.SelectedItem = "Meters" Then
            dDistance = dRange * MapUnitsToMetersCoversionFactor(pMxDoc)
        Else
            dDistance = dRange * MapUnitsToFeetCoversionFactor(pMxDoc)
        End If
        tbDistance.Text = Format(dDistance, "########0.00")

        'bearing display on label
        dAngle = BearingToPointMU(pPoint, pCurrentGPSPoint)
        If dAngle < 0 Then dAngle = dAngle + 360
        tbBearing.Text = Format(dAngle, "##0.00")
        'travel bearing is the opposite direction

        If dAngle < 180 Then
            tbTravelBearing.Text = Format(dAngle + 180, "##0.00")
        Else
            tbTravelBearing.Text = Format(dAngle - 180, "##0.00")
        End If

        'this code changes the angle for drawing so that the symbol's arrow end
        'correctly points at the GPS location when compared to the direction of the user.
        dCompAng = BearingToPointMUSymOrientation(pCurrentGPSPoint, pPoint)
        If dCompAng < 0 Then dCompAng = dCompAng + 360

        'Then draw the Bearing Arrows and Compass
        'draw a line between the current location and the MARK and draw an arrow on the line in the element queue

        Dim pLineT As IPolyline

        pLineT = BuildBearingLine(pPoint, pCurrentGPSPoint, dX)
        Dim pElement As IElement
        Dim pMarkerElement As IMarkerElement

        'see if an arrow exists already and if so update it - otherwise create it
        If Not pCompassArrow Is Nothing Then
            'delete and redraw
            pRosetteGraphicContainer.DeleteElement(pCompassArrowElement) 'rosette
            pBearingArrowElement.Geometry = pLineT 'update the geometry for the arrow element on map control
            pMapControlGraphicContainer.UpdateElement(pBearingArrowElement)
            pMarkerElement = Nothing
        Else

            'then create the arrow
            pCompassArrow = New ArrowMarkerSymbol
            pCompassArrow.Length = 50
            pCompassArrow.Width = 5

            'Add the bearing arrow element
            pElement = New LineElement
            pElement.Geometry = pLineT
            pBearingArrowElement = pElement
            pMapControlGraphicContainer.AddElement(pElement, 0)
        End If

        'adjust the angle
        pCompassArrow.Angle = dCompAng

        'then create the markers
        pMarkerElement = New MarkerElement
        pMarkerElement.Symbol = pCompassArrow

        'add it onto the rosette
        pElement = pMarkerElement
        pCompassArrowElement = pElement
        pElement.Geometry = pArrowLocation 'set the location of the point
        pRosetteGraphicContainer.AddElement(pElement, 0)

        AxMapControl1.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
        ' Only the graphics phase is redrawn on both controls; the map layers are not redrawn.
        AxMapControl2.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Returns a line that starts at pPnt1 and points at pPnt2, cut to at most dLength map units.
    ''' </summary>
    Public Shared Function BuildBearingLine(ByVal pPnt1 As IPoint, ByVal pPnt2 As IPoint, ByVal dLength As Double) As IPolyline
        'Building a line in a polyline will produce the desired effect
        'shorten it and the arrow will look the same, but the arrowhead will move
        'about for variable length lines

        Dim dRange As Double
        Dim dDeltaX As Double = pPnt2.X - pPnt1.X
        Dim dDeltaY As Double = pPnt2.Y - pPnt1.Y
        Dim dRatio As Double
        Dim pLine As IPolyline
        Dim pPoint As IPoint

        'distance in map units between the two points
        dRange = Math.Sqrt(dDeltaX ^ 2 + dDeltaY ^ 2)
        'find the ratio between r & dlength
        dRatio = (dLength / dRange)
        'build a line
        pLine = New Polyline
        pLine.FromPoint = pPnt1

        'build a point - get the point in this direction
        pPoint = New Point
        ' When dLength reaches or passes the distance, the line runs the full way to pPnt2.
        ' Example: pPnt1 (0,0), pPnt2 (300,400), range 500 and dLength 50 give ratio 0.1 and an
        ' end point of (30,40).
        If dRatio < 1 Then
            pPoint.X = pPnt1.X + (dDeltaX * (dRatio))
            pPoint.Y = pPnt1.Y + (dDeltaY * (dRatio))
        Else
            pPoint = pPnt2
        End If
        pLine.ToPoint = pPoint

        Return pLine
    End Function
    ''' <summary>
    ''' Initial great-circle bearing from point 1 to point 2, from latitude and longitude in
    ''' degrees. Atan2 puts the result in -180 to 180, clockwise from north, so callers add 360 to
    ''' get 0 to 360. dPi180 is pi / 180 to eight places.
    ''' </summary>
    Public Shared Function BearingToPoint(ByVal dLat1 As Double, ByVal dLong1 As Double, ByVal dLat2 As Double, ByVal dLong2 As Double) As Double
        'given two locations, this function returns a bearing between them
        Dim dBearing As Double
        Const dPi180 As Double = 0.01745329
        Dim dLat1R As Double
        Dim dLat2R As Double
        Dim dLong1R As Double
        Dim dLong2R As Double
        Dim dDeltaX As Double
        Dim dDeltaY As Double
        Dim dNumerator As Double
        Dim dDenominator As Double

        'conversion to radians
        dLat1R = dLat1 * dPi180
        dLat2R = dLat2 * dPi180
        dLong1R = dLong1 * dPi180
        dLong2R = dLong2 * dPi180
        'deltas
        dDeltaY = dLat2R - dLat1R 'should be negative as one moves south - northern is positive on latitude
        dDeltaX = dLong2R - dLong1R 'should be positive as one moves east - western is negative on longitude


        dNumerator = Math.Sin(dDeltaX) * Math.Cos(dLat2R)
        dDenominator = Math.Cos(dLat1R) * Math.Sin(dLat2R) - Math.Sin(dLat1R) * Math.Cos(dLat2R) * Math.Cos(dDeltaX)
        dBearing = Math.Atan2(dNumerator, dDenominator) / dPi180

        Return dBearing
    End Function
#End Region

    ''' <summary>
    ''' Planar bearing in map units from pPoint1 to pMark, clockwise from north, from 0 up to 360.
    ''' Example: dDeltaX 1 and dDeltaY -1 give 90 + 45 = 135. Identical points give 0.
    ''' </summary>
    Public Shared Function BearingToPointMU(ByVal pPoint1 As ESRI.ArcGIS.Geometry.IPoint, ByVal pMark As ESRI.ArcGIS.Geometry.IPoint) As Double
        'provide a bearing to a point in map or projected units
        'mark location in projected units
        Dim dBearing As Double
        Dim dDeltaX As Double
        Dim dDeltaY As Double
        Dim dAngle As Double

        ' find angle given dDeltaX and dDeltaY as two sides of a triangle
        'four possibilities
        dDeltaX = pMark.X - pPoint1.X
        dDeltaY = pMark.Y - pPoint1.Y
        If dDeltaX > 0 Then
            If dDeltaY > 0 Then
                ' 0.01745329 is pi / 180; dividing by it turns radians into degrees.
                dBearing = Math.Atan(dDeltaX / dDeltaY) / 0.01745329
            ElseIf dDeltaY < 0 Then
                dAngle = Math.Atan(-dDeltaY / dDeltaX) / 0.01745329
                dBearing = 90 + dAngle
            Else
                dBearing = 90
            End If
        ElseIf dDeltaX < 0 Then
            If dDeltaY > 0 Then
                dAngle = Math.Atan(dDeltaY / (-dDeltaX)) / 0.01745329
                dBearing = 270 + dAngle
            ElseIf dDeltaY < 0 Then
                dAngle = Math.Atan((-dDeltaX) / (-dDeltaY)) / 0.01745329
                dBearing = 180 + dAngle
            Else
                dBearing = 270
            End If
        Else
            If dDeltaY > 0 Then
                dBearing = 0
            ElseIf dDeltaY < 0 Then
                dBearing = 180
            Else
                dBearing = 0
            End If
        End If

        Return dBearing

    End Function
    ''' <summary>
    ''' Returns 0 up to 360, picked by quadrant. Identical points give 0, and points on an axis give
    ''' 0, 90, 180 or 270. Example: dDeltaX -1 and dDeltaY 1 give 90 + 45 = 135.
    ''' </summary>
    Public Shared Function BearingToPointMUSymOrientation(ByVal pPoint1 As ESRI.ArcGIS.Geometry.IPoint, ByVal pMark As ESRI.ArcGIS.Geometry.IPoint) As Double

        ' finds the angle for reorienting a compass symbol on the drawn side
        'of the direction from "you" or the GPS location to the mark. The angle is
        'measured counterclockwise from east and is determined with arcsines.  This is used on the rotated compass to correctly draw it
        'on the screen.

        Dim dBearing As Double
        Dim dDeltaX As Double
        Dim dDeltaY As Double
        Dim fRange As Double

        ' for full triangle solution, DeltaX is the triangle base, DeltaY is the height

        Dim dSine As Double

        ' find angle given dDeltaX and dDeltaY as two sides of a triangle
        ' directions are as follows - East and West move along the X axis
        ' North and South move along the Y axis

        dDeltaX = pMark.X - pPoint1.X
        dDeltaY = pMark.Y - pPoint1.Y

        ' first find range, fRange, from solving the triangle inverse to find the range
        fRange = Math.Sqrt(dDeltaX ^ 2 + dDeltaY ^ 2)

        'find the quadrant first - all four must be found

        ' Quadrant 1
        If dDeltaX > 0 Then 'East is increasing X in this code
            If dDeltaY > 0 Then 'North is increasing Y in this code
                'quadrant 1, 0 to pi/2 radians, 0 to 90 degrees
                dSine = dDeltaY / fRange

                'angle based upon the sine rule for the dDeltaX, dDeltaY, and fRange triangle

                dBearing = Math.Asin(dSine) / 0.01745329
            ElseIf dDeltaY < 0 Then
                ' quadrant 4, 3/2 pi to 2 pi,  270 to 359.999 degrees
                dSine = (-dDeltaY / fRange)

                dBearing = 360 - (Math.Asin(dSine) / 0.01745329)
            Else
                dBearing = 0
            End If
        ElseIf dDeltaX < 0 Then 'West is X decreasing, East is X Increasing
            If dDeltaY > 0 Then
                ' quadrant 2, pi/2 to pi,  90 to 179.999 degrees
                dSine = ((-dDeltaX) / fRange)

                dBearing = 90 + (Math.Asin(dSine) / 0.01745329)
            ElseIf dDeltaY < 0 Then
                ' quadrant 3, pi to 3/2 pi,  180 to 269.999 degrees
                dSine = (-dDeltaY / fRange)

                dBearing = 180 + (Math.Asin(dSine) / 0.01745329)
            Else
                dBearing = 180
            End If
        Else
            If dDeltaY > 0 Then
                dBearing = 90
            ElseIf dDeltaY < 0 Then
                dBearing = 270
            Else
                dBearing = 0
            End If
        End If

        Return dBearing

    End Function

    ''' <summary>
    ''' The input is copied field by field into a new point before projecting, so pPnt itself keeps
    ''' its coordinates. Results come back through the ByRef arguments.
    ''' </summary>
    Private Sub SetLatLongFromMapUnits(ByVal pPnt As IPoint, ByVal pSRg As ISpatialReference, ByRef dLat As Double, ByRef dLong As Double)
        ' function will take the location of the projected coordinate system, and the geographic spatial reference
        ' of the data frame (not the object's SR) and return latitude and longitude

        Dim pPnt1 As IPoint
        pPnt1 = New Point

        ' copy X and Y properties
        pPnt1.X = pPnt.X
        pPnt1.Y = pPnt.Y
        ' m_pSRp is set only for a projected frame, so this needs sProj = "Proj".
        pPnt1.SpatialReference = m_pSRp

        ' project from projected to geographical (described here)
        pPnt1.Project(pSRg)

        ' A negative longitude comes back as its absolute value, so the sign is not kept.
        If pPnt1.X < 0 Then
            pPnt1.X = -pPnt1.X
        End If

        'Y is the latitude and X is the longitude
        dLat = pPnt1.Y
        dLong = pPnt1.X
    End Sub

    Private Sub ZoomIn()
        Dim pRubberEnv As IRubberBand
        pRubberEnv = New RubberEnvelope
        AxMapControl1.ActiveView.Extent = pRubberEnv.TrackNew(AxMapControl1.ActiveView.ScreenDisplay, Nothing)
        'increment the counter ( the maximum count is 100 )
        iPrevCnt = iPrevCnt + 1
        'define pPrevExtent for the current envelope
        pPrevExtent(iPrevCnt - 1) = AxMapControl1.ActiveView.Extent
        AxMapControl1.ActiveView.Refresh()

    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Stops at slot 0, the full extent, so the history keeps at least one entry.
        If iPrevCnt > 1 Then
            iPrevCnt = iPrevCnt - 1
            AxMapControl1.ActiveView.Extent = pPrevExtent(iPrevCnt - 1)
            AxMapControl1.ActiveView.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Adds a red marker to pGc at index 0 and returns the element so the caller can delete it
    ''' later.
    ''' </summary>
    Public Function AddToGraphicContainer(ByVal pGc As IGraphicsContainer, ByVal pPoint As IPoint, ByVal pActiveView As IActiveView, ByVal iMStyle As esriSimpleMarkerStyle, ByVal iSymSize As Integer) As IElement
        'draws a red marker graphic at the point in the given graphics container

        Dim pMarkerElement As IMarkerElement
        pMarkerElement = New MarkerElement

        Dim pMSymbol As ISimpleMarkerSymbol
        Dim pElement As IElement

        'create a color 
        Dim pColor As IColor

        'create a new simple marker symbol 
        pMSymbol = New SimpleMarkerSymbol
        pMSymbol.Style = iMStyle
        pColor = New RgbColor
        pColor.RGB = RGB(255, 0, 0)
        pMSymbol.Color = pColor
        pMSymbol.Size = iSymSize

        'create a new marker element 
        pMarkerElement.Symbol = pMSymbol

        pElement = pMarkerElement
        pElement.Geometry = pPoint 'set the location of the point

        'add the element to the graphic container 
        pGc.AddElement(pElement, 0)

        'refresh the graphic container's area 
        pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)

        Return pElement
    End Function

    ''' <summary>
    ''' Timer1 sits in the components container, so disposing the form also disposes the timer. Esc
    ''' triggers this too, since btnExit is the form's CancelButton.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Clearing pMarkPoint stops the timer updating the bearing. Clearing pCurrentMarkElement lets
    ''' clicks and mouse moves work again. The bearing line and rosette arrow stay until the next
    ''' mouse move.
    ''' </summary>
    Private Sub btnNextMark_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextMark.Click
        Dim pGraphicsContainerSelect As IGraphicsContainerSelect
        pGraphicsContainerSelect = pMapControlGraphicContainer
        pGraphicsContainerSelect.UnselectAllElements()
        pMarkPoint = Nothing
        pLine = Nothing

        'remove the current MARK and text MARK
        If Not pCurrentMarkElement Is Nothing Then
            pMapControlGraphicContainer.DeleteElement(pCurrentMarkElement)
            pMapControlGraphicContainer.DeleteElement(pCurrentMarkTextElement)
            pCurrentMarkElement = Nothing
            pCurrentMarkTextElement = Nothing
            AxMapControl1.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Draws a tick for every degree. Ticks reach inward to 0.9, 0.95, 0.97 or 0.985 of the radius
    ''' for multiples of 90, multiples of 30, multiples of 5, and the rest.
    ''' </summary>
    Private Sub DrawRosette(ByVal inPt As IPoint, ByVal inRadius As Double)
        'create the graphics and store them in the graphics container of the rosette map control
        Dim pMelements As IGraphicsContainer
        pMelements = pRosetteGraphicContainer

        Dim tmpPt As IPoint
        tmpPt = New Point 'the base point off of which everything else works
        tmpPt.X = inPt.X
        tmpPt.Y = inPt.Y

        Dim pFrom As IPoint, pTo As IPoint
        pFrom = New Point
        Dim pConPF As IConstructPoint
        pConPF = pFrom
        pTo = New Point
        Dim pConPT As IConstructPoint
        pConPT = pTo

        Dim fRadForNinetyDegLines, fRadForThirtyDegLines, fRadForFiveDegLines, fRadForOneDegLines As Double
        fRadForNinetyDegLines = 0.9
        fRadForThirtyDegLines = 0.95
        fRadForFiveDegLines = 0.97
        fRadForOneDegLines = 0.985

        ' Define the radius of the degree text relative to the rosette
        Dim fRadForText As Double
        ' Labels sit at 0.82 of the radius, inside the innermost tick end at 0.9.
        fRadForText = 0.82

        ' the point at which the degree text is placed
        Dim pTextPt As IPoint
        pTextPt = New Point
        Dim pConTextPt As IConstructPoint
        pConTextPt = pTextPt

        ' the line that is used for every tick of the rosette
        Dim pRosetteLine As ILine
        pRosetteLine = New ESRI.ArcGIS.Geometry.Line

        Dim i As Integer
        For i = 0 To 359
            ' Create the line to represent the ith degree
            ' Alter the length of the line depending upon the roundedness of
            ' the degree number

            If CInt(i / 90) = i / 90 Then
                ' Make the lines longer on the quadrant radii every 90 degrees
                pConPF.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius)
                pConPT.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, (inRadius * fRadForNinetyDegLines))


                ' Convert the Points to a graphical line
                pRosetteLine.FromPoint = pConPF
                pRosetteLine.ToPoint = pConPT
                Dim pSegmentColl As ISegmentCollection
                pSegmentColl = New Polyline
                pSegmentColl.AddSegment(pRosetteLine)

                ' And make it into another graphic
                Dim pLineElem As ILineElement
                Dim pRosetteLineElem As IElement
                pRosetteLineElem = New LineElement
                pLineElem = pRosetteLineElem
                pRosetteLineElem.Geometry = pSegmentColl
                pLineElem = pRosetteLineElem

                Dim pRosetteLineSymbol As ILineSymbol
                pRosetteLineSymbol = pLineElem.Symbol
                Dim pRgbColor As IRgbColor
                pRgbColor = New RgbColor
                pRgbColor.Blue = 0
                pRgbColor.Red = 0
                pRgbColor.Green = 0
                pRosetteLineSymbol.Color = pRgbColor
                pLineElem.Symbol = pRosetteLineSymbol

                ' Add the line to the graphic container
                pMelements.AddElement(pRosetteLineElem, 0)

                ' Create and add the degree text to the graphic container
                ' First, create a point to put it
                pConTextPt.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius * fRadForText)


                Dim pTextElementE As ITextElement
                ' i is passed as the text, so the label reads e.g. "90". Cardinal labels are size
                ' 12, the other 30 degree labels size 8.
                pTextElementE = MakeATextElementFromPoint(pTextPt, i, 12, i)

                Dim pTransform2D As ESRI.ArcGIS.Geometry.ITransform2D
                pTransform2D = pTextElementE

                ' Then rotate the text with the compass direction
                pTransform2D.Rotate(pTextPt, (360 - i) * 3.14159 / 180)
                pMelements.AddElement(pTextElementE, 0)

            ElseIf CInt(i / 30) = i / 30 Then
                ' Make the lines the next longer
                pConPF.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius)
                pConPT.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius * fRadForThirtyDegLines)

                pRosetteLine.FromPoint = pConPF
                pRosetteLine.ToPoint = pConPT

                ' Stick a line inbetween
                Dim pSegmentColl As ESRI.ArcGIS.Geometry.ISegmentCollection
                pSegmentColl = New Polyline
                pSegmentColl.AddSegment(pRosetteLine)

                Dim pLineElem As ILineElement
                Dim pElement As IElement
                pElement = New LineElement
                pLineElem = pElement
                pElement.Geometry = pSegmentColl
                pLineElem = pElement
                Dim pLineSymbol As ILineSymbol
                pLineSymbol = pLineElem.Symbol()
                Dim pRgbColor As IRgbColor
                pRgbColor = New RgbColor
                pRgbColor.Blue = 51
                pRgbColor.Red = 51
                pRgbColor.Green = 51
                pLineSymbol.Color = pRgbColor
                pLineElem.Symbol = pLineSymbol
                pMelements.AddElement(pElement, 0)

                ' Then create and add the text
                ' First, create a point to put it
                pConTextPt.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius * fRadForText)

                Dim pTextElementE As ITextElement
                pTextElementE = MakeATextElementFromPoint(pTextPt, i, 8, i)

                Dim pTransform2D As ESRI.ArcGIS.Geometry.ITransform2D
                pTransform2D = pTextElementE

                ' Then rotate the text with the compass direction
                pTransform2D.Rotate(pTextPt, (360 - i) * 3.14159 / 180)
                pMelements.AddElement(pTextElementE, 0)

            ElseIf CInt(i / 5) = i / 5 Then

                pConPF.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius)
                pConPT.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius * fRadForFiveDegLines)
                pRosetteLine.FromPoint = pConPF
                pRosetteLine.ToPoint = pConPT

                ' Stick a line inbetween
                Dim pSegmentColl As ESRI.ArcGIS.Geometry.ISegmentCollection
                pSegmentColl = New Polyline
                pSegmentColl.AddSegment(pRosetteLine)

                Dim pLineElem As ILineElement
                Dim pElement As IElement
                pElement = New LineElement
                pLineElem = pElement
                pElement.Geometry = pSegmentColl
                pLineElem = pElement
                ' Add the final format
                Dim pLineSymbol As ILineSymbol
                pLineSymbol = pLineElem.Symbol()
                Dim pRgbColor As IRgbColor
                pRgbColor = New RgbColor
                pRgbColor.Blue = 102
                pRgbColor.Red = 102
                pRgbColor.Green = 102
                pLineSymbol.Color = pRgbColor
                pLineElem.Symbol = pLineSymbol
                pMelements.AddElement(pElement, 0)

            Else
                pConPF.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius)
                pConPT.ConstructAngleDistance(tmpPt, (450 - i) * 3.14159 / 180, inRadius * fRadForOneDegLines)
                pRosetteLine.FromPoint = pConPF
                pRosetteLine.ToPoint = pConPT

                ' Stick a line inbetween
                Dim pSegmentColl As ESRI.ArcGIS.Geometry.ISegmentCollection
                pSegmentColl = New Polyline
                pSegmentColl.AddSegment(pRosetteLine)

                Dim pLineElem As ILineElement
                Dim pElement As IElement
                pElement = New LineElement
                pLineElem = pElement
                pElement.Geometry = pSegmentColl
                pLineElem = pElement
                Dim pLineSymbol As ILineSymbol
                pLineSymbol = pLineElem.Symbol
                Dim pRgbColor As IRgbColor
                pRgbColor = New RgbColor
                pRgbColor.Blue = 151
                pRgbColor.Red = 151
                pRgbColor.Green = 151
                pLineSymbol.Color = pRgbColor
                pLineElem.Symbol = pLineSymbol
                pMelements.AddElement(pElement, 0)

            End If
        Next

        ' Refresh the rosette map control
        AxMapControl2.ActiveView.Refresh()
    End Sub

    ''' <summary>
    ''' Black Arial text centred on pPoint at the given size.
    ''' </summary>
    Public Function MakeATextElementFromPoint(ByVal pPoint As IPoint, ByVal strText As String, ByVal textSize As Double, ByVal textAngle As Double) As IElement
        'builds a black Arial text element of the given size at the given point

        Dim pElement As IElement

        ' Create RGB Color
        Dim pRgbColor As IRgbColor
        pRgbColor = New RgbColor
        pRgbColor.Blue = 0
        pRgbColor.Red = 0
        pRgbColor.Green = 0

        'Create New Text Element
        Dim pTextElement As ITextElement
        pTextElement = New TextElement
        pElement = pTextElement
        pElement.Geometry = pPoint

        ' Create Font Object
        Dim pFont As stdole.IFontDisp
        pFont = New stdole.StdFont
        pFont.Name = "Arial"
        pFont.Bold = False
        pFont.Underline = False

        Dim TextSymbol As ITextSymbol
        TextSymbol = New TextSymbol
        TextSymbol.Font = pFont
        TextSymbol.Color = pRgbColor
        TextSymbol.Size = textSize
        TextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVACenter
        TextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHACenter
        pTextElement.Symbol = TextSymbol
        pTextElement.Text = strText
        MakeATextElementFromPoint = pElement

    End Function

    ''' <summary>
    ''' White Arial text, size 8, anchored top-left at pPoint, so the callout box hangs below and to
    ''' the right of the MARK.
    ''' </summary>
    Public Function MakeMarkTextElement(ByVal pPoint As IPoint, ByVal strText As String, ByVal pCallOut As ILineCallout) As IElement
        ' This builds a MARK text element with a callout background

        Dim pElement As IElement

        ' Create RGB Color
        Dim pRgbColor As IRgbColor
        pRgbColor = New RgbColor
        pRgbColor.Blue = 255
        pRgbColor.Red = 255
        pRgbColor.Green = 255
        'Create New Text Element
        Dim pTextElement As ITextElement
        pTextElement = New TextElement
        pElement = pTextElement
        pElement.Geometry = pPoint

        ' Create Font Object
        Dim pFont As stdole.IFontDisp
        pFont = New stdole.StdFont
        pFont.Name = "Arial"
        pFont.Bold = False
        pFont.Underline = False

        Dim pTextSymbol As IFormattedTextSymbol
        pTextSymbol = New TextSymbol
        pTextSymbol.Font = pFont
        pTextSymbol.Color = pRgbColor
        pTextSymbol.Size = 8
        pTextSymbol.VerticalAlignment = esriTextVerticalAlignment.esriTVATop
        pTextSymbol.HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
        pTextSymbol.Background = pCallOut
        pTextElement.Symbol = pTextSymbol
        pTextElement.Text = strText

        Return pTextElement

    End Function

    ''' <summary>
    ''' Returns the current GPS fix in map units, or Nothing when there is no fix.
    ''' </summary>
    Private Function GetGpsLocationInMapUnits() As IPoint
        'This will convert from GPS locations to map locations

        'Get the current point (from GPS) - test to see if it is a valid point
        Dim dLong As Double
        Dim dLat As Double
        dLong = g_GPSExt.RealTimeFeedManager.RealTimeFeed.CurrentPosition.longitude
        dLat = g_GPSExt.RealTimeFeedManager.RealTimeFeed.CurrentPosition.latitude

        'if both lat and long are equal to zero then assume no signal
        If dLong = 0 And dLat = 0 Then Return Nothing

        Dim gpsPt As IPoint
        gpsPt = New Point

        ' Use Geographic or Proj SR of map for changing the lat and long into X (Long or East) and Y (Lat or North)
        gpsPt.X = dLong
        gpsPt.Y = dLat
        gpsPt.SpatialReference = m_pSRg
        ' The GPS gives longitude and latitude in the frame's geographic system. The point is
        ' projected only when the frame is projected, so it ends up in the map's units.
        If sProj = "Proj" Then gpsPt.Project(m_pSRp) 'matches SR of frame since we are pulling from a different source

        Return gpsPt

    End Function

    ''' <summary>
    ''' If the fix is lost, pCurrentGPSPoint becomes Nothing here and the timer skips the bearing
    ''' update.
    ''' </summary>
    Private Sub UpDateGPSMarker()
        'delete the old point to update the display and create a new point
        pCurrentGPSPoint = GetGpsLocationInMapUnits()
        ' The old diamond goes first so only one GPS marker is shown.
        If Not pCurrentGPSElement Is Nothing Then
            pMapControlGraphicContainer.DeleteElement(pCurrentGPSElement)
            pCurrentGPSElement = Nothing
        End If
        If Not pCurrentGPSPoint Is Nothing Then pCurrentGPSElement = AddToGraphicContainer(pMapControlGraphicContainer, pCurrentGPSPoint, AxMapControl1.ActiveView, esriSimpleMarkerStyle.esriSMSDiamond, 10)
        'refresh the graphic container's area
        AxMapControl1.ActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, Nothing)

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'Every tick - 1 second - update the location of the GPS 
        UpDateGPSMarker()
        ' With no MARK or no fix, the bearing graphics are left as they are.
        If pMarkPoint Is Nothing Or pCurrentGPSPoint Is Nothing Then Exit Sub
        Dim iX As Integer
        Dim iY As Integer
        ' The MARK is turned into screen pixels so the 30 pixel offset can be added.
        AxMapControl1.FromMapPoint(pMarkPoint, iX, iY)
        ' Same 30 pixel offset as the mouse move handler, so the bearing line keeps one screen
        ' length whether it follows the cursor or the MARK.
        iX = iX + 30
        Dim pPoint1 As IPoint
        pPoint1 = AxMapControl1.ToMapPoint(iX, iY)
        UpdateBearingGraphics(pMarkPoint, pPoint1)
    End Sub

End Class
