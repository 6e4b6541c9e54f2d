<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NavigationDisplay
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

    Friend WithEvents AxMapControl1 As ESRI.ArcGIS.MapControl.AxMapControl
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NavigationDisplay))
        Me.AxMapControl1 = New ESRI.ArcGIS.MapControl.AxMapControl
        Me.btnExit = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.tbBearing = New System.Windows.Forms.TextBox
        Me.tbDistance = New System.Windows.Forms.TextBox
        Me.btnNextMark = New System.Windows.Forms.Button
        Me.AxMapControl2 = New ESRI.ArcGIS.MapControl.AxMapControl
        Me.tbTravelBearing = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cbDistUnits = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        CType(Me.AxMapControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.AxMapControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AxMapControl1
        '
        Me.AxMapControl1.Location = New System.Drawing.Point(264, 8)
        Me.AxMapControl1.Name = "AxMapControl1"
        Me.AxMapControl1.OcxState = CType(resources.GetObject("AxMapControl1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxMapControl1.Size = New System.Drawing.Size(750, 750)
        Me.AxMapControl1.TabIndex = 0
        '
        'btnExit
        '
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Location = New System.Drawing.Point(80, 504)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(96, 24)
        Me.btnExit.TabIndex = 19
        Me.btnExit.Text = "Exit"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.cbDistUnits)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.tbBearing)
        Me.GroupBox1.Controls.Add(Me.tbDistance)
        Me.GroupBox1.Location = New System.Drawing.Point(24, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 136)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "To Last MARK"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Bearing:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 23)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Distance:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbBearing
        '
        Me.tbBearing.Location = New System.Drawing.Point(88, 72)
        Me.tbBearing.Name = "tbBearing"
        Me.tbBearing.TabIndex = 1
        Me.tbBearing.Text = ""
        '
        'tbDistance
        '
        Me.tbDistance.Location = New System.Drawing.Point(88, 40)
        Me.tbDistance.Name = "tbDistance"
        Me.tbDistance.TabIndex = 0
        Me.tbDistance.Text = ""
        '
        'btnNextMark
        '
        Me.btnNextMark.Location = New System.Drawing.Point(72, 176)
        Me.btnNextMark.Name = "btnNextMark"
        Me.btnNextMark.Size = New System.Drawing.Size(112, 23)
        Me.btnNextMark.TabIndex = 21
        Me.btnNextMark.Text = "Go To Next MARK"
        '
        'AxMapControl2
        '
        Me.AxMapControl2.Location = New System.Drawing.Point(40, 256)
        Me.AxMapControl2.Name = "AxMapControl2"
        Me.AxMapControl2.OcxState = CType(resources.GetObject("AxMapControl2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxMapControl2.Size = New System.Drawing.Size(192, 176)
        Me.AxMapControl2.TabIndex = 22
        '
        'tbTravelBearing
        '
        Me.tbTravelBearing.Location = New System.Drawing.Point(112, 440)
        Me.tbTravelBearing.Name = "tbTravelBearing"
        Me.tbTravelBearing.Size = New System.Drawing.Size(56, 20)
        Me.tbTravelBearing.TabIndex = 23
        Me.tbTravelBearing.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(96, 232)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Travel Bearing"
        '
        'Timer1
        '
        '
        'cbDistUnits
        '
        Me.cbDistUnits.Items.AddRange(New Object() {"Meters", "Feet"})
        Me.cbDistUnits.Location = New System.Drawing.Point(64, 104)
        Me.cbDistUnits.Name = "cbDistUnits"
        Me.cbDistUnits.Size = New System.Drawing.Size(104, 21)
        Me.cbDistUnits.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Units:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NavigationDisplay
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(1024, 766)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbTravelBearing)
        Me.Controls.Add(Me.AxMapControl2)
        Me.Controls.Add(Me.btnNextMark)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.AxMapControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "NavigationDisplay"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Navigation"
        CType(Me.AxMapControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.AxMapControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbDistance As System.Windows.Forms.TextBox
    Friend WithEvents tbBearing As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnNextMark As System.Windows.Forms.Button
    Friend WithEvents AxMapControl2 As ESRI.ArcGIS.MapControl.AxMapControl
    Friend WithEvents tbTravelBearing As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cbDistUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
