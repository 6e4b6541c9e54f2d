' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The Editor ("ESRI Object Editor"): edit state and workspace, edit selection, operations, current task, sketch
' tool, snapping, edit properties and its events.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Editor

    ''' <summary>
    ''' Editor, tablet and topology extension imitations keep edit state, workspace, task and snap
    ''' agents in fields and write their actions to the host log. Both extensions hook
    ''' MapClass.SelectionChangedEvent: a selection change raises OnSelectionChanged only while
    ''' editing, and rebuilds the topology's selected edges only after TurnOn. FinishSketch runs the
    ''' current task between StartOperation and StopOperation, and for the cut task it splits the
    ''' selected polygons with NetTopologySuite.
    ''' </summary>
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


    Public Class EditTask
        Implements IEditTask
        Public Sub New(uniqueName As String)
            Me.UniqueName = uniqueName
        End Sub
        Public ReadOnly Property UniqueName As String Implements IEditTask.UniqueName
        ''' <summary>
        ''' The display name is the unique name here, whereas ArcMap's edit tasks carry a readable
        ''' name that differs from their unique name.
        ''' </summary>
        Public ReadOnly Property Name As String Implements IEditTask.Name
            Get
                Return UniqueName
            End Get
        End Property
    End Class

    ' The snap agent that snaps to the vertices of the edit sketch.
    Public Class SketchSnapAgentClass
        Implements ISnapAgent
        Public ReadOnly Property Name As String Implements ISnapAgent.Name
            Get
                Return "Edit sketch vertices"
            End Get
        End Property
    End Class

    Public Class SnappingWindowClass
        Implements ISnappingWindow
        Public Visible As Boolean
        Public Sub Show() Implements ISnappingWindow.Show
            Visible = True
        End Sub
        Public Sub Hide() Implements ISnappingWindow.Hide
            Visible = False
        End Sub
        ''' <summary>
        ''' Only a log line is written; no window contents are redrawn as ArcMap does.
        ''' </summary>
        Public Sub RefreshContents() Implements ISnappingWindow.RefreshContents
            ArcMapStandIn.HostLog.Add("snapping window refreshed")
        End Sub
    End Class

    ' The Editor's sketch tool.
    Public Class SketchToolClass
        Inherits ArcMapStandIn.BuiltInCommand
        Implements ISketchTool, ESRI.ArcGIS.SystemUI.ITool
        Public Sub New(id As String)
            MyBase.New(id)
        End Sub
        Public Property IsStreaming As Boolean Implements ISketchTool.IsStreaming
        Public ReadOnly Property Cursor As Integer Implements ESRI.ArcGIS.SystemUI.ITool.Cursor
            Get
                Return 0
            End Get
        End Property
        Public Function Deactivate() As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.Deactivate
            Return True
        End Function
        Public Function OnContextMenu(x As Integer, y As Integer) As Boolean Implements ESRI.ArcGIS.SystemUI.ITool.OnContextMenu
            Return False
        End Function
        Public Sub OnDblClick() Implements ESRI.ArcGIS.SystemUI.ITool.OnDblClick
        End Sub
        Public Sub OnKeyDown(keyCode As Integer, shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyDown
        End Sub
        Public Sub OnKeyUp(keyCode As Integer, shift As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnKeyUp
        End Sub
        ''' <summary>
        ''' Mouse and key handlers do nothing in this stub, while ArcMap's sketch tool adds vertices
        ''' and finishes the sketch from these events.
        ''' </summary>
        Public Sub OnMouseDown(button As Integer, shift As Integer, x As Integer, y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseDown
        End Sub
        Public Sub OnMouseMove(button As Integer, shift As Integer, x As Integer, y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseMove
        End Sub
        Public Sub OnMouseUp(button As Integer, shift As Integer, x As Integer, y As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.OnMouseUp
        End Sub
        Public Sub Refresh(hdc As Integer) Implements ESRI.ArcGIS.SystemUI.ITool.Refresh
        End Sub
    End Class

    ' The Editor extension ("ESRI Object Editor").
    Public Class EditorClass
        Implements ESRI.ArcGIS.esriSystem.IExtension, IEditor, IEditTaskSearch, IEditProperties, IEditProperties2, ISnapEnvironment, IEditEvents_Event, IEditEvents2_Event
        ' The edit tasks, by the unique names the parts ask for.
        Public Shared ReadOnly TaskNames As String() = {"GarciaUI_CutPolygonFeaturesTask", "TitusUI_AutoCompletePolygonTask", "LanrotraUI_ReshapeFeatureTask", "NordatoUI_ReshapeEdgeTask", "NordatoUI_ModifyEdgeTask"}
        Private ReadOnly m_app As ArcMapStandIn.MxApplication
        Private m_state As esriEditState
        Private m_workspace As IWorkspace
        Private ReadOnly m_agents As New List(Of ISnapAgent)
        Public ReadOnly SnappingWindow As New SnappingWindowClass()

        Public Event OnSelectionChanged As IEditEvents_OnSelectionChangedEventHandler Implements IEditEvents_Event.OnSelectionChanged
        Public Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler Implements IEditEvents_Event.OnSketchFinished
        Public Event OnStopOperation As IEditEvents2_OnStopOperationEventHandler Implements IEditEvents2_Event.OnStopOperation
        Public Event OnStartOperation As IEditEvents2_OnStartOperationEventHandler Implements IEditEvents2_Event.OnStartOperation

        Public Sub New(app As ArcMapStandIn.MxApplication)
            m_app = app
            AddHandler ESRI.ArcGIS.Carto.MapClass.SelectionChangedEvent, Sub() If m_state = esriEditState.esriStateEditing Then RaiseEvent OnSelectionChanged()
        End Sub

        Public ReadOnly Property Name As String Implements ESRI.ArcGIS.esriSystem.IExtension.Name
            Get
                Return "ESRI Object Editor"
            End Get
        End Property
        Public Sub Startup(ByRef initializationData As Object) Implements ESRI.ArcGIS.esriSystem.IExtension.Startup
        End Sub
        Public Sub Shutdown() Implements ESRI.ArcGIS.esriSystem.IExtension.Shutdown
        End Sub

        Public ReadOnly Property EditState As esriEditState Implements IEditor.EditState
            Get
                Return m_state
            End Get
        End Property
        Public ReadOnly Property EditWorkspace As IWorkspace Implements IEditor.EditWorkspace
            Get
                Return m_workspace
            End Get
        End Property
        Private m_task As IEditTask
        Public Property CurrentTask As IEditTask Implements IEditor.CurrentTask
            Get
                Return m_task
            End Get
            Set(value As IEditTask)
                m_task = value
                ArcMapStandIn.HostLog.Add("current task " & If(value Is Nothing, "(none)", value.UniqueName))
            End Set
        End Property

        ' The selected features of the layers whose data is in the edit workspace.
        Public ReadOnly Property EditSelection As IEnumFeature Implements IEditor.EditSelection
            Get
                Dim list As New List(Of IFeature)
                If m_state = esriEditState.esriStateEditing Then
                    For Each l In m_app.Doc.Map.FeatureLayers
                        If CType(l.FeatureClass, IDataset).Workspace IsNot m_workspace Then Continue For
                        For Each i In l.SelectedIds
                            list.Add(l.FeatureClass.GetFeature(i))
                        Next
                    Next
                End If
                Return New EnumFeature(list)
            End Get
        End Property
        Public ReadOnly Property SelectionCount As Integer Implements IEditor.SelectionCount
            Get
                Dim n = 0
                Dim e = EditSelection
                While e.Next() IsNot Nothing
                    n += 1
                End While
                Return n
            End Get
        End Property

        Public Sub StartEditing(workspace As IWorkspace) Implements IEditor.StartEditing
            If m_state = esriEditState.esriStateEditing Then Return
            CType(workspace, IWorkspaceEdit).StartEditing(True)
            m_workspace = workspace
            m_state = esriEditState.esriStateEditing
            ArcMapStandIn.HostLog.Add("start editing " & workspace.PathName)
        End Sub
        Public Sub StopEditing(saveChanges As Boolean) Implements IEditor.StopEditing
            If m_state <> esriEditState.esriStateEditing Then Return
            CType(m_workspace, IWorkspaceEdit).StopEditing(saveChanges)
            m_state = esriEditState.esriStateNotEditing
            ArcMapStandIn.HostLog.Add("stop editing, save " & saveChanges)
            m_workspace = Nothing
        End Sub
        Public Sub StartOperation() Implements IEditor.StartOperation
            CType(m_workspace, IWorkspaceEdit).StartEditOperation()
            RaiseEvent OnStartOperation()
        End Sub
        ''' <summary>
        ''' menuText is only passed on as the logged task name and is not used as the undo menu text
        ''' ArcMap shows.
        ''' </summary>
        Public Sub StopOperation(menuText As String) Implements IEditor.StopOperation
            CType(m_workspace, IWorkspaceEdit).StopEditOperation()
            RaiseEvent OnStopOperation()
        End Sub
        ''' <summary>
        ''' Only a UID whose value is esriEditor.SnappingWindow is recognised and everything else
        ''' gives Nothing, while ArcMap's Editor looks up any of its loaded editor extensions.
        ''' </summary>
        Public Function FindExtension(extensionID As UID) As Object Implements IEditor.FindExtension
            If String.Equals(CStr(extensionID.Value), "esriEditor.SnappingWindow", StringComparison.OrdinalIgnoreCase) Then Return SnappingWindow
            Return Nothing
        End Function

        Public ReadOnly Property TaskByUniqueName(name As String) As IEditTask Implements IEditTaskSearch.TaskByUniqueName
            Get
                ' Only the names in the fixed TaskNames list give a task, rather than the tasks
                ' registered with ArcMap.
                If TaskNames.Contains(name) Then Return New EditTask(name)
                Return Nothing
            End Get
        End Property

        Public Property StretchGeometry As Boolean Implements IEditProperties.StretchGeometry
        Public Property StreamTolerance As Double Implements IEditProperties.StreamTolerance
        Public Property StickyMoveTolerance As Integer Implements IEditProperties2.StickyMoveTolerance
        Public Property SnapTolerance As Double = 10 Implements ISnapEnvironment.SnapTolerance
        Public ReadOnly Property SnapAgentCount As Integer Implements ISnapEnvironment.SnapAgentCount
            Get
                Return m_agents.Count
            End Get
        End Property
        Public ReadOnly Property SnapAgent(index As Integer) As ISnapAgent Implements ISnapEnvironment.SnapAgent
            Get
                Return m_agents(index)
            End Get
        End Property
        Public Sub AddSnapAgent(agent As ISnapAgent) Implements ISnapEnvironment.AddSnapAgent
            m_agents.Add(agent)
        End Sub
        Public Sub RemoveSnapAgent(index As Integer) Implements ISnapEnvironment.RemoveSnapAgent
            m_agents.RemoveAt(index)
        End Sub

        ' A finished sketch: the current task runs on it inside an edit operation. The cut task splits each selected
        ' polygon along the sketch: the feature keeps the first piece, one new feature takes the others.
        Public Sub FinishSketch(sketch As IGeometry)
            StartOperation()
            Dim task = If(CurrentTask Is Nothing, "", CurrentTask.UniqueName)
            ArcMapStandIn.HostLog.Add("sketch finished, task " & task)
            If task = "GarciaUI_CutPolygonFeaturesTask" Then
                Dim line = GeometryBridge.ToNts(sketch)
                Dim e = EditSelection
                Dim f = e.Next()
                While f IsNot Nothing
                    Cut(f, line)
                    f = e.Next()
                End While
            End If
            RaiseEvent OnSketchFinished()
            StopOperation(task)
        End Sub

        Private Sub Cut(f As IFeature, line As NetTopologySuite.Geometries.Geometry)
            Dim poly = GeometryBridge.ToNts(f.Shape)
            If poly.Dimension <> NetTopologySuite.Geometries.Dimension.Surface OrElse Not line.Intersects(poly) Then Return
            Dim polygonizer As New NetTopologySuite.Operation.Polygonize.Polygonizer()
            polygonizer.Add(poly.Boundary.Union(line))
            Dim pieces = polygonizer.GetPolygons().Where(Function(p) poly.Contains(p.InteriorPoint)).ToList()
            If pieces.Count < 2 Then Return
            Dim sr = f.Shape.SpatialReference
            Dim fc = CType(f.Class, IFeatureClass)
            Dim rest As NetTopologySuite.Geometries.Geometry = pieces(1)
            If pieces.Count > 2 Then rest = poly.Factory.CreateMultiPolygon(pieces.Skip(1).Cast(Of NetTopologySuite.Geometries.Polygon)().ToArray())
            Dim created = fc.CreateFeature()
            For i = 0 To fc.Fields.FieldCount - 1
                Dim t = fc.Fields.Field(i).Type
                If t <> esriFieldType.esriFieldTypeOID AndAlso t <> esriFieldType.esriFieldTypeGeometry Then created.Value(i) = f.Value(i)
            Next
            created.Shape = GeometryBridge.FromNts(rest, sr)
            created.Store()
            f.Shape = GeometryBridge.FromNts(pieces(0), sr)
            f.Store()
            For Each l In m_app.Doc.Map.FeatureLayers
                If l.FeatureClass Is fc Then l.Add(created)
            Next
        End Sub
    End Class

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

    Public Class TabletExtClass
        Implements ITabletExt
        Public Property GeneralizeInk As Boolean Implements ITabletExt.GeneralizeInk
        Public Property ToolCommitType As ESRITPCToolCommitType Implements ITabletExt.ToolCommitType
    End Class

    ' The topology extension: the host's `topology on` gives it a map topology over the focus map's feature layers;
    ' then the edges of the selected features are the selected edges of its cache.
    Public Class TopologyExtensionClass
        Implements ITopologyExtension, ITopologyExtensionEvents_Event
        Private ReadOnly m_app As ArcMapStandIn.MxApplication
        Private m_topology As ESRI.ArcGIS.Geodatabase.TopologyCache
        Public Event OnTopologySelectionChanged As ITopologyExtensionEvents_OnTopologySelectionChangedEventHandler Implements ITopologyExtensionEvents_Event.OnTopologySelectionChanged

        Public Sub New(app As ArcMapStandIn.MxApplication)
            m_app = app
            AddHandler ESRI.ArcGIS.Carto.MapClass.SelectionChangedEvent, AddressOf SelectionChanged
        End Sub

        Public Sub TurnOn()
            m_topology = New ESRI.ArcGIS.Geodatabase.TopologyCache()
        End Sub

        Public ReadOnly Property CurrentTopology As Object Implements ITopologyExtension.CurrentTopology
            Get
                Return m_topology
            End Get
        End Property

        ''' <summary>
        ''' Each selected feature's whole boundary becomes one selected edge, while a real map
        ''' topology splits boundaries into edges shared between features.
        ''' </summary>
        Private Sub SelectionChanged()
            If m_topology Is Nothing Then Return
            m_topology.SelectedEdges.Clear()
            Dim e = CType(m_app.Doc.Map.FeatureSelection, ESRI.ArcGIS.Geodatabase.IEnumFeature)
            Dim f = e.Next()
            While f IsNot Nothing
                Dim boundary = ESRI.ArcGIS.Geometry.GeometryBridge.ToNts(f.Shape).Boundary
                m_topology.SelectedEdges.Add(ESRI.ArcGIS.Geometry.GeometryBridge.FromNts(boundary, f.Shape.SpatialReference))
                f = e.Next()
            End While
            RaiseEvent OnTopologySelectionChanged()
        End Sub
    End Class

End Namespace

