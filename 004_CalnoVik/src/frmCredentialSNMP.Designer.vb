<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCredentialSNMP
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelStatsDetailDescription As System.Windows.Forms.Panel
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtWriteCommunity As System.Windows.Forms.TextBox
    Friend WithEvents txtReadCommunity As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdApply As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents NummericUpDownPort As NumericUpDown
    Friend WithEvents Label6 As Label
    Friend WithEvents NumericUpDownTimeout As NumericUpDown
    Friend WithEvents cmbVersion As ComboBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCredentialSNMP))
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.NummericUpDownPort = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.cmbVersion = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtWriteCommunity = New System.Windows.Forms.TextBox()
        Me.txtReadCommunity = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.NumericUpDownTimeout = New System.Windows.Forms.NumericUpDown()
        Me.PanelStatsDetailDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NummericUpDownPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelStatsDetailDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(226, 359)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close"
        '
        'cmdApply
        '
        Me.cmdApply.Location = New System.Drawing.Point(146, 359)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(75, 23)
        Me.cmdApply.TabIndex = 0
        Me.cmdApply.Text = "Apply"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.NumericUpDownTimeout)
        Me.GroupBox1.Controls.Add(Me.NummericUpDownPort)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtDescription)
        Me.GroupBox1.Controls.Add(Me.cmbVersion)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtWriteCommunity)
        Me.GroupBox1.Controls.Add(Me.txtReadCommunity)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(296, 321)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(17, 272)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(98, 16)
        Me.Label5.TabIndex = 55
        Me.Label5.Text = "UDP Port :"
        '
        'NummericUpDownPort
        '
        Me.NummericUpDownPort.Location = New System.Drawing.Point(19, 291)
        Me.NummericUpDownPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NummericUpDownPort.Name = "NummericUpDownPort"
        Me.NummericUpDownPort.Size = New System.Drawing.Size(96, 20)
        Me.NummericUpDownPort.TabIndex = 54
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 56)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(72, 16)
        Me.Label7.TabIndex = 53
        Me.Label7.Text = "Description :"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(19, 78)
        Me.txtDescription.MaxLength = 50
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(256, 37)
        Me.txtDescription.TabIndex = 1
        '
        'cmbVersion
        '
        Me.cmbVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVersion.Items.AddRange(New Object() {"1", "2"})
        Me.cmbVersion.Location = New System.Drawing.Point(19, 140)
        Me.cmbVersion.Name = "cmbVersion"
        Me.cmbVersion.Size = New System.Drawing.Size(180, 21)
        Me.cmbVersion.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 121)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 41
        Me.Label4.Text = "Version :"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 221)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(98, 16)
        Me.Label3.TabIndex = 40
        Me.Label3.Text = "Write Community :"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 173)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 16)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "Read Community :"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Name :"
        '
        'txtWriteCommunity
        '
        Me.txtWriteCommunity.Location = New System.Drawing.Point(19, 240)
        Me.txtWriteCommunity.MaxLength = 50
        Me.txtWriteCommunity.Name = "txtWriteCommunity"
        Me.txtWriteCommunity.Size = New System.Drawing.Size(256, 20)
        Me.txtWriteCommunity.TabIndex = 4
        '
        'txtReadCommunity
        '
        Me.txtReadCommunity.Location = New System.Drawing.Point(19, 192)
        Me.txtReadCommunity.MaxLength = 50
        Me.txtReadCommunity.Name = "txtReadCommunity"
        Me.txtReadCommunity.Size = New System.Drawing.Size(256, 20)
        Me.txtReadCommunity.TabIndex = 3
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(19, 31)
        Me.txtName.MaxLength = 50
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(256, 20)
        Me.txtName.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(151, 272)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(118, 16)
        Me.Label6.TabIndex = 55
        Me.Label6.Text = "Timeout Milliseconds :"
        '
        'NumericUpDownTimeout
        '
        Me.NumericUpDownTimeout.Increment = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownTimeout.Location = New System.Drawing.Point(154, 291)
        Me.NumericUpDownTimeout.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NumericUpDownTimeout.Name = "NumericUpDownTimeout"
        Me.NumericUpDownTimeout.Size = New System.Drawing.Size(115, 20)
        Me.NumericUpDownTimeout.TabIndex = 54
        '
        'PanelStatsDetailDescription
        '
        Me.PanelStatsDetailDescription.BackColor = System.Drawing.Color.Crimson
        Me.PanelStatsDetailDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelStatsDetailDescription.Controls.Add(Me.lblDescription)
        Me.PanelStatsDetailDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelStatsDetailDescription.Location = New System.Drawing.Point(0, 0)
        Me.PanelStatsDetailDescription.Name = "PanelStatsDetailDescription"
        Me.PanelStatsDetailDescription.Size = New System.Drawing.Size(306, 32)
        Me.PanelStatsDetailDescription.TabIndex = 19
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.lblDescription.ForeColor = System.Drawing.Color.White
        Me.lblDescription.Location = New System.Drawing.Point(4, 3)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(288, 24)
        Me.lblDescription.TabIndex = 5
        Me.lblDescription.Text = "SNMP :"
        '
        'frmCredentialSNMP
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(306, 388)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.PanelStatsDetailDescription)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCredentialSNMP"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Credential : SNMP"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NummericUpDownPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelStatsDetailDescription.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
