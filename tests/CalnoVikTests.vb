Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports CalnoVik
Imports FGGeneral
Imports Xunit

''' <summary>
''' The CalnoVik scanner (004): its console Redfish test, a scan driven through Form1 against the Redfish BMC
''' stand-in, the credentials screen, the saved lists and the per-device actions.
''' </summary>
''' <summary>
''' Debian's snmpd on udp:127.0.0.3:161 (tests/data/calnovik/snmpd.conf): 008 asks port 161 of each scanned address.
''' </summary>
Public Class CalnoVikSnmpdFixture
    Implements IDisposable

    ''' <summary>
    ''' Kept so that Dispose can kill the agent once every test of the class is done.
    ''' </summary>
    Private ReadOnly Agent As Process

    Public Sub New()
        Dim conf As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "calnovik", "snmpd.conf")
        ' -f keeps snmpd in the foreground so the Process is the agent itself, -Lf /dev/null
        ' discards its log, and -C with -c reads only the test's configuration file.
        Dim psi As New ProcessStartInfo("snmpd", "-f -Lf /dev/null -C -c """ & conf & """ udp:127.0.0.3:161") With {.UseShellExecute = False, .RedirectStandardError = True}
        Agent = Process.Start(psi)
        ' Standard error is redirected, so it is read asynchronously; left unread, a full pipe
        ' could block the agent.
        Agent.BeginErrorReadLine()
        ' A fixed one-second pause takes the place of a readiness check; the first scan needs the
        ' agent already bound to its port.
        Threading.Thread.Sleep(1000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Agent.Kill()
        Agent.WaitForExit()
    End Sub
End Class

''' <summary>
''' Tests of the redfish collection run one at a time and receive that collection's
''' RedfishBmcFixture, while the snmpd fixture is built once for this class. Each test changes
''' process-wide state (the current directory and Module1 fields), which the constructor sets and
''' Dispose undoes.
''' </summary>
<Collection("redfish")>
Public Class CalnoVikTests
    Implements IClassFixture(Of CalnoVikSnmpdFixture), IDisposable

    Private ReadOnly Bmc As RedfishBmcFixture
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own empty folder, named
    ''' with a fresh GUID.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "calnoviktests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly OldDir As String = Environment.CurrentDirectory

    ''' <summary>The program keeps its files in the current directory: a new one for each test.</summary>
    Public Sub New(fixture As RedfishBmcFixture, snmpd As CalnoVikSnmpdFixture)
        Bmc = fixture
        Directory.CreateDirectory(Dir)
        ' The current directory and Module1.Apppath both point at the test folder, so
        ' credentials.xml, MacVendors.xml and putty.exe are all looked for there.
        Environment.CurrentDirectory = Dir
        Module1.Apppath = Dir
        ' A new empty list, so credentials added by an earlier test do not reach this test's scan
        ' or menus.
        Module1.Credentials = New List(Of DeviceCredential)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The old directory is restored before the recursive delete, so later code does not run
        ' inside a removed folder.
        Environment.CurrentDirectory = OldDir
        Directory.Delete(Dir, True)
    End Sub

    Private Shared Function Cred(type As DeviceCredentialType, name As String) As DeviceCredential
        Return New DeviceCredential With {.ID = Guid.NewGuid().ToString(), .Name = name, .CredentialType = type}
    End Function

    ''' <summary>
    ''' Polls cond every 20 ms until it holds or the deadline passes, calling DoEvents each round so
    ''' form events and posted callbacks still run on this thread. The final Assert evaluates cond
    ''' once more, so a condition that turns true right at the deadline still passes.
    ''' </summary>
    Private Shared Sub WaitFor(cond As Func(Of Boolean), seconds As Integer)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until cond() OrElse Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(cond(), "timed out")
    End Sub

    ''' <summary>
    ''' Writes into the first child of the address box, its TextBox as AltaBexTests shows, so the
    ''' box reacts as it does to typing.
    ''' </summary>
    Private Shared Sub TypeAddress(box As Control, address As String)
        box.Controls(0).Text = address
    End Sub

    ''' <summary>Form1 after a scan of the range, run with the Start Scanning button.</summary>
    Private Shared Function Scan(first As String, last As String) As Form1
        Dim f As New Form1
        f.Show()
        TypeAddress(f.AltaBex1, first)
        TypeAddress(f.AltaBex2, last)
        f.cmdStartScanning.PerformClick()
        WaitFor(Function() f.cmdStartScanning.Enabled, 60)
        Return f
    End Function

    Private Shared Function Lv(f As Form1) As ListView
        Return CType(f.Controls.Find("ListView1", True)(0), ListView)
    End Function

    Private Shared Function Row(f As Form1, ip As String) As ListViewItem
        ' Column 1 holds the address; Single throws when the address has no row or more than one.
        Return Lv(f).Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(1).Text = ip)
    End Function

    Private Shared Sub RightClick(f As Form1, itm As ListViewItem)
        ' The item is selected first, as a real right click would do, and then the private handler
        ' is invoked by reflection with a right-button event at 0,0.
        itm.Selected = True
        GetType(Form1).GetMethod("ListView1_MouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Lv(f), New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)})
    End Sub

    <Fact>
    Public Sub C1_ConsoleRedfishRoot()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CalnoVik.exe")
        ' Standard input gets the BMC's HTTPS host and is then closed, so any further read sees
        ' end of input; ReadToEnd comes before WaitForExit so that a full output pipe cannot stall
        ' the child.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ x") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            p.StandardInput.WriteLine(Bmc.HttpsHost)
            p.StandardInput.Close()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Contains("Redfish Root : Contoso BMC Mockup Contoso 1.15.0", output)
        End Using
    End Sub

    <Fact>
    Public Sub C3_ScanFillsRowsGroupsAndCounters()
        ' HttpHost is host:port, so index 1 of the split is the port.
        Dim port As String = Bmc.HttpHost.Split(":"c)(1)
        Dim rf As DeviceCredential = Cred(DeviceCredentialType.Redfish, "bmc")
        rf.Username = "admin" : rf.Password = "redfish" : rf.AuthProtocol = "HTTP" : rf.Port = CInt(port)
        Module1.Credentials.Add(rf)
        Module1.Credentials.Add(New DeviceCredential With {.CredentialType = DeviceCredentialType.SNMP, .CommunityRead = "public", .ProtocolVersion = 2, .Timeout = 500})
        Module1.Credentials.Add(New DeviceCredential With {.CredentialType = DeviceCredentialType.WMI, .Username = "u", .Password = "p", .Domain = "."})
        ' Three addresses give three rows: .1 answers as the Redfish BMC, with product, vendor and
        ' version in subitems 10 to 12, and .3 as the fixture's snmpd.
        Using f As Form1 = Scan("127.0.0.1", "127.0.0.3")
            Assert.Equal(3, Lv(f).Items.Count)
            Dim bmcRow As ListViewItem = Row(f, "127.0.0.1")
            Assert.Equal("localhost", bmcRow.Text)
            Assert.Equal("Active", bmcRow.SubItems(4).Text)
            Assert.Equal("Redfish", bmcRow.SubItems(5).Text)
            Assert.Equal({"Contoso BMC Mockup", "Contoso", "1.15.0"}, {bmcRow.SubItems(10).Text, bmcRow.SubItems(11).Text, bmcRow.SubItems(12).Text})
            Assert.Equal("Active devices", bmcRow.Group.Header)
            Dim agentRow As ListViewItem = Row(f, "127.0.0.3")
            ' Subitems 5 and 7 to 9 hold the protocol, the community, the object ID and the
            ' description; the other system fields exist only on the DiscoveredDevice in the row's
            ' Tag.
            Assert.Equal({"SNMP", "public", "1.3.6.1.4.1.9.1.797", "Catalyst 6000 test agent"}, {agentRow.SubItems(5).Text, agentRow.SubItems(7).Text, agentRow.SubItems(8).Text, agentRow.SubItems(9).Text})
            Dim agent As DiscoveredDevice = CType(agentRow.Tag, DiscoveredDevice)
            Assert.Equal({"core-switch", "noc@localhost", "Rack 12", "IOSSWITCH"}, {agent.SNMP_SystemName, agent.SNMP_SystemContact, agent.SNMP_SystemLocation, agent.DeviceType})
            Assert.Equal("3", f.ToolStripStatusActiveDevices.Text)
            Assert.Equal("Total Scanned 3 of 3", f.ToolStripStatusLabel3.Text)
            ' WMI is followed through the code only: Mono has no WMI, so the device is not a WMI device
            Dim device As DiscoveredDevice = CType(bmcRow.Tag, DiscoveredDevice)
            Assert.False(device.WMISupport)
            Assert.Equal("STDSYSLOG", device.DeviceType)
        End Using
    End Sub

    <Fact>
    Public Sub C4_RedfishCredentialFromTheDMTFMenuIsGroupedEditedAndKept()
        ' Both the menu item and the edit item open a frmCredentialWeb, which is found through
        ' Application.OpenForms; Single also proves only one such form is open.
        Using creds As New frmCredentials
            creds.Show()
            creds.DTMFRedfishToolStripMenuItem.PerformClick()
            Dim web As frmCredentialWeb = Application.OpenForms.OfType(Of frmCredentialWeb)().Single()
            web.txtName.Text = "bmc"
            web.txtUsername.Text = "admin"
            web.txtPassword.Text = "redfish"
            ' Index 1 of the protocol list is stored as HTTPS, as the reload below shows.
            web.cmbWebProtocol.SelectedIndex = 1
            web.NumericUpDownPort.Value = 8443
            web.cmdApply.PerformClick()
            Dim itm As ListViewItem = creds.lstViewCredentials.Items.Cast(Of ListViewItem)().Single()
            Assert.Equal("DTMF Redfish", itm.Group.Header)
            ' edit opens the same form on the selected credential
            itm.Selected = True
            ' The item named ToolStripSNMPEditCred also edits this Redfish credential, taking the
            ' selected list item.
            creds.ToolStripSNMPEditCred.PerformClick()
            Dim edit As frmCredentialWeb = Application.OpenForms.OfType(Of frmCredentialWeb)().Single()
            Assert.Equal("admin", edit.txtUsername.Text)
            edit.txtUsername.Text = "operator"
            edit.cmdApply.PerformClick()
        End Using
        ' credentials.xml keeps it across a restart
        Module1.Credentials = Nothing
        ' Because Credentials was cleared first, the values asserted can only come from
        ' credentials.xml in the test folder, which Apply must already have written.
        Module1.Credentials = Module1.LoadDeviceCredentials(Path.Combine(Dir, "credentials.xml"))
        Dim c As DeviceCredential = Module1.Credentials.Single()
        ' Single shows the edit replaced the credential instead of adding a second one.
        Assert.Equal({"bmc", "operator", "redfish", "HTTPS"}, {c.Name, c.Username, c.Password, c.AuthProtocol})
        Assert.Equal(DeviceCredentialType.Redfish, c.CredentialType)
        Assert.Equal(8443, c.Port)
    End Sub

    <Fact>
    Public Sub SNMPCommunityDialogWithNoEntryAddsOneAndAnUnknownNameIsNotFound()
        Dim added As SNMPCommunity = Nothing
        Using frm As New frmSNMPCred
            AddHandler frm.AddSNMPCred, Sub(c) added = c
            frm.Show()
            ' Nothing means there is no existing entry, so OK raises AddSNMPCred with a new
            ' community.
            frm.EditSNMPCredentials(Nothing)
            frm.TextBox1.Text = "private"
            frm.cmdOk.PerformClick()
        End Using
        Assert.Equal("private", added.CommunityName)
        Dim list As New SNMPCommunityCollection
        list.Add(added)
        ' Find gives the list index of a name: 0 for the only entry, -1 when absent.
        Assert.Equal({0, -1}, {list.Find("private"), list.Find("public")})
    End Sub

    <Fact>
    Public Sub C5_C6_C7_SaveXmlAndCsvThenLoad()
        Dim list As New List(Of DiscoveredDevice) From {
            New DiscoveredDevice With {.IPAddress = Module1.INET_ATON("127.0.0.10"), .DNSName = "ten", .Active = True, .DeviceType = "IOSSWITCH", .SNMP_SystemDescription = "switch"},
            New DiscoveredDevice With {.IPAddress = Module1.INET_ATON("127.0.0.9"), .Active = False, .RTT = -1}}
        Module1.SaveDeviceCollection(Path.Combine(Dir, "devices.xml"), list)
        Module1.SaveCSVReport(Path.Combine(Dir, "report.csv"), list)
        ' The CSV rows come out in ascending numeric address order, .9 before .10, although the
        ' list holds them the other way round; the inactive device has only its address.
        Assert.Equal({"127.0.0.9;;;;", "127.0.0.10;ten;IOSSWITCH;switch;"}, File.ReadAllLines(Path.Combine(Dir, "report.csv")))
        Dim loaded As List(Of DiscoveredDevice) = Module1.LoadDiscoveredDeviceList(Path.Combine(Dir, "devices.xml"))
        ' The XML keeps the list order (.10, then .9), a missing DNS name reloads as Nothing, and
        ' RTT -1 survives the round trip.
        Assert.Equal({"ten", Nothing}, loaded.Select(Function(d) d.DNSName).ToArray())
        Assert.Equal({True, False}, loaded.Select(Function(d) d.Active).ToArray())
        Assert.Equal(-1L, loaded(1).RTT)
        ' a folder that does not exist: the error reaches the menu, which shows it
        Assert.ThrowsAny(Of IOException)(Sub() Module1.SaveDeviceCollection(Path.Combine(Dir, "missing", "devices.xml"), list))
        ' ThrowsAny also accepts subclasses of IOException, such as DirectoryNotFoundException for
        ' the missing folder.
        Assert.ThrowsAny(Of IOException)(Sub() Module1.SaveCSVReport(Path.Combine(Dir, "missing", "report.csv"), list))
    End Sub

    <Fact>
    Public Sub C8_ContextMenuActionsOnAnActiveRow()
        Module1.Credentials.Add(Cred(DeviceCredentialType.SNMP, "public"))
        Module1.Credentials.Add(Cred(DeviceCredentialType.Redfish, "bmc"))
        Module1.Credentials.Add(Cred(DeviceCredentialType.WMI, "windows"))
        ' putty.exe in the application path records its arguments
        Dim log As String = Path.Combine(Dir, "actions.log")
        ' The script appends its arguments to actions.log, one line per start, and chmod +x lets
        ' it be started through its #!/bin/sh line.
        File.WriteAllText(Path.Combine(Dir, "putty.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & log & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(Dir, "putty.exe") & """").WaitForExit()
        Using f As Form1 = Scan("127.0.0.1", "127.0.0.1")
            RightClick(f, Row(f, "127.0.0.1"))
            Assert.Same(f.ContextMenuActions, Lv(f).ContextMenuStrip)
            Assert.Equal({"public"}, f.SNMPTestToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
            Assert.Equal({"bmc"}, f.RedfishTestToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())
            f.SSHToolStripMenuItem.PerformClick()
            f.TelnetToolStripMenuItem.PerformClick()
            ' Each start runs on its own, so the test waits up to 10 s for two lines and sorts
            ' them, because their order in the file is not fixed.
            WaitFor(Function() File.Exists(log) AndAlso File.ReadAllLines(log).Length = 2, 10)
            Assert.Equal({"-ssh @127.0.0.1", "-telnet @127.0.0.1"}, File.ReadAllLines(log).OrderBy(Function(l) l))
            ' The second entry of the copy submenu puts the address on the clipboard.
            f.CopyToClipboardToolStripMenuItem.DropDownItems(1).PerformClick()
            Assert.Equal("127.0.0.1", Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub C9_ColumnSortAndGroups()
        ' .8 to .10: addresses sort as numbers, not as text
        Using f As Form1 = Scan("127.0.0.8", "127.0.0.10")
            ' ListView1_ColumnClick is private, so a header click is invoked by reflection with
            ' the column index.
            Dim sortBy = Sub(col As Integer) GetType(Form1).GetMethod("ListView1_ColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Lv(f), New ColumnClickEventArgs(col)})
            Dim ips = Function() Lv(f).Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
            ' On the address column, the first click gives descending order and a second click
            ' reverses it.
            sortBy(1)
            Assert.Equal({"127.0.0.10", "127.0.0.9", "127.0.0.8"}, ips())
            sortBy(1)
            Assert.Equal({"127.0.0.8", "127.0.0.9", "127.0.0.10"}, ips())
            f.chkViewListViewGroups.Checked = False
            Assert.False(Lv(f).ShowGroups)
            f.chkViewListViewGroups.Checked = True
            Assert.True(Lv(f).ShowGroups)
        End Using
    End Sub

    <Fact>
    Public Sub MacVendorMatchesTheFirstSixHexDigits()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MacVendors.xml"), Path.Combine(Dir, "MacVendors.xml"))
        Module1.LoadMacAdresses()
        ' The prefix is the first six hex digits with the colons removed, so 00:0C:29:AB:CD:EF
        ' gives 000C29; a prefix that is not in the file gives Unknown Vendor.
        Assert.Equal("VMware", Module1.GetMacPrefix("00:0C:29:AB:CD:EF").Vendor)
        Assert.Equal("000C29", Module1.GetMacPrefix("00:0C:29:AB:CD:EF").MacPrefix)
        Assert.Equal("Unknown Vendor", Module1.GetMacPrefix("02:00:00:00:00:01").Vendor)
    End Sub
End Class
