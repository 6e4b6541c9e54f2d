<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CollectPointWin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblDistance As System.Windows.Forms.Label
    Friend WithEvents btnCollectPoint As System.Windows.Forms.Button
    Friend WithEvents btnOffset As System.Windows.Forms.Button
    Friend WithEvents btnHyperlink As System.Windows.Forms.Button
    Friend WithEvents txtDistance As System.Windows.Forms.TextBox
    Friend WithEvents grpOffset As System.Windows.Forms.GroupBox
    Friend WithEvents lblBearing As System.Windows.Forms.Label
    Friend WithEvents txtBearing As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents gbDefinePoint As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbNotes As System.Windows.Forms.TextBox
    Friend WithEvents tbCollBy As System.Windows.Forms.TextBox
    Friend WithEvents cbObsKind As System.Windows.Forms.ComboBox
    Friend WithEvents tbSiteID As System.Windows.Forms.TextBox
    Friend WithEvents btnStoreAttributes As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CollectPointWin))
        Me.lblDistance = New System.Windows.Forms.Label
        Me.lblBearing = New System.Windows.Forms.Label
        Me.btnCollectPoint = New System.Windows.Forms.Button
        Me.btnOffset = New System.Windows.Forms.Button
        Me.btnHyperlink = New System.Windows.Forms.Button
        Me.txtDistance = New System.Windows.Forms.TextBox
        Me.txtBearing = New System.Windows.Forms.TextBox
        Me.grpOffset = New System.Windows.Forms.GroupBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.gbDefinePoint = New System.Windows.Forms.GroupBox
        Me.btnStoreAttributes = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.tbNotes = New System.Windows.Forms.TextBox
        Me.tbCollBy = New System.Windows.Forms.TextBox
        Me.cbObsKind = New System.Windows.Forms.ComboBox
        Me.tbSiteID = New System.Windows.Forms.TextBox
        Me.grpOffset.SuspendLayout()
        Me.gbDefinePoint.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDistance
        '
        Me.lblDistance.Location = New System.Drawing.Point(16, 32)
        Me.lblDistance.Name = "lblDistance"
        Me.lblDistance.Size = New System.Drawing.Size(48, 16)
        Me.lblDistance.TabIndex = 0
        Me.lblDistance.Text = "Distance"
        Me.lblDistance.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBearing
        '
        Me.lblBearing.Location = New System.Drawing.Point(8, 64)
        Me.lblBearing.Name = "lblBearing"
        Me.lblBearing.Size = New System.Drawing.Size(56, 23)
        Me.lblBearing.TabIndex = 1
        Me.lblBearing.Text = "Bearing"
        Me.lblBearing.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCollectPoint
        '
        Me.btnCollectPoint.Location = New System.Drawing.Point(8, 16)
        Me.btnCollectPoint.Name = "btnCollectPoint"
        Me.btnCollectPoint.Size = New System.Drawing.Size(80, 23)
        Me.btnCollectPoint.TabIndex = 2
        Me.btnCollectPoint.Text = "Collect Point"
        Me.btnCollectPoint.Visible = False
        '
        'btnOffset
        '
        Me.btnOffset.Location = New System.Drawing.Point(96, 16)
        Me.btnOffset.Name = "btnOffset"
        Me.btnOffset.TabIndex = 3
        Me.btnOffset.Text = "Offset"
        '
        'btnHyperlink
        '
        Me.btnHyperlink.Location = New System.Drawing.Point(184, 16)
        Me.btnHyperlink.Name = "btnHyperlink"
        Me.btnHyperlink.TabIndex = 4
        Me.btnHyperlink.Text = "Hyperlink"
        '
        'txtDistance
        '
        Me.txtDistance.Enabled = False
        Me.txtDistance.Location = New System.Drawing.Point(72, 32)
        Me.txtDistance.Name = "txtDistance"
        Me.txtDistance.TabIndex = 5
        Me.txtDistance.Text = ""
        '
        'txtBearing
        '
        Me.txtBearing.Enabled = False
        Me.txtBearing.Location = New System.Drawing.Point(72, 64)
        Me.txtBearing.Name = "txtBearing"
        Me.txtBearing.TabIndex = 6
        Me.txtBearing.Text = ""
        '
        'grpOffset
        '
        Me.grpOffset.Controls.Add(Me.lblBearing)
        Me.grpOffset.Controls.Add(Me.lblDistance)
        Me.grpOffset.Controls.Add(Me.txtDistance)
        Me.grpOffset.Controls.Add(Me.txtBearing)
        Me.grpOffset.Location = New System.Drawing.Point(24, 56)
        Me.grpOffset.Name = "grpOffset"
        Me.grpOffset.TabIndex = 7
        Me.grpOffset.TabStop = False
        Me.grpOffset.Text = "Offset"
        Me.grpOffset.Visible = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Title = "Select File to Hyperlink to Point"
        '
        'gbDefinePoint
        '
        Me.gbDefinePoint.Controls.Add(Me.btnStoreAttributes)
        Me.gbDefinePoint.Controls.Add(Me.Label4)
        Me.gbDefinePoint.Controls.Add(Me.Label3)
        Me.gbDefinePoint.Controls.Add(Me.Label2)
        Me.gbDefinePoint.Controls.Add(Me.Label1)
        Me.gbDefinePoint.Controls.Add(Me.tbNotes)
        Me.gbDefinePoint.Controls.Add(Me.tbCollBy)
        Me.gbDefinePoint.Controls.Add(Me.cbObsKind)
        Me.gbDefinePoint.Controls.Add(Me.tbSiteID)
        Me.gbDefinePoint.Location = New System.Drawing.Point(16, 56)
        Me.gbDefinePoint.Name = "gbDefinePoint"
        Me.gbDefinePoint.Size = New System.Drawing.Size(232, 216)
        Me.gbDefinePoint.TabIndex = 8
        Me.gbDefinePoint.TabStop = False
        Me.gbDefinePoint.Text = "Define Observation Point Attributes"
        '
        'btnStoreAttributes
        '
        Me.btnStoreAttributes.Location = New System.Drawing.Point(72, 168)
        Me.btnStoreAttributes.Name = "btnStoreAttributes"
        Me.btnStoreAttributes.Size = New System.Drawing.Size(104, 23)
        Me.btnStoreAttributes.TabIndex = 10
        Me.btnStoreAttributes.Text = "Store Feature"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 136)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Notes"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 24)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Collected by"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 24)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Observation Kind"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Site ID"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbNotes
        '
        Me.tbNotes.Location = New System.Drawing.Point(64, 136)
        Me.tbNotes.Name = "tbNotes"
        Me.tbNotes.Size = New System.Drawing.Size(144, 20)
        Me.tbNotes.TabIndex = 3
        Me.tbNotes.Text = ""
        '
        'tbCollBy
        '
        Me.tbCollBy.Location = New System.Drawing.Point(80, 104)
        Me.tbCollBy.Name = "tbCollBy"
        Me.tbCollBy.Size = New System.Drawing.Size(128, 20)
        Me.tbCollBy.TabIndex = 2
        Me.tbCollBy.Text = ""
        '
        'cbObsKind
        '
        Me.cbObsKind.Location = New System.Drawing.Point(88, 64)
        Me.cbObsKind.Name = "cbObsKind"
        Me.cbObsKind.Size = New System.Drawing.Size(121, 21)
        Me.cbObsKind.TabIndex = 1
        '
        'tbSiteID
        '
        Me.tbSiteID.Location = New System.Drawing.Point(88, 24)
        Me.tbSiteID.Name = "tbSiteID"
        Me.tbSiteID.Size = New System.Drawing.Size(120, 20)
        Me.tbSiteID.TabIndex = 0
        Me.tbSiteID.Text = ""
        '
        'CollectPointWin
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(264, 286)
        Me.Controls.Add(Me.gbDefinePoint)
        Me.Controls.Add(Me.btnHyperlink)
        Me.Controls.Add(Me.btnOffset)
        Me.Controls.Add(Me.btnCollectPoint)
        Me.Controls.Add(Me.grpOffset)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        MyBase.Name = "CollectPointWin"
        Me.Text = "Collect Point Feature"
        Me.grpOffset.ResumeLayout(False)
        Me.gbDefinePoint.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
