' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
Namespace ESRI.ArcGIS.SystemUI

    ''' <summary>
    ''' Lacks the HelpFile and HelpContextID members of the ArcObjects interface, so a class built
    ''' on it need not supply them.
    ''' </summary>
    Public Interface ICommand
        ReadOnly Property Bitmap As Integer
        ReadOnly Property Caption As String
        ReadOnly Property Category As String
        ReadOnly Property Checked As Boolean
        ReadOnly Property Enabled As Boolean
        ReadOnly Property Message As String
        ReadOnly Property Name As String
        ReadOnly Property Tooltip As String
        Sub OnClick()
        Sub OnCreate(hook As Object)
    End Interface

    Public Interface ITool
        ReadOnly Property Cursor As Integer
        Function Deactivate() As Boolean
        Function OnContextMenu(x As Integer, y As Integer) As Boolean
        Sub OnDblClick()
        Sub OnKeyDown(keyCode As Integer, shift As Integer)
        Sub OnKeyUp(keyCode As Integer, shift As Integer)
        Sub OnMouseDown(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub OnMouseMove(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub OnMouseUp(button As Integer, shift As Integer, x As Integer, y As Integer)
        Sub Refresh(hdc As Integer)
    End Interface

    Public Interface IItemDef
        Property ID As String
        Property Group As Boolean
        Property SubType As Integer
    End Interface

    Public Interface IToolBarDef
        ReadOnly Property Caption As String
        ReadOnly Property Name As String
        ReadOnly Property ItemCount As Integer
        Sub GetItemInfo(pos As Integer, itemDef As IItemDef)
    End Interface

    Public Interface IMenuDef
        ReadOnly Property Caption As String
        ReadOnly Property Name As String
        ReadOnly Property ItemCount As Integer
        Sub GetItemInfo(pos As Integer, itemDef As IItemDef)
    End Interface

    ''' <summary>
    ''' Lacks the real interface's help, message, bitmap and enabled-state members.
    ''' </summary>
    Public Interface IMultiItem
        ReadOnly Property Caption As String
        ReadOnly Property Name As String
        ReadOnly Property ItemCaption(index As Integer) As String
        ReadOnly Property ItemChecked(index As Integer) As Boolean
        Function OnPopup(hook As Object) As Integer
        Sub OnItemClick(index As Integer)
    End Interface

End Namespace
