' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The Editor ("ESRI Object Editor"): edit state and workspace, edit selection, operations, current task, sketch
' tool, snapping, edit properties and its events.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Editor

    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
        esriStateEditingUnfocused = 2
    End Enum

    Public Interface IEditTask
        ReadOnly Property Name As String
        ReadOnly Property UniqueName As String
    End Interface

    Public Interface IEditTaskSearch
        ReadOnly Property TaskByUniqueName(name As String) As IEditTask
    End Interface

    Public Interface IEditor
        ReadOnly Property EditState As esriEditState
        ReadOnly Property EditWorkspace As IWorkspace
        Property CurrentTask As IEditTask
        ReadOnly Property EditSelection As IEnumFeature
        ReadOnly Property SelectionCount As Integer
        Sub StartEditing(workspace As IWorkspace)
        Sub StopEditing(saveChanges As Boolean)
        Sub StartOperation()
        Sub StopOperation(menuText As String)
        Sub AbortOperation()
        Function FindExtension(extensionID As UID) As Object
    End Interface

    Public Interface IEditProperties
        Property StretchGeometry As Boolean
        Property StreamTolerance As Double
    End Interface

    Public Interface IEditProperties2
        Property StickyMoveTolerance As Integer
    End Interface

    Public Interface ISnapAgent
        ReadOnly Property Name As String
    End Interface

    Public Interface ISnapEnvironment
        Property SnapTolerance As Double
        ReadOnly Property SnapAgentCount As Integer
        ReadOnly Property SnapAgent(index As Integer) As ISnapAgent
        Sub AddSnapAgent(agent As ISnapAgent)
        Sub RemoveSnapAgent(index As Integer)
    End Interface

    Public Interface ISnappingWindow
        Sub Show()
        Sub Hide()
        Sub RefreshContents()
    End Interface

    Public Interface ISketchTool
        Property IsStreaming As Boolean
    End Interface

    Public Delegate Sub IEditEvents_OnSelectionChangedEventHandler()
    Public Delegate Sub IEditEvents_OnSketchFinishedEventHandler()
    Public Delegate Sub IEditEvents2_OnStopOperationEventHandler()
    Public Delegate Sub IEditEvents2_OnStartOperationEventHandler()

    Public Interface IEditEvents_Event
        Event OnSelectionChanged As IEditEvents_OnSelectionChangedEventHandler
        Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler
    End Interface

    Public Interface IEditEvents2_Event
        Event OnStopOperation As IEditEvents2_OnStopOperationEventHandler
        Event OnStartOperation As IEditEvents2_OnStartOperationEventHandler
    End Interface

End Namespace

Namespace ESRI.ArcGIS.EditorExt

    Public Enum ESRITPCToolCommitType
        ETPC_Manual = 0
        ETPC_Automatic = 1
    End Enum

    Public Interface ITabletExt
        Property GeneralizeInk As Boolean
        Property ToolCommitType As ESRITPCToolCommitType
    End Interface

    Public Interface ITopologyExtension
        ReadOnly Property CurrentTopology As Object
    End Interface

    Public Delegate Sub ITopologyExtensionEvents_OnTopologySelectionChangedEventHandler()

    Public Interface ITopologyExtensionEvents_Event
        Event OnTopologySelectionChanged As ITopologyExtensionEvents_OnTopologySelectionChangedEventHandler
    End Interface

End Namespace
