<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCredentials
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCredentials))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lstViewCredentials = New System.Windows.Forms.ListView()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripAddSNMPCred = New System.Windows.Forms.ToolStripDropDownButton()
        Me.WMIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SNMPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SNMPv3ToolstripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VMwareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelnetSSHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LDAPActiveDirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HTTPHTTPSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DTMFRedfishToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSNMPDeleteCred = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSNMPEditCred = New System.Windows.Forms.ToolStripButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PanelStatsDetailDescription = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.PanelStatsDetailDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lstViewCredentials)
        Me.GroupBox1.Controls.Add(Me.ToolStrip2)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 35)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(591, 415)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Credentials"
        '
        'lstViewCredentials
        '
        Me.lstViewCredentials.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstViewCredentials.FullRowSelect = True
        Me.lstViewCredentials.HideSelection = False
        Me.lstViewCredentials.Location = New System.Drawing.Point(3, 41)
        Me.lstViewCredentials.Name = "lstViewCredentials"
        Me.lstViewCredentials.Size = New System.Drawing.Size(585, 371)
        Me.lstViewCredentials.TabIndex = 1
        Me.lstViewCredentials.UseCompatibleStateImageBehavior = False
        Me.lstViewCredentials.View = System.Windows.Forms.View.Details
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripAddSNMPCred, Me.ToolStripSNMPDeleteCred, Me.ToolStripSNMPEditCred})
        Me.ToolStrip2.Location = New System.Drawing.Point(3, 16)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(585, 25)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripAddSNMPCred
        '
        Me.ToolStripAddSNMPCred.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WMIToolStripMenuItem, Me.SNMPToolStripMenuItem, Me.SNMPv3ToolstripMenuItem, Me.VMwareToolStripMenuItem, Me.TelnetSSHToolStripMenuItem, Me.LDAPActiveDirectoryToolStripMenuItem, Me.HTTPHTTPSToolStripMenuItem, Me.DTMFRedfishToolStripMenuItem})
        Me.ToolStripAddSNMPCred.Image = CType(resources.GetObject("ToolStripAddSNMPCred.Image"), System.Drawing.Image)
        Me.ToolStripAddSNMPCred.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripAddSNMPCred.Name = "ToolStripAddSNMPCred"
        Me.ToolStripAddSNMPCred.Size = New System.Drawing.Size(58, 22)
        Me.ToolStripAddSNMPCred.Text = "Add"
        '
        'WMIToolStripMenuItem
        '
        Me.WMIToolStripMenuItem.Name = "WMIToolStripMenuItem"
        Me.WMIToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.WMIToolStripMenuItem.Text = "WMI"
        '
        'SNMPToolStripMenuItem
        '
        Me.SNMPToolStripMenuItem.Name = "SNMPToolStripMenuItem"
        Me.SNMPToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.SNMPToolStripMenuItem.Text = "SNMP V1/v2c"
        '
        'SNMPv3ToolstripMenuItem
        '
        Me.SNMPv3ToolstripMenuItem.Name = "SNMPv3ToolstripMenuItem"
        Me.SNMPv3ToolstripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.SNMPv3ToolstripMenuItem.Text = "SNMP V3"
        '
        'VMwareToolStripMenuItem
        '
        Me.VMwareToolStripMenuItem.Name = "VMwareToolStripMenuItem"
        Me.VMwareToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.VMwareToolStripMenuItem.Text = "VMware"
        '
        'TelnetSSHToolStripMenuItem
        '
        Me.TelnetSSHToolStripMenuItem.Name = "TelnetSSHToolStripMenuItem"
        Me.TelnetSSHToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.TelnetSSHToolStripMenuItem.Text = "Telnet/SSH"
        '
        'LDAPActiveDirectoryToolStripMenuItem
        '
        Me.LDAPActiveDirectoryToolStripMenuItem.Name = "LDAPActiveDirectoryToolStripMenuItem"
        Me.LDAPActiveDirectoryToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.LDAPActiveDirectoryToolStripMenuItem.Text = "LDAP/Active Directory"
        '
        'HTTPHTTPSToolStripMenuItem
        '
        Me.HTTPHTTPSToolStripMenuItem.Name = "HTTPHTTPSToolStripMenuItem"
        Me.HTTPHTTPSToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.HTTPHTTPSToolStripMenuItem.Text = "HTTP/HTTPS"
        '
        'DTMFRedfishToolStripMenuItem
        '
        Me.DTMFRedfishToolStripMenuItem.Name = "DTMFRedfishToolStripMenuItem"
        Me.DTMFRedfishToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.DTMFRedfishToolStripMenuItem.Text = "DTMF Redfish"
        '
        'ToolStripSNMPDeleteCred
        '
        Me.ToolStripSNMPDeleteCred.Image = CType(resources.GetObject("ToolStripSNMPDeleteCred.Image"), System.Drawing.Image)
        Me.ToolStripSNMPDeleteCred.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSNMPDeleteCred.Name = "ToolStripSNMPDeleteCred"
        Me.ToolStripSNMPDeleteCred.Size = New System.Drawing.Size(60, 22)
        Me.ToolStripSNMPDeleteCred.Text = "Delete"
        '
        'ToolStripSNMPEditCred
        '
        Me.ToolStripSNMPEditCred.Image = CType(resources.GetObject("ToolStripSNMPEditCred.Image"), System.Drawing.Image)
        Me.ToolStripSNMPEditCred.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSNMPEditCred.Name = "ToolStripSNMPEditCred"
        Me.ToolStripSNMPEditCred.Size = New System.Drawing.Size(47, 22)
        Me.ToolStripSNMPEditCred.Text = "Edit"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(518, 456)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 18
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PanelStatsDetailDescription
        '
        Me.PanelStatsDetailDescription.BackColor = System.Drawing.Color.Transparent
        Me.PanelStatsDetailDescription.BackgroundImage = My.Resources.Resources.redline5
        Me.PanelStatsDetailDescription.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelStatsDetailDescription.Controls.Add(Me.lblDescription)
        Me.PanelStatsDetailDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelStatsDetailDescription.Location = New System.Drawing.Point(0, 0)
        Me.PanelStatsDetailDescription.Name = "PanelStatsDetailDescription"
        Me.PanelStatsDetailDescription.Size = New System.Drawing.Size(602, 32)
        Me.PanelStatsDetailDescription.TabIndex = 16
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
        Me.lblDescription.Size = New System.Drawing.Size(584, 24)
        Me.lblDescription.TabIndex = 5
        Me.lblDescription.Text = "Scanner Credentials :"
        '
        'frmCredentials
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(602, 486)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PanelStatsDetailDescription)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCredentials"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Scanner Credentials"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.PanelStatsDetailDescription.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents PanelStatsDetailDescription As Panel
    Friend WithEvents lblDescription As Label
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents Button1 As Button
    Friend WithEvents ToolStripSNMPDeleteCred As ToolStripButton
    Friend WithEvents lstViewCredentials As ListView
    Friend WithEvents ToolStripSNMPEditCred As ToolStripButton
    Friend WithEvents ToolStripAddSNMPCred As ToolStripDropDownButton
    Friend WithEvents WMIToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SNMPToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SNMPv3ToolstripMenuItem As ToolStripMenuItem
    Friend WithEvents VMwareToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TelnetSSHToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LDAPActiveDirectoryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HTTPHTTPSToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DTMFRedfishToolStripMenuItem As ToolStripMenuItem
End Class
