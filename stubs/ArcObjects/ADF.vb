' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
Imports System.Drawing
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.ADF.BaseClasses

    Public MustInherit Class BaseCommand
        Implements ICommand
        Protected m_bitmap As Bitmap
        Protected m_caption As String
        Protected m_category As String
        Protected m_message As String
        Protected m_name As String
        Protected m_toolTip As String
        Protected m_enabled As Boolean = True
        Protected m_checked As Boolean

        ''' <summary>
        ''' This stub always returns 0 and never reads m_bitmap, so the bitmap a command loads in
        ''' its constructor never reaches the host. The ArcObjects BaseCommand returns a handle to
        ''' that bitmap.
        ''' </summary>
        Public Overridable ReadOnly Property Bitmap As Integer Implements ICommand.Bitmap
            Get
                Return 0
            End Get
        End Property
        Public Overridable ReadOnly Property Caption As String Implements ICommand.Caption
            Get
                Return m_caption
            End Get
        End Property
        Public Overridable ReadOnly Property Category As String Implements ICommand.Category
            Get
                Return m_category
            End Get
        End Property
        Public Overridable ReadOnly Property Checked As Boolean Implements ICommand.Checked
            Get
                Return m_checked
            End Get
        End Property
        Public Overridable ReadOnly Property Enabled As Boolean Implements ICommand.Enabled
            Get
                Return m_enabled
            End Get
        End Property
        Public Overridable ReadOnly Property Message As String Implements ICommand.Message
            Get
                Return m_message
            End Get
        End Property
        Public Overridable ReadOnly Property Name As String Implements ICommand.Name
            Get
                Return m_name
            End Get
        End Property
        Public Overridable ReadOnly Property Tooltip As String Implements ICommand.Tooltip
            Get
                Return m_toolTip
            End Get
        End Property
        Public Overridable Sub OnClick() Implements ICommand.OnClick
        End Sub
        Public MustOverride Sub OnCreate(hook As Object) Implements ICommand.OnCreate
    End Class

    Public MustInherit Class BaseTool
        Inherits BaseCommand
        Implements ITool
        Protected m_cursor As System.Windows.Forms.Cursor

        ''' <summary>
        ''' This stub always returns 0 and ignores m_cursor. The ArcObjects BaseTool returns the
        ''' handle of the cursor that a tool sets.
        ''' </summary>
        Public Overridable ReadOnly Property Cursor As Integer Implements ITool.Cursor
            Get
                Return 0
            End Get
        End Property
        Public Overridable Function Deactivate() As Boolean Implements ITool.Deactivate
            Return True
        End Function
        Public Overridable Function OnContextMenu(x As Integer, y As Integer) As Boolean Implements ITool.OnContextMenu
            Return False
        End Function
        Public Overridable Sub OnDblClick() Implements ITool.OnDblClick
        End Sub
        Public Overridable Sub OnKeyDown(keyCode As Integer, shift As Integer) Implements ITool.OnKeyDown
        End Sub
        Public Overridable Sub OnKeyUp(keyCode As Integer, shift As Integer) Implements ITool.OnKeyUp
        End Sub
        Public Overridable Sub OnMouseDown(Button As Integer, Shift As Integer, X As Integer, Y As Integer) Implements ITool.OnMouseDown
        End Sub
        Public Overridable Sub OnMouseMove(Button As Integer, Shift As Integer, X As Integer, Y As Integer) Implements ITool.OnMouseMove
        End Sub
        Public Overridable Sub OnMouseUp(Button As Integer, Shift As Integer, X As Integer, Y As Integer) Implements ITool.OnMouseUp
        End Sub
        Public Overridable Sub Refresh(hdc As Integer) Implements ITool.Refresh
        End Sub
    End Class

    Public MustInherit Class BaseMenu
        Implements IMenuDef
        Private ReadOnly m_items As New List(Of String)

        Protected Sub AddItem(progId As String)
            m_items.Add(progId)
        End Sub
        Public MustOverride ReadOnly Property Caption As String Implements IMenuDef.Caption
        Public MustOverride ReadOnly Property Name As String Implements IMenuDef.Name
        Public ReadOnly Property ItemCount As Integer Implements IMenuDef.ItemCount
            Get
                Return m_items.Count
            End Get
        End Property
        Public Sub GetItemInfo(pos As Integer, itemDef As IItemDef) Implements IMenuDef.GetItemInfo
            itemDef.ID = m_items(pos)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.ADF.CATIDs
    ' Component-category registration writes to the Windows registry, which this machine does not have:
    ' each category takes the key and keeps nothing.
    Public Class ComponentCategory
        Public Shared Sub Register(regKey As String)
        End Sub
        Public Shared Sub Unregister(regKey As String)
        End Sub
    End Class
    Public NotInheritable Class MxCommands : Inherits ComponentCategory : End Class
    Public NotInheritable Class MxCommandBars : Inherits ComponentCategory : End Class
    Public NotInheritable Class MxExtension : Inherits ComponentCategory : End Class
    Public NotInheritable Class MxDockableWindows : Inherits ComponentCategory : End Class
    Public NotInheritable Class SxCommands : Inherits ComponentCategory : End Class
    Public NotInheritable Class ControlsCommands : Inherits ComponentCategory : End Class
End Namespace
