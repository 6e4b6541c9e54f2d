Partial Class frmSelect3dViewLayers
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblSelected As System.Windows.Forms.Label
    Friend WithEvents lblTOC As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnStart3D As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lsbSelected As System.Windows.Forms.ListBox
    Friend WithEvents lsbTOCLayers As System.Windows.Forms.ListBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblSelected = New System.Windows.Forms.Label
        Me.lblTOC = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnStart3D = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnAdd = New System.Windows.Forms.Button
        Me.lsbSelected = New System.Windows.Forms.ListBox
        Me.lsbTOCLayers = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'lblSelected
        '
        Me.lblSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelected.Location = New System.Drawing.Point(328, 48)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.Size = New System.Drawing.Size(204, 16)
        Me.lblSelected.TabIndex = 26
        Me.lblSelected.Text = "List of Selected Layers"
        '
        'lblTOC
        '
        Me.lblTOC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTOC.Location = New System.Drawing.Point(16, 48)
        Me.lblTOC.Name = "lblTOC"
        Me.lblTOC.Size = New System.Drawing.Size(120, 16)
        Me.lblTOC.TabIndex = 25
        Me.lblTOC.Text = "List of Layers in TOC"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(112, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 23)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Layer Selection for 3D View in ArcScene"
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(280, 176)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(144, 24)
        Me.btnCancel.TabIndex = 23
        Me.btnCancel.Text = "Cancel"
        '
        'btnStart3D
        '
        Me.btnStart3D.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStart3D.Location = New System.Drawing.Point(96, 176)
        Me.btnStart3D.Name = "btnStart3D"
        Me.btnStart3D.Size = New System.Drawing.Size(144, 24)
        Me.btnStart3D.TabIndex = 22
        Me.btnStart3D.Text = "View 3D Data"
        '
        'btnRemove
        '
        Me.btnRemove.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemove.Location = New System.Drawing.Point(216, 120)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(88, 24)
        Me.btnRemove.TabIndex = 21
        Me.btnRemove.Text = "<< Remove"
        '
        'btnAdd
        '
        Me.btnAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAdd.Location = New System.Drawing.Point(216, 80)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(88, 24)
        Me.btnAdd.TabIndex = 20
        Me.btnAdd.Text = "Add Layer >>"
        '
        'lsbSelected
        '
        Me.lsbSelected.Location = New System.Drawing.Point(328, 64)
        Me.lsbSelected.Name = "lsbSelected"
        Me.lsbSelected.Size = New System.Drawing.Size(184, 95)
        Me.lsbSelected.TabIndex = 19
        '
        'lsbTOCLayers
        '
        Me.lsbTOCLayers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lsbTOCLayers.Location = New System.Drawing.Point(16, 64)
        Me.lsbTOCLayers.Name = "lsbTOCLayers"
        Me.lsbTOCLayers.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lsbTOCLayers.Size = New System.Drawing.Size(184, 95)
        Me.lsbTOCLayers.TabIndex = 18
        '
        'frmSelect3dViewLayers
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(528, 214)
        Me.Controls.Add(Me.lblSelected)
        Me.Controls.Add(Me.lblTOC)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnStart3D)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lsbSelected)
        Me.Controls.Add(Me.lsbTOCLayers)
        Me.Name = "frmSelect3dViewLayers"
        Me.Text = "Layer Selection"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
