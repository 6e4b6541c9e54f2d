Partial Public Class Extent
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
    Friend WithEvents cbExtent As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnDone As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Extent))
        Me.cbExtent = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnDone = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cbExtent
        '
        Me.cbExtent.Items.AddRange(New Object() {"Full Extent", "Visible Extent", "User-defined Extent"})
        Me.cbExtent.Location = New System.Drawing.Point(112, 32)
        Me.cbExtent.Name = "cbExtent"
        Me.cbExtent.Size = New System.Drawing.Size(152, 21)
        Me.cbExtent.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Work Extent:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnDone
        '
        Me.btnDone.Location = New System.Drawing.Point(144, 64)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(48, 23)
        Me.btnDone.TabIndex = 12
        Me.btnDone.Text = "Done"
        '
        'Extent
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(344, 102)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbExtent)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Extent"
        Me.Text = "Set Work Extent"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
