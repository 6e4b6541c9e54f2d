Partial Public Class Extent
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub Extent_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If System.Windows.Forms.Form.ActiveForm IsNot Nothing Then
            System.Windows.Forms.Form.ActiveForm.TopMost = True
        End If
        ' Empty means nothing has been chosen yet, so default to Full Extent and store it;
        ' otherwise reopen on the earlier choice.
        If sExtentFilter = "" Then
            cbExtent.SelectedIndex = 0
            sExtentFilter = cbExtent.SelectedItem
        Else
            cbExtent.SelectedItem = sExtentFilter
        End If
    End Sub


    Private Sub cbExtent_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbExtent.SelectedIndexChanged
        ' Place the code in here instead of Form_Load() because the user wants to be able to work with an extent other than the one
        ' he/she starts the form in.

        If (cbExtent.SelectedItem <> "") Then
            sExtentFilter = cbExtent.SelectedItem
        Else
            ' No selection falls back to Full Extent.
            sExtentFilter = "Full Extent"
        End If

        ' The searches read the QC inspector's area of interest, so the choice is set there too.
        Dim pUID As New ESRI.ArcGIS.esriSystem.UID
        pUID.Value = "EditToolbar.QCErrorInspectorWindow"
        Dim items As EditToolbar.QCItemList = CType(pApplication, ESRI.ArcGIS.Framework.IDockableWindowManager).GetDockableWindow(pUID).UserData
        Select Case sExtentFilter
            Case "Visible Extent"
                items.AOIMode = EditToolbar.QCAOIModes.VisibleExtent
            Case "User-defined Extent"
                items.AOIMode = EditToolbar.QCAOIModes.UserDrawnExtent
            Case Else
                items.AOIMode = EditToolbar.QCAOIModes.FullExtent
        End Select
    End Sub

    Private Sub btnDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDone.Click

        ' The choice is already stored as it changes, so Done only closes the dialog.
        Me.Dispose()
    End Sub
End Class
