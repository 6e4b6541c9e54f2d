' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The GPS receiver: one current fix, set by the host (`gps LAT LON [ALT]`), read through the GPS extension's
' real-time feed in WGS84 degrees.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.esriSystem

    Public Interface IExtensionManager
        Function FindExtension(nameOrID As Object) As IExtension
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Carto

    Public Enum esriGpsConnectionStatus
        esriGpsConnectionStatusNoSignal = 2
        esriGpsConnectionStatusReceiving = 4
    End Enum

    ' altitudeValid is 0 while the fix has no altitude.
    Public Structure esriGpsPositionInfo
        Public latitude As Double
        Public longitude As Double
        Public altitude As Double
        Public altitudeValid As Integer
    End Structure

    Public Interface IRealTimeFeed
        ReadOnly Property CurrentPosition As esriGpsPositionInfo
        ReadOnly Property Status As esriGpsConnectionStatus
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IGpsDisplayProperties
    End Interface

    Public Interface IRealTimeFeedManager
        Property Map As IMap
        ReadOnly Property RealTimeFeed As IRealTimeFeed
    End Interface

    ' The receiver's feed; Fix is what the host's `gps` command set last.
    Public Class GpsFeed
        Implements IRealTimeFeed, IRealTimeFeedManager
        Public Shared Fix As esriGpsPositionInfo
        Public Shared HasFix As Boolean

        Public Shared Sub SetFix(latitude As Double, longitude As Double, Optional altitude As Double? = Nothing)
            Fix = New esriGpsPositionInfo With {.latitude = latitude, .longitude = longitude,
                .altitude = altitude.GetValueOrDefault(), .altitudeValid = If(altitude.HasValue, 1, 0)}
            ' HasFix is false for a fix at exactly latitude 0 and longitude 0, so Status then
            ' reports no signal for it; in ArcObjects the status comes from the receiver
            ' connection, not from the coordinates.
            HasFix = latitude <> 0 OrElse longitude <> 0
        End Sub

        Public ReadOnly Property CurrentPosition As esriGpsPositionInfo Implements IRealTimeFeed.CurrentPosition
            Get
                Return Fix
            End Get
        End Property
        Public ReadOnly Property Status As esriGpsConnectionStatus Implements IRealTimeFeed.Status
            Get
                Return If(HasFix, esriGpsConnectionStatus.esriGpsConnectionStatusReceiving, esriGpsConnectionStatus.esriGpsConnectionStatusNoSignal)
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IRealTimeFeed.SpatialReference
            Get
                Return New SpatialReferenceEnvironmentClass().CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
            End Get
        End Property
        Public Property Map As IMap Implements IRealTimeFeedManager.Map
        Public ReadOnly Property RealTimeFeed As IRealTimeFeed Implements IRealTimeFeedManager.RealTimeFeed
            Get
                Return Me
            End Get
        End Property
    End Class

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IGpsExtension
        ReadOnly Property RealTimeFeedManager As IRealTimeFeedManager
    End Interface

    ' The host's GPS extension, started with the add-ins' extensions.
    <ProgId("esriArcMapUI.GpsExtension")>
    Public Class GpsExtension
        Implements IGpsExtension, IExtension
        Private ReadOnly m_feed As New GpsFeed()
        Public ReadOnly Property RealTimeFeedManager As IRealTimeFeedManager Implements IGpsExtension.RealTimeFeedManager
            Get
                Return m_feed
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IExtension.Name
            Get
                Return "GPS Extension"
            End Get
        End Property
        Public Sub Startup(ByRef initializationData As Object) Implements IExtension.Startup
        End Sub
        Public Sub Shutdown() Implements IExtension.Shutdown
        End Sub
    End Class

End Namespace

Namespace ArcMapStandIn

    ' The application finds its extensions by UID or name: the GPS extension, or an add-in extension.
    Partial Public Class MxApplication
        Implements IExtensionManager

        Public Function FindExtension(nameOrID As Object) As IExtension Implements IExtensionManager.FindExtension
            Dim id = MxApplication.KeyOf(nameOrID).Item1
            Dim byId = TryCast(FindExtensionByCLSID(New UIDClass() With {.Value = id}), IExtension)
            Return If(byId, FindExtensionByName(id))
        End Function
    End Class

End Namespace
