' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The map control: a WinForms control holding a map and its graphics, raising its mouse events with map
' coordinates (MouseDownAt, MouseMoveAt). It draws nothing.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.TOCControl

Namespace ESRI.ArcGIS.TOCControl

    Public Enum esriControlsMousePointer
        esriPointerDefault = 0
        esriPointerCrosshair = 2
    End Enum

End Namespace

Namespace ESRI.ArcGIS.MapControl

    Public Class IMapControlEvents2_OnMouseDownEvent
        Public button, shift, x, y As Integer
        Public mapX, mapY As Double
        Public Sub New(button As Integer, shift As Integer, x As Integer, y As Integer, mapX As Double, mapY As Double)
            Me.button = button : Me.shift = shift : Me.x = x : Me.y = y : Me.mapX = mapX : Me.mapY = mapY
        End Sub
    End Class

    Public Class IMapControlEvents2_OnMouseMoveEvent
        Public button, shift, x, y As Integer
        Public mapX, mapY As Double
        Public Sub New(button As Integer, shift As Integer, x As Integer, y As Integer, mapX As Double, mapY As Double)
            Me.button = button : Me.shift = shift : Me.x = x : Me.y = y : Me.mapX = mapX : Me.mapY = mapY
        End Sub
    End Class

    Public Delegate Sub IMapControlEvents2_OnMouseDownEventHandler(sender As Object, e As IMapControlEvents2_OnMouseDownEvent)
    Public Delegate Sub IMapControlEvents2_OnMouseMoveEventHandler(sender As Object, e As IMapControlEvents2_OnMouseMoveEvent)

    Public Class AxMapControl
        Inherits Control
        Implements ISupportInitialize

        Private m_map As IMap = New MapClass()

        Public Event OnMouseDown As IMapControlEvents2_OnMouseDownEventHandler
        Public Event OnMouseMove As IMapControlEvents2_OnMouseMoveEventHandler

        Public Property OcxState As AxHost.State
        ''' <summary>
        ''' The pointer is only stored and the cursor over the control never changes. The ArcGIS map
        ''' control shows the chosen pointer.
        ''' </summary>
        Public Property MousePointer As esriControlsMousePointer

        Public Property Map As IMap
            Get
                Return m_map
            End Get
            Set(value As IMap)
                m_map = value
            End Set
        End Property

        Public ReadOnly Property ActiveView As IActiveView
            Get
                Return CType(m_map, IActiveView)
            End Get
        End Property

        Public Function ToMapPoint(x As Integer, y As Integer) As IPoint
            Return ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(x, y)
        End Function

        Public Sub FromMapPoint(pt As IPoint, ByRef x As Integer, ByRef y As Integer)
            ActiveView.ScreenDisplay.DisplayTransformation.FromMapPoint(pt, x, y)
        End Sub

        ' A user presses the left button over the map at this map point.
        Public Sub MouseDownAt(mapX As Double, mapY As Double)
            Dim x, y As Integer
            FromMapPoint(PointAt(mapX, mapY), x, y)
            ' This is always a left press with no Shift, Ctrl or Alt, and no release event
            ' follows. The ArcGIS control raises OnMouseUp when the button is let go.
            RaiseEvent OnMouseDown(Me, New IMapControlEvents2_OnMouseDownEvent(1, 0, x, y, mapX, mapY))
        End Sub

        ' A user moves the mouse over the map to this map point.
        Public Sub MouseMoveAt(mapX As Double, mapY As Double)
            Dim x, y As Integer
            FromMapPoint(PointAt(mapX, mapY), x, y)
            RaiseEvent OnMouseMove(Me, New IMapControlEvents2_OnMouseMoveEvent(0, 0, x, y, mapX, mapY))
        End Sub

        Private Shared Function PointAt(x As Double, y As Double) As IPoint
            Dim p As IPoint = New PointClass()
            p.PutCoords(x, y)
            Return p
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
