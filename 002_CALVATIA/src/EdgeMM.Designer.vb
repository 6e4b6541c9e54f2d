<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EdgeMM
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

    Friend WithEvents dgPolygons As System.Windows.Forms.DataGrid
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbSearchKey As System.Windows.Forms.ComboBox
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbSurvey2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbSurvey1 As System.Windows.Forms.ComboBox
    Friend WithEvents lbPercentComplete As System.Windows.Forms.Label
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents tbError As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cbUnits As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EdgeMM))
        Me.dgPolygons = New System.Windows.Forms.DataGrid()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbSearchKey = New System.Windows.Forms.ComboBox()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbSurvey2 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbSurvey1 = New System.Windows.Forms.ComboBox()
        Me.lbPercentComplete = New System.Windows.Forms.Label()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.tbError = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbUnits = New System.Windows.Forms.ComboBox()
        CType(Me.dgPolygons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgPolygons
        '
        Me.dgPolygons.CaptionText = "Identified Polygons"
        Me.dgPolygons.DataMember = ""
        Me.dgPolygons.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgPolygons.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPolygons.Location = New System.Drawing.Point(24, 120)
        Me.dgPolygons.Name = "dgPolygons"
        Me.dgPolygons.Size = New System.Drawing.Size(496, 120)
        Me.dgPolygons.TabIndex = 24
        '
        'Label3
        '
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label3.Location = New System.Drawing.Point(160, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 23)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Search Symbol:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbSearchKey
        '
        Me.cbSearchKey.Items.AddRange(New Object() {"MUSYM", "MUKEY"})
        Me.cbSearchKey.Location = New System.Drawing.Point(256, 8)
        Me.cbSearchKey.Name = "cbSearchKey"
        Me.cbSearchKey.Size = New System.Drawing.Size(121, 21)
        Me.cbSearchKey.TabIndex = 22
        '
        'btnDone
        '
        Me.btnDone.Location = New System.Drawing.Point(248, 256)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(48, 23)
        Me.btnDone.TabIndex = 21
        Me.btnDone.Text = "Done"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(264, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 23)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Survey Sub-Area 2:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbSurvey2
        '
        Me.cbSurvey2.Enabled = False
        Me.cbSurvey2.Location = New System.Drawing.Point(384, 52)
        Me.cbSurvey2.Name = "cbSurvey2"
        Me.cbSurvey2.Size = New System.Drawing.Size(121, 21)
        Me.cbSurvey2.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 23)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Survey Sub-Area 1:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbSurvey1
        '
        Me.cbSurvey1.Location = New System.Drawing.Point(132, 52)
        Me.cbSurvey1.Name = "cbSurvey1"
        Me.cbSurvey1.Size = New System.Drawing.Size(121, 21)
        Me.cbSurvey1.TabIndex = 17
        '
        'lbPercentComplete
        '
        Me.lbPercentComplete.Location = New System.Drawing.Point(136, 88)
        Me.lbPercentComplete.Name = "lbPercentComplete"
        Me.lbPercentComplete.Size = New System.Drawing.Size(152, 16)
        Me.lbPercentComplete.TabIndex = 25
        Me.lbPercentComplete.Text = "Progress:"
        Me.lbPercentComplete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(48, 88)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.TabIndex = 26
        Me.btnSearch.Text = "Search"
        '
        'tbError
        '
        Me.tbError.Location = New System.Drawing.Point(410, 88)
        Me.tbError.Name = "tbError"
        Me.tbError.Size = New System.Drawing.Size(46, 20)
        Me.tbError.TabIndex = 28
        Me.tbError.Text = "3"
        Me.tbError.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(314, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 23)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Error Tolerance:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbUnits
        '
        Me.cbUnits.Items.AddRange(New Object() {"Meters", "Feet"})
        Me.cbUnits.Location = New System.Drawing.Point(472, 88)
        Me.cbUnits.Name = "cbUnits"
        Me.cbUnits.Size = New System.Drawing.Size(64, 21)
        Me.cbUnits.TabIndex = 30
        Me.cbUnits.Text = "Meters"
        '
        'EdgeMM
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 286)
        Me.Controls.Add(Me.cbUnits)
        Me.Controls.Add(Me.tbError)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.lbPercentComplete)
        Me.Controls.Add(Me.dgPolygons)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbSearchKey)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbSurvey2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbSurvey1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EdgeMM"
        Me.Text = "Find Edge Mismatches"
        Me.TopMost = True
        CType(Me.dgPolygons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
