' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The GPS receiver: its current fix is the one the host's `gps LAT LON [ALT]` command set (0, 0 until then).
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.esriSystem

    Public Interface IExtensionManager
        Function FindExtension(nameOrID As Object) As IExtension
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Carto

    Public Structure esriGpsPositionInfo
        Public latitude As Double
        Public longitude As Double
        Public altitude As Double
    End Structure

    Public Interface IRealTimeFeed
        ReadOnly Property CurrentPosition As esriGpsPositionInfo
    End Interface

    Public Interface IRealTimeFeedManager
        ReadOnly Property RealTimeFeed As IRealTimeFeed
    End Interface

    Public Interface IGpsDisplayProperties
    End Interface

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IGpsExtension
        ReadOnly Property RealTimeFeedManager As IRealTimeFeedManager
    End Interface

    ' The host's GPS extension, its feed manager and its feed in one: the feed's position is the current fix.
    Public Class GpsExtensionClass
        Implements IExtension, IGpsExtension, IRealTimeFeedManager, IRealTimeFeed

        Public Shared Fix As esriGpsPositionInfo

        Public ReadOnly Property Name As String Implements IExtension.Name
            Get
                Return "GPS Extension"
            End Get
        End Property
        Public Sub Startup(ByRef initializationData As Object) Implements IExtension.Startup
        End Sub
        Public Sub Shutdown() Implements IExtension.Shutdown
        End Sub
        Public ReadOnly Property RealTimeFeedManager As IRealTimeFeedManager Implements IGpsExtension.RealTimeFeedManager
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property RealTimeFeed As IRealTimeFeed Implements IRealTimeFeedManager.RealTimeFeed
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property CurrentPosition As esriGpsPositionInfo Implements IRealTimeFeed.CurrentPosition
            Get
                Return Fix
            End Get
        End Property
    End Class

End Namespace

Namespace ArcMapStandIn

    ' The application finds its extensions by UID or name: the GPS extension, or an add-in extension.
    Partial Public Class MxApplication
        Implements IExtensionManager

        Public ReadOnly Gps As New GpsExtensionClass()

        Public Function FindExtension(nameOrID As Object) As IExtension Implements IExtensionManager.FindExtension
            Dim id = MxApplication.KeyOf(nameOrID).Item1
            If String.Equals(id, "esriArcMapUI.GpsExtension", StringComparison.OrdinalIgnoreCase) OrElse id = Gps.Name Then Return Gps
            Return TryCast(FindExtensionByName(id), IExtension)
        End Function
    End Class

End Namespace
