<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkDTMFRedfishDiscovery = New System.Windows.Forms.CheckBox()
        Me.chkViewListViewGroups = New System.Windows.Forms.CheckBox()
        Me.chkWMIDiscovery = New System.Windows.Forms.CheckBox()
        Me.chkSNMPDiscovery = New System.Windows.Forms.CheckBox()
        Me.chkArpScan = New System.Windows.Forms.CheckBox()
        Me.NumericUpDownSNMPTimeout = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NumericUpDownPingTimeout = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdCredentials = New System.Windows.Forms.Button()
        Me.cmdStartScanning = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AltaBex2 = New AltaBex.AltaBex()
        Me.AltaBex1 = New AltaBex.AltaBex()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ListView1 = New NoFlickerListView()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusActiveDevices = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusNotActiveDevices = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveDeviceListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveCSVReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadDiscoveredDevicveListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelStatsDetailDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.ContextMenuActions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SSHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelnetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HTTPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HTTPSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SNMPTestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedfishTestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumericUpDownSNMPTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownPingTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.PanelStatsDetailDescription.SuspendLayout()
        Me.ContextMenuActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chkDTMFRedfishDiscovery)
        Me.GroupBox1.Controls.Add(Me.chkViewListViewGroups)
        Me.GroupBox1.Controls.Add(Me.chkWMIDiscovery)
        Me.GroupBox1.Controls.Add(Me.chkSNMPDiscovery)
        Me.GroupBox1.Controls.Add(Me.chkArpScan)
        Me.GroupBox1.Controls.Add(Me.NumericUpDownSNMPTimeout)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.NumericUpDownPingTimeout)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.cmdCredentials)
        Me.GroupBox1.Controls.Add(Me.cmdStartScanning)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.AltaBex2)
        Me.GroupBox1.Controls.Add(Me.AltaBex1)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 59)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(999, 84)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Scanner Settings"
        '
        'chkDTMFRedfishDiscovery
        '
        Me.chkDTMFRedfishDiscovery.AutoSize = True
        Me.chkDTMFRedfishDiscovery.Checked = True
        Me.chkDTMFRedfishDiscovery.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDTMFRedfishDiscovery.Location = New System.Drawing.Point(640, 24)
        Me.chkDTMFRedfishDiscovery.Name = "chkDTMFRedfishDiscovery"
        Me.chkDTMFRedfishDiscovery.Size = New System.Drawing.Size(112, 17)
        Me.chkDTMFRedfishDiscovery.TabIndex = 16
        Me.chkDTMFRedfishDiscovery.Text = "Redfish Discovery"
        Me.chkDTMFRedfishDiscovery.UseVisualStyleBackColor = True
        '
        'chkViewListViewGroups
        '
        Me.chkViewListViewGroups.AutoSize = True
        Me.chkViewListViewGroups.Checked = True
        Me.chkViewListViewGroups.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkViewListViewGroups.Location = New System.Drawing.Point(766, 25)
        Me.chkViewListViewGroups.Name = "chkViewListViewGroups"
        Me.chkViewListViewGroups.Size = New System.Drawing.Size(81, 17)
        Me.chkViewListViewGroups.TabIndex = 15
        Me.chkViewListViewGroups.Text = "Group Data"
        Me.chkViewListViewGroups.UseVisualStyleBackColor = True
        '
        'chkWMIDiscovery
        '
        Me.chkWMIDiscovery.AutoSize = True
        Me.chkWMIDiscovery.Checked = True
        Me.chkWMIDiscovery.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWMIDiscovery.Location = New System.Drawing.Point(640, 53)
        Me.chkWMIDiscovery.Name = "chkWMIDiscovery"
        Me.chkWMIDiscovery.Size = New System.Drawing.Size(99, 17)
        Me.chkWMIDiscovery.TabIndex = 14
        Me.chkWMIDiscovery.Text = "WMI Discovery"
        Me.chkWMIDiscovery.UseVisualStyleBackColor = True
        '
        'chkSNMPDiscovery
        '
        Me.chkSNMPDiscovery.AutoSize = True
        Me.chkSNMPDiscovery.Checked = True
        Me.chkSNMPDiscovery.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSNMPDiscovery.Location = New System.Drawing.Point(519, 53)
        Me.chkSNMPDiscovery.Name = "chkSNMPDiscovery"
        Me.chkSNMPDiscovery.Size = New System.Drawing.Size(107, 17)
        Me.chkSNMPDiscovery.TabIndex = 13
        Me.chkSNMPDiscovery.Text = "SNMP Discovery"
        Me.chkSNMPDiscovery.UseVisualStyleBackColor = True
        '
        'chkArpScan
        '
        Me.chkArpScan.AutoSize = True
        Me.chkArpScan.Location = New System.Drawing.Point(519, 26)
        Me.chkArpScan.Name = "chkArpScan"
        Me.chkArpScan.Size = New System.Drawing.Size(92, 17)
        Me.chkArpScan.TabIndex = 12
        Me.chkArpScan.Text = "Use Arp-Scan"
        Me.chkArpScan.UseVisualStyleBackColor = True
        '
        'NumericUpDownSNMPTimeout
        '
        Me.NumericUpDownSNMPTimeout.Location = New System.Drawing.Point(416, 52)
        Me.NumericUpDownSNMPTimeout.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.NumericUpDownSNMPTimeout.Name = "NumericUpDownSNMPTimeout"
        Me.NumericUpDownSNMPTimeout.Size = New System.Drawing.Size(70, 20)
        Me.NumericUpDownSNMPTimeout.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(304, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "SNMP Timeout [ms] :"
        '
        'NumericUpDownPingTimeout
        '
        Me.NumericUpDownPingTimeout.Location = New System.Drawing.Point(416, 22)
        Me.NumericUpDownPingTimeout.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.NumericUpDownPingTimeout.Name = "NumericUpDownPingTimeout"
        Me.NumericUpDownPingTimeout.Size = New System.Drawing.Size(70, 20)
        Me.NumericUpDownPingTimeout.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(304, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(97, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Ping Timeout [ms] :"
        '
        'cmdCredentials
        '
        Me.cmdCredentials.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCredentials.Image = CType(resources.GetObject("cmdCredentials.Image"), System.Drawing.Image)
        Me.cmdCredentials.Location = New System.Drawing.Point(861, 17)
        Me.cmdCredentials.Name = "cmdCredentials"
        Me.cmdCredentials.Size = New System.Drawing.Size(131, 26)
        Me.cmdCredentials.TabIndex = 4
        Me.cmdCredentials.Text = "Scanner Credentials"
        Me.cmdCredentials.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdCredentials.UseVisualStyleBackColor = True
        '
        'cmdStartScanning
        '
        Me.cmdStartScanning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdStartScanning.Image = CType(resources.GetObject("cmdStartScanning.Image"), System.Drawing.Image)
        Me.cmdStartScanning.Location = New System.Drawing.Point(861, 51)
        Me.cmdStartScanning.Name = "cmdStartScanning"
        Me.cmdStartScanning.Size = New System.Drawing.Size(131, 24)
        Me.cmdStartScanning.TabIndex = 3
        Me.cmdStartScanning.Text = "Start Scanning"
        Me.cmdStartScanning.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdStartScanning.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "IP range end"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "IP range start"
        '
        'AltaBex2
        '
        Me.AltaBex2.Location = New System.Drawing.Point(116, 50)
        Me.AltaBex2.Name = "AltaBex2"
        Me.AltaBex2.Size = New System.Drawing.Size(168, 24)
        Me.AltaBex2.TabIndex = 1
        '
        'AltaBex1
        '
        Me.AltaBex1.Location = New System.Drawing.Point(116, 19)
        Me.AltaBex1.Name = "AltaBex1"
        Me.AltaBex1.Size = New System.Drawing.Size(168, 24)
        Me.AltaBex1.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.ListView1)
        Me.GroupBox2.Location = New System.Drawing.Point(5, 147)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(998, 498)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Devices"
        '
        'ListView1
        '
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(3, 16)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.ShowItemToolTips = True
        Me.ListView1.Size = New System.Drawing.Size(992, 479)
        Me.ListView1.TabIndex = 0
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusActiveDevices, Me.ToolStripStatusLabel2, Me.ToolStripStatusNotActiveDevices, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 648)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1008, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Image = CType(resources.GetObject("ToolStripStatusLabel1.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(105, 17)
        Me.ToolStripStatusLabel1.Text = "Active Devices :"
        '
        'ToolStripStatusActiveDevices
        '
        Me.ToolStripStatusActiveDevices.Name = "ToolStripStatusActiveDevices"
        Me.ToolStripStatusActiveDevices.Size = New System.Drawing.Size(13, 17)
        Me.ToolStripStatusActiveDevices.Text = "0"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Image = CType(resources.GetObject("ToolStripStatusLabel2.Image"), System.Drawing.Image)
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(120, 17)
        Me.ToolStripStatusLabel2.Text = "Not active Devices"
        '
        'ToolStripStatusNotActiveDevices
        '
        Me.ToolStripStatusNotActiveDevices.Name = "ToolStripStatusNotActiveDevices"
        Me.ToolStripStatusNotActiveDevices.Size = New System.Drawing.Size(13, 17)
        Me.ToolStripStatusNotActiveDevices.Text = "0"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(89, 17)
        Me.ToolStripStatusLabel3.Text = "Total Scanned 0"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1008, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveDeviceListToolStripMenuItem, Me.SaveCSVReportToolStripMenuItem, Me.LoadDiscoveredDevicveListToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(37, 20)
        Me.ToolStripMenuItem1.Text = "File"
        '
        'SaveDeviceListToolStripMenuItem
        '
        Me.SaveDeviceListToolStripMenuItem.Image = CType(resources.GetObject("SaveDeviceListToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveDeviceListToolStripMenuItem.Name = "SaveDeviceListToolStripMenuItem"
        Me.SaveDeviceListToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.SaveDeviceListToolStripMenuItem.Text = "Save device list to Contoso Securit Server"
        '
        'SaveCSVReportToolStripMenuItem
        '
        Me.SaveCSVReportToolStripMenuItem.Image = CType(resources.GetObject("SaveCSVReportToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveCSVReportToolStripMenuItem.Name = "SaveCSVReportToolStripMenuItem"
        Me.SaveCSVReportToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.SaveCSVReportToolStripMenuItem.Text = "Save device list to CSV Report"
        '
        'LoadDiscoveredDevicveListToolStripMenuItem
        '
        Me.LoadDiscoveredDevicveListToolStripMenuItem.Name = "LoadDiscoveredDevicveListToolStripMenuItem"
        Me.LoadDiscoveredDevicveListToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.LoadDiscoveredDevicveListToolStripMenuItem.Text = "Load Discovered Device List"
        '
        'PanelStatsDetailDescription
        '
        Me.PanelStatsDetailDescription.BackColor = System.Drawing.Color.Transparent
        Me.PanelStatsDetailDescription.BackgroundImage = My.Resources.Resources.redline5
        Me.PanelStatsDetailDescription.Controls.Add(Me.lblDescription)
        Me.PanelStatsDetailDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelStatsDetailDescription.Location = New System.Drawing.Point(0, 24)
        Me.PanelStatsDetailDescription.Name = "PanelStatsDetailDescription"
        Me.PanelStatsDetailDescription.Size = New System.Drawing.Size(1008, 32)
        Me.PanelStatsDetailDescription.TabIndex = 15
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
        Me.lblDescription.Size = New System.Drawing.Size(994, 24)
        Me.lblDescription.TabIndex = 5
        Me.lblDescription.Text = "Network Scanner :"
        '
        'ContextMenuActions
        '
        Me.ContextMenuActions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SSHToolStripMenuItem, Me.TelnetToolStripMenuItem, Me.HTTPToolStripMenuItem, Me.HTTPSToolStripMenuItem, Me.SNMPTestToolStripMenuItem, Me.RedfishTestToolStripMenuItem, Me.ToolStripSeparator1, Me.CopyToClipboardToolStripMenuItem})
        Me.ContextMenuActions.Name = "ContextMenuActions"
        Me.ContextMenuActions.Size = New System.Drawing.Size(181, 186)
        '
        'SSHToolStripMenuItem
        '
        Me.SSHToolStripMenuItem.Image = CType(resources.GetObject("SSHToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SSHToolStripMenuItem.Name = "SSHToolStripMenuItem"
        Me.SSHToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.SSHToolStripMenuItem.Text = "SSH"
        '
        'TelnetToolStripMenuItem
        '
        Me.TelnetToolStripMenuItem.Image = CType(resources.GetObject("TelnetToolStripMenuItem.Image"), System.Drawing.Image)
        Me.TelnetToolStripMenuItem.Name = "TelnetToolStripMenuItem"
        Me.TelnetToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.TelnetToolStripMenuItem.Text = "Telnet"
        '
        'HTTPToolStripMenuItem
        '
        Me.HTTPToolStripMenuItem.Image = CType(resources.GetObject("HTTPToolStripMenuItem.Image"), System.Drawing.Image)
        Me.HTTPToolStripMenuItem.Name = "HTTPToolStripMenuItem"
        Me.HTTPToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.HTTPToolStripMenuItem.Text = "HTTP"
        '
        'HTTPSToolStripMenuItem
        '
        Me.HTTPSToolStripMenuItem.Image = CType(resources.GetObject("HTTPSToolStripMenuItem.Image"), System.Drawing.Image)
        Me.HTTPSToolStripMenuItem.Name = "HTTPSToolStripMenuItem"
        Me.HTTPSToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.HTTPSToolStripMenuItem.Text = "HTTPS"
        '
        'SNMPTestToolStripMenuItem
        '
        Me.SNMPTestToolStripMenuItem.Name = "SNMPTestToolStripMenuItem"
        Me.SNMPTestToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.SNMPTestToolStripMenuItem.Text = "SNMP Test"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(177, 6)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to Clipboard"
        '
        'RedfishTestToolStripMenuItem
        '
        Me.RedfishTestToolStripMenuItem.Name = "RedfishTestToolStripMenuItem"
        Me.RedfishTestToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.RedfishTestToolStripMenuItem.Text = "Redfish Test"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 670)
        Me.Controls.Add(Me.PanelStatsDetailDescription)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(1024, 600)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Contoso Network Scanner"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NumericUpDownSNMPTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownPingTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.PanelStatsDetailDescription.ResumeLayout(False)
        Me.ContextMenuActions.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents cmdStartScanning As System.Windows.Forms.Button

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AltaBex2 As AltaBex.AltaBex
    Friend WithEvents AltaBex1 As AltaBex.AltaBex
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusActiveDevices As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusNotActiveDevices As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PanelStatsDetailDescription As System.Windows.Forms.Panel

    Friend WithEvents lblDescription As System.Windows.Forms.Label

    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveDeviceListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdCredentials As System.Windows.Forms.Button
    Friend WithEvents SaveCSVReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents ListView1 As NoFlickerListView
    Friend WithEvents NumericUpDownPingTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownSNMPTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkWMIDiscovery As System.Windows.Forms.CheckBox
    Friend WithEvents chkSNMPDiscovery As System.Windows.Forms.CheckBox
    Friend WithEvents chkArpScan As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuActions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SSHToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TelnetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HTTPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HTTPSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkViewListViewGroups As System.Windows.Forms.CheckBox
    Friend WithEvents LoadDiscoveredDevicveListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkDTMFRedfishDiscovery As System.Windows.Forms.CheckBox
    Friend WithEvents SNMPTestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedfishTestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
