Partial Class CommonL
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cbSurvey1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbSurvey2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnDone As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbSearchKey As System.Windows.Forms.ComboBox
    Friend WithEvents dgPolygons As System.Windows.Forms.DataGrid
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents lbPercentComplete As System.Windows.Forms.Label
    Friend WithEvents dgSymbolMap As System.Windows.Forms.DataGrid
    Friend WithEvents btnSymbolMap As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbError As System.Windows.Forms.TextBox
    Friend WithEvents cbUnits As System.Windows.Forms.ComboBox
    Friend WithEvents gbNewSymbol As System.Windows.Forms.GroupBox
    Friend WithEvents btnNewOk As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbNewSymbol As System.Windows.Forms.TextBox
    Friend WithEvents cbEditSymbols As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub _
InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CommonL))
        Me.cbSurvey1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cbSurvey2 = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnDone = New System.Windows.Forms.Button
        Me.cbSearchKey = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.dgPolygons = New System.Windows.Forms.DataGrid
        Me.btnSearch = New System.Windows.Forms.Button
        Me.lbPercentComplete = New System.Windows.Forms.Label
        Me.dgSymbolMap = New System.Windows.Forms.DataGrid
        Me.btnSymbolMap = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.tbError = New System.Windows.Forms.TextBox
        Me.cbUnits = New System.Windows.Forms.ComboBox
        Me.gbNewSymbol = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.cbEditSymbols = New System.Windows.Forms.ComboBox
        Me.btnNewOk = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.tbNewSymbol = New System.Windows.Forms.TextBox
        CType(Me.dgPolygons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgSymbolMap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbNewSymbol.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbSurvey1
        '
        Me.cbSurvey1.Location = New System.Drawing.Point(132, 52)
        Me.cbSurvey1.Name = "cbSurvey1"
        Me.cbSurvey1.Size = New System.Drawing.Size(121, 21)
        Me.cbSurvey1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 23)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Survey Sub-Area 1:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbSurvey2
        '
        Me.cbSurvey2.Enabled = False
        Me.cbSurvey2.Location = New System.Drawing.Point(384, 52)
        Me.cbSurvey2.Name = "cbSurvey2"
        Me.cbSurvey2.Size = New System.Drawing.Size(121, 21)
        Me.cbSurvey2.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(264, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Survey Sub-Area 2:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnDone
        '
        Me.btnDone.Location = New System.Drawing.Point(176, 256)
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Size = New System.Drawing.Size(48, 23)
        Me.btnDone.TabIndex = 11
        Me.btnDone.Text = "Done"
        '
        'cbSearchKey
        '
        Me.cbSearchKey.Items.AddRange(New Object() {"MUSYM", "MUKEY"})
        Me.cbSearchKey.Location = New System.Drawing.Point(256, 8)
        Me.cbSearchKey.Name = "cbSearchKey"
        Me.cbSearchKey.Size = New System.Drawing.Size(121, 21)
        Me.cbSearchKey.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label3.Location = New System.Drawing.Point(160, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 23)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Search Symbol:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        Me.dgPolygons.TabIndex = 16
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(48, 88)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 17
        Me.btnSearch.Text = "Search"
        '
        'lbPercentComplete
        '
        Me.lbPercentComplete.Location = New System.Drawing.Point(160, 96)
        Me.lbPercentComplete.Name = "lbPercentComplete"
        Me.lbPercentComplete.Size = New System.Drawing.Size(144, 16)
        Me.lbPercentComplete.TabIndex = 18
        Me.lbPercentComplete.Text = "Progress:"
        Me.lbPercentComplete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dgSymbolMap
        '
        Me.dgSymbolMap.CaptionText = "Symbol Mappings"
        Me.dgSymbolMap.DataMember = ""
        Me.dgSymbolMap.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgSymbolMap.Location = New System.Drawing.Point(24, 120)
        Me.dgSymbolMap.Name = "dgSymbolMap"
        Me.dgSymbolMap.Size = New System.Drawing.Size(496, 120)
        Me.dgSymbolMap.TabIndex = 19
        Me.dgSymbolMap.Visible = False
        '
        'btnSymbolMap
        '
        Me.btnSymbolMap.Location = New System.Drawing.Point(24, 256)
        Me.btnSymbolMap.Name = "btnSymbolMap"
        Me.btnSymbolMap.Size = New System.Drawing.Size(136, 23)
        Me.btnSymbolMap.TabIndex = 20
        Me.btnSymbolMap.Text = "Show Symbol Mappings"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(328, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 23)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Error Tolerance:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbError
        '
        Me.tbError.Location = New System.Drawing.Point(424, 88)
        Me.tbError.Name = "tbError"
        Me.tbError.Size = New System.Drawing.Size(40, 20)
        Me.tbError.TabIndex = 22
        Me.tbError.Text = "3"
        Me.tbError.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'cbUnits
        '
        Me.cbUnits.Items.AddRange(New Object() {"Meters", "Feet"})
        Me.cbUnits.Location = New System.Drawing.Point(472, 88)
        Me.cbUnits.Name = "cbUnits"
        Me.cbUnits.Size = New System.Drawing.Size(64, 21)
        Me.cbUnits.TabIndex = 23
        Me.cbUnits.Text = "Meters"
        '
        'gbNewSymbol
        '
        Me.gbNewSymbol.Controls.Add(Me.Label6)
        Me.gbNewSymbol.Controls.Add(Me.cbEditSymbols)
        Me.gbNewSymbol.Controls.Add(Me.btnNewOk)
        Me.gbNewSymbol.Controls.Add(Me.Label5)
        Me.gbNewSymbol.Controls.Add(Me.tbNewSymbol)
        Me.gbNewSymbol.Location = New System.Drawing.Point(232, 242)
        Me.gbNewSymbol.Name = "gbNewSymbol"
        Me.gbNewSymbol.Size = New System.Drawing.Size(304, 78)
        Me.gbNewSymbol.TabIndex = 24
        Me.gbNewSymbol.TabStop = False
        Me.gbNewSymbol.Text = "Replace Symbol"
        Me.gbNewSymbol.Visible = False
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(24, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 16)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Symbol to Change:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbEditSymbols
        '
        Me.cbEditSymbols.Location = New System.Drawing.Point(136, 14)
        Me.cbEditSymbols.Name = "cbEditSymbols"
        Me.cbEditSymbols.Size = New System.Drawing.Size(121, 21)
        Me.cbEditSymbols.TabIndex = 3
        '
        'btnNewOk
        '
        Me.btnNewOk.Location = New System.Drawing.Point(240, 44)
        Me.btnNewOk.Name = "btnNewOk"
        Me.btnNewOk.Size = New System.Drawing.Size(32, 23)
        Me.btnNewOk.TabIndex = 2
        Me.btnNewOk.Text = "OK"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(40, 44)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 16)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "New Symbol:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbNewSymbol
        '
        Me.tbNewSymbol.Enabled = False
        Me.tbNewSymbol.Location = New System.Drawing.Point(136, 44)
        Me.tbNewSymbol.Name = "tbNewSymbol"
        Me.tbNewSymbol.Size = New System.Drawing.Size(88, 20)
        Me.tbNewSymbol.TabIndex = 0
        '
        'CommonL
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 326)
        Me.Controls.Add(Me.gbNewSymbol)
        Me.Controls.Add(Me.cbUnits)
        Me.Controls.Add(Me.tbError)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnSymbolMap)
        Me.Controls.Add(Me.dgSymbolMap)
        Me.Controls.Add(Me.lbPercentComplete)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.dgPolygons)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbSearchKey)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbSurvey2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbSurvey1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "CommonL"
        Me.Text = "Find Label Mismatches"
        Me.TopMost = True
        CType(Me.dgPolygons, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgSymbolMap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbNewSymbol.ResumeLayout(False)
        Me.gbNewSymbol.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
