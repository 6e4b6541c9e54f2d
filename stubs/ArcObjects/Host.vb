' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The ArcMap host: application, document, command bars, dockable windows, status bar and the log of the
' host's own built-in items.
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace ArcMapStandIn

    ' What the host's own built-in items (commands, tasks, dialogs, other programs) did, for the `log` command.
    Public NotInheritable Class HostLog
        Private Shared ReadOnly m_lines As New List(Of String)
        Public Shared Sub Add(line As String)
            SyncLock m_lines
                m_lines.Add(line)
            End SyncLock
        End Sub
        Public Shared Function Take() As List(Of String)
            SyncLock m_lines
                Dim copy As New List(Of String)(m_lines)
                m_lines.Clear()
                Return copy
            End SyncLock
        End Function
    End Class

    ' The add-in classes of the loaded parts, found by ProgID, class name or GUID, as COM would find them.
    Public NotInheritable Class AddInClasses
        Public Shared ReadOnly Types As New List(Of Type)

        Public Shared Sub Load(assemblies As IEnumerable(Of Assembly))
            For Each a In assemblies
                For Each t In a.GetExportedTypes()
                    If t.IsClass AndAlso Not t.IsAbstract AndAlso Not Types.Contains(t) Then Types.Add(t)
                Next
            Next
        End Sub

        Public Shared Function Find(id As String) As Type
            If String.IsNullOrEmpty(id) Then Return Nothing
            Dim key = id.Trim("{"c, "}"c)
            For Each t In Types
                ' A class marked ComVisible(false) is not registered with COM, so nothing finds it.
                Dim v = CType(Attribute.GetCustomAttribute(t, GetType(ComVisibleAttribute)), ComVisibleAttribute)
                ' Only the class's own ComVisible attribute is read, so a class in an assembly
                ' marked ComVisible(False) as a whole is still found here. COM registration leaves
                ' such a class out unless the class itself is marked ComVisible(True).
                If v IsNot Nothing AndAlso Not v.Value Then Continue For
                Dim p = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
                If p IsNot Nothing AndAlso String.Equals(p.Value, id, StringComparison.OrdinalIgnoreCase) Then Return t
                If String.Equals(t.FullName, id, StringComparison.OrdinalIgnoreCase) Then Return t
                Dim g = CType(Attribute.GetCustomAttribute(t, GetType(GuidAttribute)), GuidAttribute)
                If g IsNot Nothing AndAlso String.Equals(g.Value, key, StringComparison.OrdinalIgnoreCase) Then Return t
                Dim c = CType(Attribute.GetCustomAttribute(t, GetType(Microsoft.VisualBasic.ComClassAttribute)), Microsoft.VisualBasic.ComClassAttribute)
                If c IsNot Nothing AndAlso String.Equals(c.ClassID, key, StringComparison.OrdinalIgnoreCase) Then Return t
            Next
            Return Nothing
        End Function

        Public Shared Function OfKind(Of T)() As List(Of Type)
            Return Types.Where(Function(x) GetType(T).IsAssignableFrom(x) AndAlso x.GetConstructor(Type.EmptyTypes) IsNot Nothing).ToList()
        End Function
    End Class

    ' A host built-in item (command, tool, menu or bar) named by ProgID or GUID: running it is logged.
    Public Class BuiltInCommand
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
        Public Sub New(id As String)
            m_caption = id
            m_name = id
            m_category = "Host"
        End Sub
        Public Overrides Sub OnClick()
            ' Only the few IDs that MxApplication.RunBuiltIn lists change anything beyond the log
            ' line. In ArcMap, each built-in command carries out its own action.
            MxApplication.Current.RunBuiltIn(m_name)
        End Sub
        Public Overrides Sub OnCreate(hook As Object)
        End Sub
    End Class

    ' A command item, and also a command bar or menu: add-in toolbars and menus, and the host's built-in bars.
    Public Class CommandItem
        Implements ICommandBar
        Public ReadOnly ItemId As String
        Public ReadOnly SubType As Integer
        Public ReadOnly Items As New List(Of CommandItem)
        Public Parent As CommandItem
        Public BarCaption As String
        Public Visible As Boolean
        Public DockSide As esriDockFlags
        Public IsBar As Boolean
        Private m_command As ICommand

        Public Sub New(id As String, subType As Integer)
            Me.ItemId = id
            Me.SubType = subType
        End Sub

        Public ReadOnly Property Command As ICommand Implements ICommandItem.Command
            Get
                If m_command Is Nothing AndAlso Not IsBar Then m_command = MxApplication.Current.GetCommand(ItemId, SubType)
                Return m_command
            End Get
        End Property

        Public ReadOnly Property Caption As String Implements ICommandItem.Caption
            Get
                If IsBar Then Return BarCaption
                Return If(Command Is Nothing, ItemId, Command.Caption)
            End Get
        End Property

        Public ReadOnly Property ID As UID Implements ICommandItem.ID
            Get
                Dim u As UID = New UIDClass()
                u.Value = ItemId
                u.SubType = SubType
                Return u
            End Get
        End Property

        Public Sub Execute() Implements ICommandItem.Execute
            MxApplication.Current.RunItem(Me)
        End Sub

        Public Sub Delete() Implements ICommandItem.Delete
            If Parent IsNot Nothing Then Parent.Items.Remove(Me)
            Parent = Nothing
        End Sub

        Public ReadOnly Property Count As Integer Implements ICommandBar.Count
            Get
                Return Items.Count
            End Get
        End Property

        Public Function Find(identifier As Object, Optional noRecurse As Boolean = False) As ICommandItem Implements ICommandBar.Find
            Dim key = MxApplication.KeyOf(identifier)
            Return FindItem(key.Item1, key.Item2, Not noRecurse)
        End Function

        Friend Function FindItem(id As String, subType As Integer, recurse As Boolean) As CommandItem
            For Each i In Items
                If String.Equals(i.ItemId, id, StringComparison.OrdinalIgnoreCase) AndAlso i.SubType = subType Then Return i
                If recurse Then
                    Dim inner = i.FindItem(id, subType, True)
                    If inner IsNot Nothing Then Return inner
                End If
            Next
            Return Nothing
        End Function

        Public Function Add(identifier As Object, Optional ByRef index As Object = Nothing) As ICommandItem Implements ICommandBar.Add
            Dim key = MxApplication.KeyOf(identifier)
            Dim item = MxApplication.Current.NewItem(key.Item1, key.Item2)
            item.Parent = Me
            If TypeOf index Is Integer AndAlso CInt(index) >= 0 AndAlso CInt(index) < Items.Count Then
                Items.Insert(CInt(index), item)
            Else
                Items.Add(item)
            End If
            Return item
        End Function

        Public Sub Dock(dockFlags As esriDockFlags, Optional referenceBar As ICommandBar = Nothing) Implements ICommandBar.Dock
            ' referenceBar is ignored and nothing moves: only Visible and DockSide are recorded.
            ' ArcMap docks the bar beside referenceBar when one is given.
            If dockFlags = esriDockFlags.esriDockHide Then
                Visible = False
            Else
                Visible = True
                DockSide = dockFlags
            End If
        End Sub

        Public Function IsVisible() As Boolean Implements ICommandBar.IsVisible
            Return Visible
        End Function
    End Class

    Public Class CommandBars
        Implements ICommandBars
        Public Function Find(identifier As Object, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem Implements ICommandBars.Find
            Dim key = MxApplication.KeyOf(identifier)
            ' noRecurse is ignored, because MxApplication.FindItem always searches inside every
            ' bar and nested menu. ArcMap looks only at top-level items when noRecurse is True.
            Return MxApplication.Current.FindItem(key.Item1, key.Item2, noCreate)
        End Function
    End Class

    Public Class Templates
        Implements ITemplates
        Public ReadOnly Paths As New List(Of String)
        Public ReadOnly Property Count As Integer Implements ITemplates.Count
            Get
                Return Paths.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As String Implements ITemplates.Item
            Get
                Return Paths(index)
            End Get
        End Property
    End Class

    Public Class StatusBar
        Implements IStatusBar, IStepProgressor
        Private m_messages As New Dictionary(Of Integer, String)
        Public ProgressVisible As Boolean
        Public Property Position As Integer Implements IStepProgressor.Position
        Public Property StepValue As Integer Implements IStepProgressor.StepValue
        Public Sub [Step]() Implements IStepProgressor.Step
            Position += StepValue
        End Sub
        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer Implements IStepProgressor.MaxRange
        Public Property ProgressMessage As String Implements IStepProgressor.Message
        Public ReadOnly Property ProgressBar As IStepProgressor Implements IStatusBar.ProgressBar
            Get
                Return Me
            End Get
        End Property
        Public Property Message(pane As Integer) As String Implements IStatusBar.Message
            Get
                Dim m As String = Nothing
                m_messages.TryGetValue(pane, m)
                Return m
            End Get
            Set(value As String)
                m_messages(pane) = value
            End Set
        End Property
        Public Sub ShowProgressBar(message As String, min As Integer, max As Integer, stepValue As Integer, onePanel As Boolean) Implements IStatusBar.ShowProgressBar
            ProgressMessage = message : MinRange = min : MaxRange = max : Me.StepValue = stepValue : Position = min
            ProgressVisible = True
        End Sub
        Public Sub StepProgressBar() Implements IStatusBar.StepProgressBar
            [Step]()
        End Sub
        Public Sub HideProgressBar() Implements IStatusBar.HideProgressBar
            ProgressVisible = False
        End Sub
    End Class

    ' A dockable window shows the form whose handle its definition gives.
    Public Class DockableWindow
        Implements IDockableWindow
        Public ReadOnly Definition As IDockableWindowDef
        Public Sub New(def As IDockableWindowDef)
            Definition = def
        End Sub
        Public ReadOnly Property Form As Control
            Get
                ' Control.FromHandle returns Nothing for a window that is not a WinForms control,
                ' so such a definition is never shown or reported visible here. ArcMap hosts any
                ' child window handle.
                Return Control.FromHandle(New IntPtr(Definition.ChildHWND))
            End Get
        End Property
        Public ReadOnly Property Caption As String Implements IDockableWindow.Caption
            Get
                Return Definition.Caption
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IDockableWindow.Name
            Get
                Return Definition.Name
            End Get
        End Property
        Public ReadOnly Property UserData As Object Implements IDockableWindow.UserData
            Get
                Return Definition.UserData
            End Get
        End Property
        Public Sub Show(show As Boolean) Implements IDockableWindow.Show
            Dim f = Form
            If f Is Nothing Then Return
            If show Then f.Show() Else f.Hide()
        End Sub
        Public Function IsVisible() As Boolean Implements IDockableWindow.IsVisible
            Dim f = Form
            Return f IsNot Nothing AndAlso f.Visible
        End Function
        Public Sub Dock(dockFlags As esriDockFlags) Implements IDockableWindow.Dock
            ' Any flag other than esriDockHide only shows the form, and the side is not kept.
            ' ArcMap docks or floats the window as the flag says.
            Show(dockFlags <> esriDockFlags.esriDockHide)
        End Sub
    End Class

    ' The toolbar list of the host ("esriFramework.ToolbarContextMenuItems"): one item a toolbar, checked when visible.
    <ProgId("esriFramework.ToolbarContextMenuItems")>
    Public Class ToolbarContextMenuItems
        Implements IMultiItem
        Private m_bars As New List(Of CommandItem)
        Public ReadOnly Property Caption As String Implements IMultiItem.Caption
            Get
                Return "Toolbars"
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IMultiItem.Name
            Get
                Return "ToolbarContextMenuItems"
            End Get
        End Property
        Public ReadOnly Property ItemCaption(index As Integer) As String Implements IMultiItem.ItemCaption
            Get
                Return m_bars(index).BarCaption
            End Get
        End Property
        Public ReadOnly Property ItemChecked(index As Integer) As Boolean Implements IMultiItem.ItemChecked
            Get
                Return m_bars(index).Visible
            End Get
        End Property
        Public Function OnPopup(hook As Object) As Integer Implements IMultiItem.OnPopup
            m_bars = MxApplication.Current.Toolbars.ToList()
            Return m_bars.Count
        End Function
        Public Sub OnItemClick(index As Integer) Implements IMultiItem.OnItemClick
            m_bars(index).Visible = Not m_bars(index).Visible
        End Sub
    End Class

End Namespace
