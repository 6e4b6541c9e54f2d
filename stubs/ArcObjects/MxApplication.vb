' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The ArcMap application and its document, started as ArcMap starts its add-ins.
Imports System.IO
Imports System.Reflection
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace ArcMapStandIn

    Public Class MxApplication
        Implements IApplication, IMxApplication, IDockableWindowManager

        Public Shared Current As MxApplication
        Public Shared ReadOnly PartAssemblies As String() = {"EditToolbar", "CALVATIA", "Launch3dView", "PedonAutoPopulation", "SollaRa"}

        Public ReadOnly Extensions As New List(Of Object)
        Public ReadOnly Bars As New List(Of CommandItem)
        Public ReadOnly Toolbars As New List(Of CommandItem)
        Public ReadOnly Doc As MxDocument
        Public ReadOnly Status As New StatusBar()
        Public ReadOnly TemplateList As New Templates()
        Private ReadOnly m_commands As New Dictionary(Of String, ICommand)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_standalone As New Dictionary(Of String, CommandItem)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_windows As New Dictionary(Of String, DockableWindow)(StringComparer.OrdinalIgnoreCase)
        Private m_currentTool As ICommandItem
        Public ReadOnly Editor As ESRI.ArcGIS.Editor.EditorClass
        Public ReadOnly Topology As ESRI.ArcGIS.EditorExt.TopologyExtensionClass
        ' The host's own extensions, by ProgID.
        Private ReadOnly m_hostExtensions As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Const SketchToolId As String = "{B479F48A-199D-11D1-9646-0000F8037368}"

        Private Sub New()
            Current = Me
            Doc = New MxDocument(Me)
            Editor = New ESRI.ArcGIS.Editor.EditorClass(Me)
            Topology = New ESRI.ArcGIS.EditorExt.TopologyExtensionClass(Me)
            m_hostExtensions("esriEditor.Editor") = Editor
            m_hostExtensions("esriEditorExt.TopologyExtension") = Topology
            m_hostExtensions("esriEditorExt.TabletExt") = New ESRI.ArcGIS.EditorExt.TabletExtClass()
        End Sub

        ' Starts the application as ArcMap does: loads the parts found beside this assembly (or in folder), starts
        ' every extension, builds every toolbar, opens a document with one layer a file, raises the open event.
        Public Shared Function Start(files As IEnumerable(Of String), Optional folder As String = Nothing) As MxApplication
            Dim app As New MxApplication()
            AppROTClass.Running.Add(app)
            If folder Is Nothing Then folder = AppDomain.CurrentDomain.BaseDirectory
            Dim loaded As New List(Of Assembly)
            For Each partName In PartAssemblies
                Dim partFile = Path.Combine(folder, partName & ".dll")
                If IO.File.Exists(partFile) Then loaded.Add(Assembly.LoadFrom(partFile))
            Next
            AddInClasses.Load(loaded)
            app.Extensions.Add(New ESRI.ArcGIS.EditorExt.ArcPadExtension())
            ' The host's own GPS extension starts with the add-ins' extensions, found by name or ProgID.
            If Not AddInClasses.Types.Contains(GetType(ESRI.ArcGIS.ArcMapUI.GpsExtension)) Then AddInClasses.Types.Add(GetType(ESRI.ArcGIS.ArcMapUI.GpsExtension))
            For Each f In files
                app.Doc.AddFile(f)
            Next
            app.TemplateList.Paths.Add(Path.Combine(Path.GetTempPath(), "Untitled.mxd"))
            For Each t In AddInClasses.OfKind(Of IExtension)()
                Dim ext = Activator.CreateInstance(t)
                app.Extensions.Add(ext)
                CType(ext, IExtension).Startup(CObj(app))
                ' Each extension is enabled, as one ticked in ArcMap's Extensions dialog.
                If TypeOf ext Is IExtensionConfig Then CType(ext, IExtensionConfig).State = esriExtensionState.esriESEnabled
            Next
            app.BuildToolbars()
            app.Doc.RaiseOpen()
            Return app
        End Function

        ' Each IToolBarDef class becomes a command bar, hidden until shown; a document that is opened builds them anew.
        Private Sub BuildToolbars()
            For Each old In Toolbars
                Bars.Remove(old)
            Next
            Toolbars.Clear()
            For Each t In AddInClasses.OfKind(Of IToolBarDef)()
                Dim def = CType(Activator.CreateInstance(t), IToolBarDef)
                Dim bar As New CommandItem(ProgIdOf(t), 0) With {.IsBar = True, .BarCaption = def.Caption}
                For i = 0 To def.ItemCount - 1
                    Dim item As New ItemDefinition()
                    def.GetItemInfo(i, item)
                    Dim c = NewItem(item.ID, item.SubType)
                    c.Parent = bar
                    bar.Items.Add(c)
                Next
                Bars.Add(bar)
                Toolbars.Add(bar)
            Next
            ' The commands of a loaded toolbar are made (and given the application) when it loads.
            For Each bar In Toolbars
                CreateCommands(bar)
            Next
        End Sub

        Private Shared Sub CreateCommands(bar As CommandItem)
            For Each item In bar.Items
                If item.IsBar Then CreateCommands(item) Else item.Command?.GetType()
            Next
        End Sub

        Public Shared Function ProgIdOf(t As Type) As String
            Dim p = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
            Return If(p Is Nothing, t.FullName, p.Value)
        End Function

        Friend Shared Function KeyOf(identifier As Object) As Tuple(Of String, Integer)
            Dim u = TryCast(identifier, IUID)
            If u IsNot Nothing Then Return Tuple.Create(CStr(u.Value), u.SubType)
            Return Tuple.Create(CStr(identifier), 0)
        End Function

        ' One command object an ID (and subtype) for the whole application, made when first asked for.
        Public Function GetCommand(id As String, subType As Integer) As ICommand
            Dim key = id & "|" & subType
            Dim cmd As ICommand = Nothing
            If m_commands.TryGetValue(key, cmd) Then Return cmd
            Dim t = AddInClasses.Find(id)
            If t IsNot Nothing Then
                cmd = TryCast(Activator.CreateInstance(t), ICommand)
                If cmd IsNot Nothing Then cmd.OnCreate(Me)
            ElseIf String.Equals(id, SketchToolId, StringComparison.OrdinalIgnoreCase) Then
                cmd = New ESRI.ArcGIS.Editor.SketchToolClass(id)
            ElseIf IsHostId(id) Then
                cmd = New BuiltInCommand(id)
            End If
            m_commands(key) = cmd
            Return cmd
        End Function

        ' Host items are named "esri…" ProgIDs or GUIDs; any other ID names an add-in class of a part that is not loaded.
        Private Shared Function IsHostId(id As String) As Boolean
            ' The esriCore library of the host's early versions is gone: its ids name nothing.
            If id.StartsWith("esriCore.", StringComparison.OrdinalIgnoreCase) Then Return False
            Return id.StartsWith("esri", StringComparison.OrdinalIgnoreCase) OrElse id.StartsWith("{")
        End Function

        Friend Function NewItem(id As String, subType As Integer) As CommandItem
            Dim item As New CommandItem(id, subType)
            Dim t = AddInClasses.Find(id)
            If t IsNot Nothing AndAlso GetType(IMenuDef).IsAssignableFrom(t) Then
                Dim def = CType(Activator.CreateInstance(t), IMenuDef)
                item.IsBar = True
                item.BarCaption = def.Caption
                For i = 0 To def.ItemCount - 1
                    Dim d As New ItemDefinition()
                    def.GetItemInfo(i, d)
                    Dim c = NewItem(d.ID, d.SubType)
                    c.Parent = item
                    item.Items.Add(c)
                Next
            End If
            Return item
        End Function

        Friend Function FindItem(id As String, subType As Integer, noCreate As Boolean) As CommandItem
            For Each b In Bars
                If String.Equals(b.ItemId, id, StringComparison.OrdinalIgnoreCase) Then Return b
            Next
            For Each b In Bars
                Dim i = b.FindItem(id, subType, True)
                If i IsNot Nothing Then Return i
            Next
            Dim key = id & "|" & subType
            Dim item As CommandItem = Nothing
            If m_standalone.TryGetValue(key, item) Then Return item
            If noCreate Then Return Nothing
            If AddInClasses.Find(id) Is Nothing AndAlso Not IsHostId(id) Then Return Nothing
            item = NewItem(id, subType)
            m_standalone(key) = item
            Return item
        End Function

        ' Runs an item as a click: a tool becomes the current tool, a command runs.
        Public Sub RunItem(item As CommandItem)
            Dim cmd = item.Command
            If cmd Is Nothing Then Return
            If TypeOf cmd Is ITool Then
                CurrentTool = item
            End If
            cmd.OnClick()
        End Sub

        ' A host built-in ran: it is logged, and the few with a plain effect on the map or the edit session do it.
        Public Overridable Sub RunBuiltIn(id As String)
            HostLog.Add("ran " & id)
            Select Case id.ToLowerInvariant()
                Case "esriarcmapui.clearselectioncommand"
                    Doc.FocusMap.ClearSelection()
                Case "esrieditor.starteditingcommand"
                    Dim first = Doc.Map.FeatureLayers.FirstOrDefault()
                    ' The first feature layer's workspace is taken without asking, and a map with
                    ' only raster layers starts no session. ArcMap lets the user choose when
                    ' layers come from several workspaces.
                    If first IsNot Nothing Then Editor.StartEditing(CType(first.FeatureClass, ESRI.ArcGIS.Geodatabase.IDataset).Workspace)
                Case "esrieditor.stopeditingcommand"
                    ' Edits are saved without asking, whereas ArcMap's Stop Editing asks the user
                    ' whether to save.
                    If Editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then Editor.StopEditing(True)
                Case "esrieditor.saveeditscommand"
                    If Editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                        ' Saving here stops the session and starts it again on the same workspace.
                        ' ArcMap's Save Edits keeps the session open.
                        Dim ws = Editor.EditWorkspace
                        Editor.StopEditing(True)
                        Editor.StartEditing(ws)
                    End If
            End Select
        End Sub

        Public ReadOnly Property Document As IDocument Implements IApplication.Document
            Get
                Return Doc
            End Get
        End Property
        Public ReadOnly Property StatusBar As IStatusBar Implements IApplication.StatusBar
            Get
                Return Status
            End Get
        End Property
        Public ReadOnly Property Templates As ITemplates Implements IApplication.Templates
            Get
                Return TemplateList
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IApplication.Name
            Get
                Return "ArcMap"
            End Get
        End Property
        Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
            Get
                Return m_currentTool
            End Get
            Set(value As ICommandItem)
                If m_currentTool IsNot Nothing AndAlso m_currentTool IsNot value Then
                    Dim old = TryCast(m_currentTool.Command, ITool)
                    ' The Boolean that Deactivate returns is ignored, and the new tool always
                    ' becomes current. ArcMap keeps a tool that refuses to deactivate.
                    If old IsNot Nothing Then old.Deactivate()
                End If
                m_currentTool = value
                HostLog.Add("current tool " & If(value Is Nothing, "(none)", CType(value, CommandItem).ItemId))
            End Set
        End Property
        Public Property Visible As Boolean = True Implements IApplication.Visible

        Public Function FindExtensionByName(extensionName As String) As IExtension Implements IApplication.FindExtensionByName
            ' Of the host's own extensions, only the editor and those in Extensions are found by
            ' name. The topology and tablet extensions are reached only through
            ' FindExtensionByCLSID, whereas ArcMap finds any loaded extension by name or CLSID.
            If extensionName = Editor.Name Then Return Editor
            For Each e In Extensions
                If TypeOf e Is IExtension AndAlso CType(e, IExtension).Name = extensionName Then Return e
            Next
            Return Nothing
        End Function

        Public Function FindExtensionByCLSID(extensionCLSID As UID) As Object Implements IApplication.FindExtensionByCLSID
            Dim id = CStr(extensionCLSID.Value)
            Dim hostExtension As Object = Nothing
            ' Host extensions are keyed by ProgID only, so a UID holding one of their GUIDs finds
            ' nothing here. ArcMap accepts either form.
            If m_hostExtensions.TryGetValue(id, hostExtension) Then Return hostExtension
            Dim t = AddInClasses.Find(id)
            For Each e In Extensions
                If e.GetType() Is t OrElse String.Equals(ProgIdOf(e.GetType()), id, StringComparison.OrdinalIgnoreCase) Then Return e
            Next
            Return Nothing
        End Function

        Public Sub NewDocument(selectTemplate As Boolean, Optional templatePath As String = "") Implements IApplication.NewDocument
            ' The call is only logged and announced: the map and layers stay as they are, and
            ' selectTemplate is ignored. ArcMap replaces the document with a new one made from the
            ' template.
            HostLog.Add("new document " & templatePath)
            Doc.RaiseNew()
        End Sub
        Public Sub OpenDocument(Optional path As String = "") Implements IApplication.OpenDocument
            ' No file is read, so the same map and layers remain; only the toolbars are rebuilt
            ' and OpenDocument fires. ArcMap loads the map document at path and asks for one when
            ' path is empty.
            HostLog.Add("open document " & path)
            BuildToolbars()
            Doc.RaiseOpen()
        End Sub
        Public Sub SaveDocument(Optional saveAsPath As String = "") Implements IApplication.SaveDocument
            ' Nothing is written, whereas ArcMap saves the document, to saveAsPath when it is
            ' given.
            HostLog.Add("save document " & saveAsPath)
        End Sub

        Public Sub Shutdown() Implements IApplication.Shutdown
            For Each e In Extensions
                If TypeOf e Is IExtension Then CType(e, IExtension).Shutdown()
            Next
            AppROTClass.Running.Remove(Me)
        End Sub

        Public Function GetDockableWindow(guid As UID) As IDockableWindow Implements IDockableWindowManager.GetDockableWindow
            Dim id = CStr(guid.Value)
            Dim w As DockableWindow = Nothing
            If m_windows.TryGetValue(id, w) Then Return w
            Dim t = AddInClasses.Find(id)
            If t IsNot Nothing AndAlso GetType(IDockableWindowDef).IsAssignableFrom(t) Then
                Dim def = CType(Activator.CreateInstance(t), IDockableWindowDef)
                def.OnCreate(Me)
                w = New DockableWindow(def)
            ElseIf IsHostId(id) Then
                w = New DockableWindow(New BuiltInWindow(id))
            Else
                Return Nothing
            End If
            m_windows(id) = w
            Return w
        End Function

        ''' <summary>
        ''' The body is empty and nothing is redrawn, whereas ArcMap repaints its window.
        ''' </summary>
        Public Sub RefreshWindow() Implements IApplication.RefreshWindow
        End Sub
    End Class

    Public Class ItemDefinition
        Implements IItemDef
        Public Property ID As String Implements IItemDef.ID
        Public Property Group As Boolean Implements IItemDef.Group
        Public Property SubType As Integer Implements IItemDef.SubType
    End Class

    ' A host dockable window (the table of contents, …): a plain empty form.
    Public Class BuiltInWindow
        Implements IDockableWindowDef
        Private ReadOnly m_id As String
        Private ReadOnly m_form As New System.Windows.Forms.Form()
        Public Sub New(id As String)
            m_id = id
            m_form.Text = id
        End Sub
        Public ReadOnly Property Caption As String Implements IDockableWindowDef.Caption
            Get
                Return m_id
            End Get
        End Property
        Public ReadOnly Property ChildHWND As Integer Implements IDockableWindowDef.ChildHWND
            Get
                Return m_form.Handle.ToInt32()
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IDockableWindowDef.Name
            Get
                Return m_id
            End Get
        End Property
        Public ReadOnly Property UserData As Object Implements IDockableWindowDef.UserData
            Get
                Return Nothing
            End Get
        End Property
        Public Sub OnCreate(hook As Object) Implements IDockableWindowDef.OnCreate
        End Sub
        Public Sub OnDestroy() Implements IDockableWindowDef.OnDestroy
        End Sub
    End Class

    Public Class MxDocument
        Implements IDocument, IMxDocument, IDocumentEvents_Event, IContentsView
        Private ReadOnly m_app As MxApplication
        Public ReadOnly Map As New MapClass()
        Public Selected As Object
        Public Property Title As String = "Untitled" Implements IDocument.Title

        Public Event OpenDocument As IDocumentEvents_OpenDocumentEventHandler Implements IDocumentEvents_Event.OpenDocument
        Public Event NewDocument As IDocumentEvents_NewDocumentEventHandler Implements IDocumentEvents_Event.NewDocument
        Public Event CloseDocument As IDocumentEvents_CloseDocumentEventHandler Implements IDocumentEvents_Event.CloseDocument

        Public Sub New(app As MxApplication)
            m_app = app
        End Sub

        Public Sub RaiseOpen()
            RaiseEvent OpenDocument()
        End Sub
        Public Sub RaiseNew()
            RaiseEvent NewDocument()
        End Sub

        ' A shapefile becomes a feature layer named after the file; a raster file (.asc, .tif, .img, .sid) or a
        ' GRID folder becomes a raster layer named after the file.
        Public Sub AddFile(file As String)
            Dim full = Path.GetFullPath(file)
            Dim name = Path.GetFileNameWithoutExtension(full)
            If full.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then
                Dim ws = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(Path.GetDirectoryName(full), 0), ESRI.ArcGIS.Geodatabase.IFeatureWorkspace)
                Dim layer As New FeatureLayerClass()
                layer.FeatureClass = ws.OpenFeatureClass(name)
                layer.Name = name
                Map.AddLayer(layer)
            ElseIf Directory.Exists(full) OrElse {".asc", ".tif", ".img", ".sid"}.Contains(Path.GetExtension(full).ToLowerInvariant()) Then
                Dim raster As New RasterLayerClass()
                raster.CreateFromFilePath(full)
                Map.AddLayer(raster)
            Else
                Throw New ArgumentException("Not a layer file: " & file)
            End If
        End Sub

        Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
            Get
                Return New CommandBars()
            End Get
        End Property
        Public ReadOnly Property Parent As IApplication Implements IDocument.Parent
            Get
                Return m_app
            End Get
        End Property
        Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
            Get
                Return Map
            End Get
        End Property
        Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView
            Get
                Return Map
            End Get
        End Property
        Public ReadOnly Property SelectedLayer As ILayer Implements IMxDocument.SelectedLayer
            Get
                Return TryCast(Selected, ILayer)
            End Get
        End Property
        Public ReadOnly Property SelectedItem As Object Implements IMxDocument.SelectedItem, IContentsView.SelectedItem
            Get
                Return Selected
            End Get
        End Property

        ' The table of contents is the document's only contents view.
        Public ReadOnly Property ContentsView(index As Integer) As IContentsView Implements IMxDocument.ContentsView
            Get
                ' index is ignored here, whereas in ArcMap the index picks one of several contents
                ' views.
                Return Me
            End Get
        End Property
    End Class

End Namespace
