<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Illegal
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents cbNull As System.Windows.Forms.CheckBox
    Friend WithEvents cbDomain As System.Windows.Forms.CheckBox
    Friend WithEvents cbDomains As System.Windows.Forms.ComboBox
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Illegal))
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnSearch = New System.Windows.Forms.Button
        Me.cbNull = New System.Windows.Forms.CheckBox
        Me.cbDomain = New System.Windows.Forms.CheckBox
        Me.cbDomains = New System.Windows.Forms.ComboBox
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Domain:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(240, 48)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 2
        Me.btnSearch.Text = "Search"
        '
        'cbNull
        '
        Me.cbNull.Checked = True
        Me.cbNull.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbNull.Location = New System.Drawing.Point(312, 16)
        Me.cbNull.Name = "cbNull"
        Me.cbNull.Size = New System.Drawing.Size(104, 24)
        Me.cbNull.TabIndex = 3
        Me.cbNull.Text = "Null Polygons"
        '
        'cbDomain
        '
        Me.cbDomain.Checked = True
        Me.cbDomain.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbDomain.Location = New System.Drawing.Point(432, 16)
        Me.cbDomain.Name = "cbDomain"
        Me.cbDomain.Size = New System.Drawing.Size(104, 24)
        Me.cbDomain.TabIndex = 4
        Me.cbDomain.Text = "Outside Domain"
        '
        'cbDomains
        '
        Me.cbDomains.Location = New System.Drawing.Point(80, 16)
        Me.cbDomains.Name = "cbDomains"
        Me.cbDomains.Size = New System.Drawing.Size(184, 21)
        Me.cbDomains.TabIndex = 12
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(0, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 79)
        Me.Splitter1.TabIndex = 13
        Me.Splitter1.TabStop = False
        '
        'Splitter2
        '
        Me.Splitter2.Location = New System.Drawing.Point(3, 0)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(3, 79)
        Me.Splitter2.TabIndex = 14
        Me.Splitter2.TabStop = False
        '
        'Illegal
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 79)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.cbDomains)
        Me.Controls.Add(Me.cbDomain)
        Me.Controls.Add(Me.cbNull)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Illegal"
        Me.Text = "Find Illegal Symbols"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
End Class
