' Runs a network scan from a Windows Forms window and shows each probed address as a row in a
' grouped list view. The start button resets the counters and the list, copies the timeout
' spinners into the public fields, and runs StartScan on a background thread. StartScan passes the
' address range and options to a netScannerClass, whose DeviceFound, DeviceNotFound and ScanEnd
' events call back into the form. Those handlers build one row per device, record it in
' ScannedDeviceList under a lock, and marshal the row and the counters to the UI thread with
' Invoke. The same list feeds the XML save, the CSV report and the reload path, and clicking an
' active row sets the device that the context-menu tools act on.
Imports System.Threading
Imports System.Text
Imports FGGeneral

Public Class Form1

    ''' <summary>
    ''' Default ping timeout, copied into NumericUpDownPingTimeout at construction and on Load. It
    ''' is overwritten from the spinner each time a scan starts.
    ''' </summary>
    Public GlobalPingTimeout As Integer = 5
    ''' <summary>
    ''' Default SNMP timeout. Assigning it to NumericUpDownSNMPTimeout throws if 3000 lies outside
    ''' that control's Minimum/Maximum range, so the designer range must include it.
    ''' </summary>
    Public GlobalSNMPTimeout As Integer = 3000

    Public Scanning As Boolean
    ''' <summary>
    ''' Created on the first scan and reused afterwards, so its event handlers are attached exactly
    ''' once.
    ''' </summary>
    Public Scanner As netScannerClass
    Public UpdateThread As Thread
    ''' <summary>
    ''' A single ThreadStart shared by every scan; each click wraps it in a new Thread, because a
    ''' Thread object cannot be started twice.
    ''' </summary>
    Private getScannerthreadstart As New ThreadStart(AddressOf StartScan)
    Public CommunityArray As New ArrayList

    ' COSTANT FOR LISTVIEW SUBITEM COLORS
    Private TotalScan As Long
    ''' <summary>
    ''' Counters are changed inside SyncLock ScannedDeviceList by the found/not-found handlers and
    ''' shown by the status-label updaters. TotalScan is the size of the requested range.
    ''' </summary>
    Private FoundDevices, NotFoundDevices, TotalScanned As Integer

    ''' <summary>
    ''' Holds the PutInfoToListView delegate bound to PutToListView. It is set before any device
    ''' handler runs, because those handlers pass it to Invoke.
    ''' </summary>
    Private d As [Delegate]

    ''' <summary>
    ''' notfound and found are bound to the status-label updaters. Like d, they must be assigned
    ''' before a scan or a file load feeds any device to the handlers.
    ''' </summary>
    Private notfound As [Delegate]
    Private found As [Delegate]
    Private cmd As [Delegate]
    ''' <summary>
    ''' Device of the last active row clicked. The SNMP, Redfish, HTTP, HTTPS, SSH and Telnet menu
    ''' handlers all read its IP address.
    ''' </summary>
    Private SelectedDevice As DiscoveredDevice
    ''' <summary>
    ''' Every device reported in the current scan or load, found or not. The save and CSV menu items
    ''' write it out, and it also serves as the lock object for the counters.
    ''' </summary>
    Private ScannedDeviceList As New List(Of DiscoveredDevice)

    ''' <summary>
    ''' The delegate types let Control.Invoke run the matching methods on the UI thread, with their
    ''' arguments passed as an object array.
    ''' </summary>
    Private Delegate Sub PutInfoToListView(itm As ListViewItem)
    Private Delegate Sub EndScanCMD()
    Private Delegate Sub UpdateFoundDevices(count As Integer)
    Private Delegate Sub UpdateNotFoundDevices(count As Integer)

    Public Sub New()
        InitializeComponent()
        Me.Text = "Contoso Network Scanner 2.3"
        ' Shows the default timeouts before the form loads. Form1_Load sets the same values again
        ' after loading credentials.
        NumericUpDownPingTimeout.Value = GlobalPingTimeout
        NumericUpDownSNMPTimeout.Value = GlobalSNMPTimeout
    End Sub

    ''' <summary>
    ''' Resets all per-scan state on the UI thread before the worker starts. Any exception is
    ''' swallowed, so a failure here leaves the button as it was.
    ''' </summary>
    Private Sub cmdStartScanning_Click(sender As Object, e As EventArgs) Handles cmdStartScanning.Click
        Try

            ' Rebuilds the columns and groups. A previous sort, grouping or row set therefore
            ' never carries over into a new scan.
            InitListView()
            TotalScan = 0
            FoundDevices = 0
            NotFoundDevices = 0
            TotalScanned = 0
            d = New PutInfoToListView(AddressOf PutToListView)

            notfound = New UpdateNotFoundDevices(AddressOf UpdateNotFoundDeviceToListView)
            found = New UpdateFoundDevices(AddressOf UpdateFoundDeviceToListView)

            ' Called from the UI thread, Invoke runs the updater at once, setting both status
            ' counts to 0 and showing "Total Scanned 0 of 0".
            Invoke(found, FoundDevices)
            Invoke(notfound, NotFoundDevices)
            ScannedDeviceList.Clear()

            ' The spinners are read here, on the UI thread, so StartScan can use the plain integer
            ' fields from the background thread.
            GlobalPingTimeout = Convert.ToInt32(NumericUpDownPingTimeout.Value)
            GlobalSNMPTimeout = Convert.ToInt32(NumericUpDownSNMPTimeout.Value)


            ' A background thread does not keep the process alive, so closing the form ends a scan
            ' in progress.
            If Not Scanning Then
                UpdateThread = New Thread(getScannerthreadstart)
                UpdateThread.IsBackground = True
                UpdateThread.Name = "WMIProcess"
                UpdateThread.Start()
            End If
            ' The button stays disabled until ScanEnded marshals ChangeStartScanCmd back to the UI
            ' thread.
            cmdStartScanning.Text = "Scanning"
            cmdStartScanning.Enabled = False
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Runs on the "WMIProcess" thread. Scanner.Scan receives the numeric start and end addresses,
    ''' both credential lists, both timeouts and the four discovery check boxes. Errors are shown in
    ''' a message box instead of ending the thread.
    ''' </summary>
    Public Sub StartScan()
        Try
            ' Inclusive size of the range, used as the "of N" in the status bar. For example, if
            ' INET_ATON gives 100 for AltaBex1 and 110 for AltaBex2, TotalScan is 110 - 100 + 1 =
            ' 11.
            TotalScan = INET_ATON(AltaBex2.getIPAddress) - INET_ATON(AltaBex1.getIPAddress) + 1
            ' Handlers are added only when the scanner is first created. Adding them on every scan
            ' would make each later device event fill in a row several times.
            If IsNothing(Scanner) Then
                Scanner = New netScannerClass
                AddHandler Scanner.DeviceFound, AddressOf PutFoundDeviceToListView
                AddHandler Scanner.DeviceNotFound, AddressOf PutNotFoundDeviceToListView
                AddHandler Scanner.ScanEnd, AddressOf ScanEnded
                Scanner.Scan(INET_ATON(AltaBex1.getIPAddress), INET_ATON(AltaBex2.getIPAddress), SNMPCommunityArray.getList(), WMICredArray.getList(), GlobalPingTimeout, GlobalSNMPTimeout, False, chkArpScan.Checked, chkWMIDiscovery.Checked, chkSNMPDiscovery.Checked, chkDTMFRedfishDiscovery.Checked)
            Else
                Scanner.Scan(INET_ATON(AltaBex1.getIPAddress), INET_ATON(AltaBex2.getIPAddress), SNMPCommunityArray.getList(), WMICredArray.getList(), GlobalPingTimeout, GlobalSNMPTimeout, False, chkArpScan.Checked, chkWMIDiscovery.Checked, chkSNMPDiscovery.Checked, chkDTMFRedfishDiscovery.Checked)
            End If


        Catch ex As Exception
            MsgBox("Error " + ex.Message, MsgBoxStyle.Critical, "Scanner Error")
        End Try
    End Sub

    ''' <summary>
    ''' Called when the scanner reports the end of the scan. It only re-enables the start button,
    ''' marshalled through Invoke because the call may come from the scan thread.
    ''' </summary>
    Public Sub ScanEnded(Devicelist As DiscoveredDevicesCollection)
        Try


            Dim del As [Delegate]
            del = New EndScanCMD(AddressOf ChangeStartScanCmd)
            Invoke(del)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Restores the button so another scan can be started. It must run on the UI thread, which is
    ''' why ScanEnded reaches it through Invoke.
    ''' </summary>
    Public Sub ChangeStartScanCmd()
        Try
            cmdStartScanning.Text = "Start Scanning"
            cmdStartScanning.Enabled = True

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears items and columns and adds 13 columns in a fixed order. Subitem indexes used
    ''' elsewhere depend on that order: 1 IP address, 4 State, 6 RTT. Groups are added by key so
    ''' rows can be placed by "FOUND" or "NOTFOUND".
    ''' </summary>
    Public Sub InitListView()
        Try

            ListView1.Items.Clear()
            ListView1.Columns.Clear()
            ListView1.ShowItemToolTips = True
            ListView1.FullRowSelect = True

            ListView1.Columns.Add(New ColHeader("Hostname", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("IP Address", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("Mac Address", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("Mac Vendor", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("State", 100, HorizontalAlignment.Center, True))
            ListView1.Columns.Add(New ColHeader("Agents", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("RTT", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("Community", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("OID", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("Description", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("Redfish Product", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("Redfish Vendor", 100, HorizontalAlignment.Left, True))
            ListView1.Columns.Add(New ColHeader("Redfish Version", 100, HorizontalAlignment.Left, True))
            ' Each call adds another group with the same key. ListView1.Groups("FOUND") returns
            ' the first match.
            ListView1.Groups.Add("FOUND", "Active devices")
            ListView1.Groups.Add("NOTFOUND", "Not Active Devices")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a row for a responding device on the calling thread, which may be the scan thread,
    ''' then hands it to PutToListView through Invoke. It adds exactly one subitem per column after
    ''' the item text, so later indexes such as SubItems(4) line up with InitListView.
    ''' </summary>
    Public Sub PutFoundDeviceToListView(Device As DiscoveredDevice)
        Dim itm As New ListViewItem
        Dim ToolTip As New StringBuilder

        Try
            ' The lock guards the shared list and the counters, because device events can overlap
            ' while the scan runs.
            SyncLock ScannedDeviceList
                ScannedDeviceList.Add(Device)
            End SyncLock
            ' Without this, per-subitem colours such as the green State cell would be ignored and
            ' the item style used instead.
            itm.UseItemStyleForSubItems = False
            ' The first column shows the DNS name when there is one and falls back to the dotted
            ' IP address. For example, a device with no DNS name shows its IP in both of the first
            ' two columns.
            If Not String.IsNullOrEmpty(Device.DNSName) Then
                itm.Text = Device.DNSName
            Else
                itm.Text = INET_NTOA(Device.IPAddress)
            End If
            itm.Tag = Device

            ' The row is stored in Tag so that ListView1_MouseClick can get the DiscoveredDevice
            ' back when the row is clicked.
            If Not String.IsNullOrEmpty(INET_NTOA(Device.IPAddress)) Then
                itm.SubItems.Add(INET_NTOA(Device.IPAddress))
            Else
                itm.SubItems.Add("")
            End If


            If Not String.IsNullOrEmpty(Device.MacAddress) Then
                itm.SubItems.Add(Device.MacAddress.ToUpper)
            Else
                itm.SubItems.Add("")
            End If

            ' Vendor column: empty when the MAC is empty, and "No Vendor" when the lookup returns
            ' Nothing or an empty vendor. Otherwise it shows the vendor text, so exactly one
            ' subitem is added on every path.
            Dim macl As MacAddressLookup = Nothing
            If Not String.IsNullOrEmpty(Device.MacAddress) Then
                macl = GetMacPrefix(Device.MacAddress.ToUpper)
                If Not IsNothing(macl) Then
                    If Not String.IsNullOrEmpty(macl.Vendor.ToString) Then
                        Dim vendor As String = GetMacPrefix(Device.MacAddress.ToUpper).Vendor.ToString
                        If Not String.IsNullOrEmpty(vendor) Then
                            itm.SubItems.Add(vendor)
                        Else
                            itm.SubItems.Add("No Vendor")
                        End If
                    Else
                        itm.SubItems.Add("No Vendor")
                    End If
                Else
                    itm.SubItems.Add("No Vendor")
                End If
            Else
                itm.SubItems.Add("") 'Mac Vendor
            End If

            ' State is subitem 4, right after text, IP, MAC and vendor. This index must match the
            ' column order in InitListView.
            itm.SubItems.Add("Active")
            itm.SubItems(4).BackColor = Color.Green
            itm.SubItems(4).ForeColor = Color.White

            ' The first three branches cover every case where SNMP or WMI is reported. A Redfish
            ' label therefore appears only when neither is reported; a device with SNMP and
            ' Redfish but no WMI shows "SNMP".
            If Device.SNMPSupport And Device.WMISupport Then
                itm.SubItems.Add("SNMP/WMI")
            ElseIf Device.SNMPSupport And Not Device.WMISupport Then
                itm.SubItems.Add("SNMP")
            ElseIf Not Device.SNMPSupport And Device.WMISupport Then
                itm.SubItems.Add("WMI")
            ElseIf Device.RedfishSupport And Device.SNMPSupport Then
                itm.SubItems.Add("SNMP/Redfish")
            ElseIf Device.RedfishSupport Then
                itm.SubItems.Add("Redfish")
            ElseIf Not Device.SNMPSupport And Not Device.WMISupport Then
                itm.SubItems.Add("None")
            Else
                itm.SubItems.Add("None")
            End If


            ' RTT is subitem 6, which ListView1_ColumnClick sorts with ListViewLongItemSorter.
            If Not String.IsNullOrEmpty(Device.RTT) Then
                itm.SubItems.Add(Device.RTT)
            Else
                itm.SubItems.Add("")
            End If

            If Not String.IsNullOrEmpty(Device.SNMPCommunity) Then
                itm.SubItems.Add(Device.SNMPCommunity)
            Else
                itm.SubItems.Add("")
            End If

            If Not String.IsNullOrEmpty(Device.SNMP_OID) Then
                itm.SubItems.Add(Device.SNMP_OID)
            Else
                itm.SubItems.Add("")
            End If

            ' The description prefers the SNMP system description whenever SNMP is supported, and
            ' uses the WMI operating system only when WMI alone is reported.
            If Device.SNMPSupport And Device.WMISupport Then
                itm.SubItems.Add(Device.SNMP_SystemDescription)
            ElseIf Not Device.SNMPSupport And Device.WMISupport Then
                itm.SubItems.Add(Device.WMIOperatingSystem)
            ElseIf Device.SNMPSupport And Not Device.WMISupport Then
                itm.SubItems.Add(Device.SNMP_SystemDescription)
            ElseIf Not Device.SNMPSupport And Not Device.WMISupport Then
                itm.SubItems.Add("")

            Else
                itm.SubItems.Add("")
            End If

            'REDFISH INFO
            If String.IsNullOrEmpty(Device.RedfishProduct) Then
                itm.SubItems.Add("")
            Else
                itm.SubItems.Add(Device.RedfishProduct)

            End If

            If String.IsNullOrEmpty(Device.RedfishVendor) Then
                itm.SubItems.Add("")


            Else
                itm.SubItems.Add(Device.RedfishVendor)

            End If
            If String.IsNullOrEmpty(Device.RedfishVersion) Then

                itm.SubItems.Add("")
            Else
                itm.SubItems.Add(Device.RedfishVersion)
            End If
            '***END REDFISH****
            itm.Group = ListView1.Groups("FOUND")

            'BUILD TOOLTIP
            ToolTip.AppendLine("DNS : " + Device.DNSName)
            ' The tooltip repeats the row's details across several lines; ShowItemToolTips, set in
            ' InitListView, makes it visible on hover.
            ToolTip.AppendLine("RTT : " & Device.RTT & " ms")
            ToolTip.AppendLine("")
            ToolTip.AppendLine("IP Address  : " + INET_NTOA(Device.IPAddress))
            If Not String.IsNullOrEmpty(Device.MacAddress) Then
                ToolTip.AppendLine("MAC Address : " + Device.MacAddress.ToUpper)
                macl = GetMacPrefix(Device.MacAddress.ToUpper)
                If Not IsNothing(macl) Then
                    ToolTip.AppendLine("MAC Vendor  : " + macl.Vendor.ToString)
                End If
            End If
            ToolTip.AppendLine("")
            ToolTip.AppendLine("Description : " + Device.SNMP_SystemDescription)
            ToolTip.AppendLine("")
            If Not String.IsNullOrEmpty(Device.WMIOperatingSystem) Then
                ToolTip.AppendLine("WMI Description " + Device.WMIOperatingSystem)
            End If

            itm.ToolTipText = ToolTip.ToString

            ' Invoke blocks until PutToListView has added the row on the UI thread. When this
            ' method is called from the load menu, it already runs on the UI thread and the row is
            ' added directly.
            Invoke(d, itm)
            ' The counters are raised only after the row is added, so the status bar never counts
            ' a row that is not in the list yet.
            SyncLock ScannedDeviceList
                FoundDevices += 1
                TotalScanned += 1
            End SyncLock
            ' The count is passed by value. A later event may have raised FoundDevices again
            ' before the label is drawn.
            Invoke(found, FoundDevices)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical, "Error in PutFoundDeviceToListview")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a row for an address that did not respond. It adds the same 12 subitems as the found
    ''' path, so sorting and column indexes behave the same, and it shows the State cell in red.
    ''' </summary>
    Public Sub PutNotFoundDeviceToListView(Device As DiscoveredDevice)

        Try
            SyncLock ScannedDeviceList
                ScannedDeviceList.Add(Device)
            End SyncLock
            Dim itm As New ListViewItem
            itm.UseItemStyleForSubItems = False
            If Not String.IsNullOrEmpty(Device.DNSName) Then
                itm.Text = Device.DNSName
            Else
                itm.Text = INET_NTOA(Device.IPAddress)
            End If
            ' Because UseItemStyleForSubItems is False, each subitem's colours are set on their
            ' own to keep not-found rows readable.
            itm.SubItems(0).ForeColor = Color.Black
            itm.SubItems(0).BackColor = Color.Transparent
            ' Tag holds the IP address, not the device. When the row is clicked, TryCast to
            ' DiscoveredDevice gives Nothing, so a not-found row gets no context menu.
            itm.Tag = Device.IPAddress

            itm.SubItems.Add(INET_NTOA(Device.IPAddress))
            itm.SubItems(1).ForeColor = Color.Black
            itm.SubItems(1).BackColor = Color.Transparent

            itm.SubItems.Add(Device.MacAddress) 'MAC ADDRESS
            itm.SubItems(2).ForeColor = Color.Black
            itm.SubItems(2).BackColor = Color.White

            itm.SubItems.Add("") 'MacVendor NOT IMPLEMENTD
            itm.SubItems(3).ForeColor = Color.Black
            itm.SubItems(3).BackColor = Color.Transparent

            itm.SubItems.Add("Not Active")
            itm.SubItems(4).ForeColor = Color.White
            itm.SubItems(4).BackColor = Color.Red

            itm.SubItems.Add("None") 'AGENT SUPPORT
            itm.SubItems(5).ResetStyle()

            ' "0" instead of an empty string keeps the RTT column numeric for the column-6 sorter.
            itm.SubItems.Add("0") 'RTT
            itm.SubItems(6).ForeColor = Color.Black
            itm.SubItems(6).BackColor = Color.White

            itm.SubItems.Add(Device.SNMPCommunity)
            itm.SubItems(7).ForeColor = Color.Black
            itm.SubItems(7).BackColor = Color.Transparent

            itm.SubItems.Add(Device.SNMP_OID)
            itm.SubItems(8).ForeColor = Color.Black
            itm.SubItems(8).BackColor = Color.Transparent

            itm.SubItems.Add(Device.SNMP_SystemDescription)
            itm.SubItems(9).ForeColor = Color.Black
            itm.SubItems(9).BackColor = Color.Transparent


            ' Three empty subitems fill the Redfish columns so every row has all 13 cells.
            itm.SubItems.Add("") 'REDFISHPRODUCT
            itm.SubItems.Add("") 'REDFISHVENDOR
            itm.SubItems.Add("") 'REDFISHVERSION

            ' Placed in the "Not Active Devices" group, which is shown only while
            ' ListView1.ShowGroups is on.
            itm.Group = ListView1.Groups("NOTFOUND")

            ' Same ordering as the found path: the row is added on the UI thread before the
            ' counters are raised under the lock.
            Invoke(d, itm)
            SyncLock ScannedDeviceList
                NotFoundDevices += 1
                TotalScanned += 1
            End SyncLock
            Invoke(notfound, NotFoundDevices)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke. After each row is added, every column is resized, so
    ''' the widths follow the longest text seen so far.
    ''' </summary>
    Public Sub PutToListView(Itm As ListViewItem)
        Try

            ListView1.BeginUpdate()
            ListView1.Items.Add(Itm)
            UpdateListViewColumnWidth(ListView1)

            ListView1.EndUpdate()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the active count and the overall progress. TotalScanned is read without the lock,
    ''' so the label shows whatever value it has at that moment.
    ''' </summary>
    Public Sub UpdateFoundDeviceToListView(count As Integer)
        Try
            ToolStripStatusActiveDevices.Text = count.ToString
            ToolStripStatusLabel3.Text = "Total Scanned " & TotalScanned & " of " & TotalScan
        Catch ex As Exception

        End Try
    End Sub

    Public Sub UpdateNotFoundDeviceToListView(count As Integer)
        Try
            ToolStripStatusNotActiveDevices.Text = count.ToString
            ToolStripStatusLabel3.Text = "Total Scanned " & TotalScanned & " of " & TotalScan
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Width -2 asks the WinForms list view to size each column to its header and contents.
    ''' </summary>
    Public Sub UpdateListViewColumnWidth(selectedListView As ListView)
        Try


            Dim columnCount As Integer = selectedListView.Columns.Count
            Dim columnIndex As Integer
            For columnIndex = 0 To columnCount - 1
                selectedListView.Columns(columnIndex).Width = -2
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the in-memory ScannedDeviceList, not the list view rows, so sorting or grouping has
    ''' no effect on the file.
    ''' </summary>
    Private Sub SaveDeviceListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveDeviceListToolStripMenuItem.Click
        Try

            Dim SaveFileDialog1 As New SaveFileDialog
            SaveFileDialog1.Filter = "(*.xml)|*.xml"
            Dim results As DialogResult = SaveFileDialog1.ShowDialog()
            If results = DialogResult.OK Then
                Module1.SaveDeviceCollection(SaveFileDialog1.FileName, ScannedDeviceList)
            End If

        Catch ex As Exception
            MsgBox("Error in Save Devicelist " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replays a saved device list through the same row builders used by a live scan, choosing the
    ''' found or not-found path from Active.
    ''' </summary>
    Private Sub LoadDiscoveredDevicveListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoadDiscoveredDevicveListToolStripMenuItem.Click

        Try

            Dim OpenFileDialog1 As New OpenFileDialog()

            ' The view, counters and delegates are reset before the dialog opens. Cancelling
            ' therefore leaves an empty list, and TotalScan stays 0, so the status reads "of 0".
            InitListView()
            TotalScan = 0
            FoundDevices = 0
            NotFoundDevices = 0
            TotalScanned = 0
            ' The row builders call Invoke on these delegates, so they must be set here even when
            ' no scan has run yet.
            d = New PutInfoToListView(AddressOf PutToListView)
            notfound = New UpdateNotFoundDevices(AddressOf UpdateNotFoundDeviceToListView)
            found = New UpdateFoundDevices(AddressOf UpdateFoundDeviceToListView)
            ScannedDeviceList.Clear()

            OpenFileDialog1.Filter = "(*.xml)|*.xml"
            Dim results As DialogResult = OpenFileDialog1.ShowDialog()
            If results = DialogResult.OK Then
                Dim Devices As List(Of DiscoveredDevice) = Module1.LoadDiscoveredDeviceList(OpenFileDialog1.FileName)
                ' The outer BeginUpdate/EndUpdate pair holds off redrawing while every loaded
                ' device is added.
                ListView1.BeginUpdate()
                For Each device As DiscoveredDevice In Devices
                    If device.Active Then
                        PutFoundDeviceToListView(device)
                    Else
                        PutNotFoundDeviceToListView(device)
                    End If

                Next
                ListView1.EndUpdate()
            End If
        Catch ex As Exception
            MsgBox("Error in Load Devicelist " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the credentials window modelessly, so the main form stays usable while it is open.
    ''' </summary>
    Private Sub cmdCredentials_Click(sender As Object, e As EventArgs) Handles cmdCredentials.Click

        Try
            Dim formcred As New frmCredentials
            formcred.Show()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' LoadCredentials and LoadMacAdresses run before any scan or row click. Module1.Credentials
    ''' feeds the test menus, and GetMacPrefix serves the vendor column.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            LoadCredentials()
            LoadMacAdresses()

            NumericUpDownPingTimeout.Value = GlobalPingTimeout
            NumericUpDownSNMPTimeout.Value = GlobalSNMPTimeout
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes the same ScannedDeviceList used by the XML save, as CSV.
    ''' </summary>
    Private Sub SaveCSVReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveCSVReportToolStripMenuItem.Click
        Try

            Dim SaveFileDialog1 As New SaveFileDialog
            SaveFileDialog1.Filter = "(*.csv)|*.csv"
            Dim results As DialogResult = SaveFileDialog1.ShowDialog()
            If results = DialogResult.OK Then
                Module1.SaveCSVReport(SaveFileDialog1.FileName, ScannedDeviceList)
            End If
        Catch ex As Exception
            MsgBox("Error in Save CSV Report " + ex.Message)
        End Try
    End Sub

    Private Sub ListView1_Click(sender As Object, e As EventArgs) Handles ListView1.Click

    End Sub

    ''' <summary>
    ''' Each click on a header flips that column's Ascending flag and sets a new sorter. The first
    ''' click on a column sorts ascending, the second descending, and so on.
    ''' </summary>
    Private Sub ListView1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListView1.ColumnClick
        Dim sort As System.Windows.Forms.SortOrder = Nothing
        Dim foundcolumnItemNull As Boolean = True
        Try

            ' Has the column been sorted
            Dim colHead As ColHeader = CType(ListView1.Columns(e.Column), ColHeader)
            ' The ElseIf below compares with foundcolumnItemNull, which is True, so it is taken
            ' exactly when the column is currently ascending.
            Dim currentSort As Boolean = colHead.Ascending

            If currentSort = False Then
                sort = System.Windows.Forms.SortOrder.Ascending
                colHead.Ascending = True

            ElseIf currentSort = foundcolumnItemNull Then

                sort = System.Windows.Forms.SortOrder.Descending
                colHead.Ascending = False

            End If

            ' Create ascending or descending list sorter
            Select Case e.Column

                ' Column 1 (IP Address) uses the IP-aware sorter.
                Case 1

                    ListView1.ListViewItemSorter = New ListviewIPAddressItemSorter(e.Column, sort)


                ' Column 6 (RTT) uses the long-number sorter. Every other column sorts as text.
                Case 6

                    ListView1.ListViewItemSorter = New ListViewLongItemSorter(e.Column, sort)
                Case Else

                    ListView1.ListViewItemSorter = New ObjectListviewTextItemSorter(e.Column, sort)

            End Select

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets up the context menu for a single selected active device. Rows whose Tag is not a
    ''' DiscoveredDevice, or whose device is inactive, clear ContextMenuStrip so no action menu
    ''' appears.
    ''' </summary>
    Private Sub ListView1_MouseClick(sender As Object, e As MouseEventArgs) Handles ListView1.MouseClick
        Dim itm As ListViewItem
        Dim Device As DiscoveredDevice
        Dim ClipboardMenuItemHostname As ToolStripMenuItem
        Dim ClipboardMenuItemIPAddress As ToolStripMenuItem
        Dim ClipboardMenuItemMacAddress As ToolStripMenuItem

        Try
            ' With no selection or several selected rows nothing changes, and the previous
            ' ContextMenuStrip and SelectedDevice stay in place.
            If ListView1.SelectedItems.Count = 1 Then
                itm = ListView1.SelectedItems(0)
                If Not IsNothing(itm) Then
                    If Not IsNothing(itm.Tag) Then

                        ' TryCast gives Nothing for not-found rows, whose Tag holds only an IP
                        ' address.
                        Device = TryCast(itm.Tag, DiscoveredDevice)

                        If Not IsNothing(Device) Then
                            If Device.Active Then
                                ListView1.ContextMenuStrip = ContextMenuActions
                                ' Remembered for the menu handlers, which run later from a
                                ' separate click and cannot read the row themselves.
                                SelectedDevice = Device
                                CopyToClipboardToolStripMenuItem.DropDownItems.Clear()

                                If Not IsNothing(Device) Then


                                    ' Each clipboard entry's text is the value itself, so
                                    ' CopyToClipboard can copy itm.Text without knowing which
                                    ' field it came from.
                                    ClipboardMenuItemHostname = New ToolStripMenuItem
                                    ClipboardMenuItemHostname.Text = Device.DNSName
                                    AddHandler ClipboardMenuItemHostname.Click, AddressOf CopyToClipboard
                                    CopyToClipboardToolStripMenuItem.DropDownItems.Add(ClipboardMenuItemHostname)

                                    ClipboardMenuItemIPAddress = New ToolStripMenuItem
                                    ClipboardMenuItemIPAddress.Text = INET_NTOA(Device.IPAddress)
                                    AddHandler ClipboardMenuItemIPAddress.Click, AddressOf CopyToClipboard
                                    CopyToClipboardToolStripMenuItem.DropDownItems.Add(ClipboardMenuItemIPAddress)

                                    ClipboardMenuItemMacAddress = New ToolStripMenuItem
                                    ClipboardMenuItemMacAddress.Text = Device.MacAddress
                                    AddHandler ClipboardMenuItemMacAddress.Click, AddressOf CopyToClipboard
                                    CopyToClipboardToolStripMenuItem.DropDownItems.Add(ClipboardMenuItemMacAddress)


                                End If
                                ' The test submenus are rebuilt on every click from
                                ' Module1.Credentials, so credentials added in the credentials
                                ' window appear without restarting.
                                SNMPTestToolStripMenuItem.DropDownItems.Clear()

                                Dim List As List(Of DeviceCredential) = Module1.Credentials.Where(Function(s) (s.CredentialType = DeviceCredentialType.SNMP)).ToList()

                                If Not List Is Nothing Then
                                    For Each Credential As DeviceCredential In List
                                        Dim ItemMenu As New ToolStripMenuItem

                                        ItemMenu.Text = Credential.Name
                                        ItemMenu.Tag = Credential
                                        AddHandler ItemMenu.Click, AddressOf SNMPTest
                                        SNMPTestToolStripMenuItem.DropDownItems.Add(ItemMenu)

                                    Next
                                End If

                                RedfishTestToolStripMenuItem.DropDownItems.Clear()

                                Dim ListRedfish As List(Of DeviceCredential) = Module1.Credentials.Where(Function(s) (s.CredentialType = DeviceCredentialType.Redfish)).ToList()

                                If Not ListRedfish Is Nothing Then
                                    For Each Credential As DeviceCredential In ListRedfish
                                        Dim ItemMenu As New ToolStripMenuItem

                                        ItemMenu.Text = Credential.Name
                                        ItemMenu.Tag = Credential
                                        AddHandler ItemMenu.Click, AddressOf RedfishTest
                                        RedfishTestToolStripMenuItem.DropDownItems.Add(ItemMenu)

                                    Next
                                End If

                            Else
                                ListView1.ContextMenuStrip = Nothing
                            End If


                        Else
                            ListView1.ContextMenuStrip = Nothing
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            ListView1.ContextMenuStrip = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Asks the selected device for its SNMP system description using the read community of the
    ''' credential stored in the menu item's Tag. A Nothing response shows no message.
    ''' </summary>
    Private Sub SNMPTest(sender As Object, e As EventArgs)
        Dim SnmpInfo As New LanroZo.SNMP_Info
        Dim Response As SNMP_Data
        Try
            If TypeOf sender Is ToolStripMenuItem Then

                Dim itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If Not itm Is Nothing Then
                    Dim credential As DeviceCredential = CType(itm.Tag, DeviceCredential)
                    ' The empty third argument is passed unchanged to getSNMP_SysDescr.
                    Response = SnmpInfo.getSNMP_SysDescr(INET_NTOA(SelectedDevice.IPAddress), credential.CommunityRead, "")
                    If Not Response Is Nothing Then
                        If Response.Status Then
                            MsgBox((Response.Value).ToString, MsgBoxStyle.Information, "SNMP Test")
                        Else
                            MsgBox(Response.StatusText, MsgBoxStyle.Information, "SNMP Test")
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Queries the Redfish service root on the selected device with the clicked credential and
    ''' shows product, vendor and version, or the failure text.
    ''' </summary>
    Private Sub RedfishTest(sender As Object, e As EventArgs)
        Dim Response As RedfishServiceRootResult = Nothing

        Try
            If TypeOf sender Is ToolStripMenuItem Then

                Dim itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                If Not itm Is Nothing Then
                    Dim credential As DeviceCredential = CType(itm.Tag, DeviceCredential)
                    Dim redfish As RedFishApiStandard.RedfishApiClass


                    ' Only the exact strings "HTTP" and "HTTPS" build a client. Any other protocol
                    ' leaves Response as Nothing, which leads to the "No data" message below.
                    Select Case credential.AuthProtocol
                        Case "HTTP"

                            redfish = New RedFishApiStandard.RedfishApiClass(INET_NTOA(SelectedDevice.IPAddress) & ":" & credential.Port, credential.Username, credential.Password, RedFishApiStandard.RedfishApiClass.HTTPProtocol.HTTP)

                            Response = redfish.redfishDiscoverServiceRoot()

                        Case "HTTPS"

                            redfish = New RedFishApiStandard.RedfishApiClass(INET_NTOA(SelectedDevice.IPAddress) & ":" & credential.Port, credential.Username, credential.Password, RedFishApiStandard.RedfishApiClass.HTTPProtocol.HTTPS)

                            Response = redfish.redfishDiscoverServiceRoot()

                    End Select

                    If Not Response Is Nothing Then
                        If Response.Status Then
                            Dim rootService As ServiceRoot = Response.Root
                            MsgBox((rootService.Product + " " + rootService.Vendor + " " + rootService.RedfishVersion), MsgBoxStyle.Information, "Redfish Test")
                        Else
                            MsgBox(Response.StatusText, MsgBoxStyle.Information, "Redfish Error Test")
                        End If
                    Else
                        MsgBox("No data to returned", MsgBoxStyle.Information, "Redfish Error Test")
                    End If


                End If
            End If
        Catch ex As Exception

            MsgBox("Error in Redfish test", MsgBoxStyle.Critical, "Redfish Test Error")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the clicked clipboard menu entry's text. Clipboard.SetText rejects empty text, so an
    ''' entry for an empty hostname or MAC copies nothing, and the empty Catch hides that.
    ''' </summary>
    Private Sub CopyToClipboard(sender As Object, e As EventArgs)
        Try
            If Not IsNothing(sender) Then
                If TypeOf sender Is ToolStripMenuItem Then
                    Dim itm As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
                    If Not IsNothing(itm) Then

                        My.Computer.Clipboard.SetText(itm.Text)
                    End If
                End If
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected device's address with the system's default handler for http URLs.
    ''' </summary>
    Private Sub HTTPToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HTTPToolStripMenuItem.Click

        Try

            If Not IsNothing(SelectedDevice) Then
                Process.Start("http://" + INET_NTOA(SelectedDevice.IPAddress))
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub HTTPSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HTTPSToolStripMenuItem.Click
        Try

            If Not IsNothing(SelectedDevice) Then
                Process.Start("https://" + INET_NTOA(SelectedDevice.IPAddress))
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' PuttyCommandLine builds the SSH command with empty third and fourth arguments. Nothing is
    ''' launched when it returns an empty string.
    ''' </summary>
    Private Sub SSHToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SSHToolStripMenuItem.Click
        Try
            If Not IsNothing(SelectedDevice) Then

                Dim puttycommand As String = ManagementPutty.PuttyCommandLine(INET_NTOA(SelectedDevice.IPAddress), RemoteManagementProtocol.SSH, "", "")
                If Not String.IsNullOrEmpty(puttycommand) Then
                    ManagementPutty.StartPuttyCommand(puttycommand)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TelnetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TelnetToolStripMenuItem.Click
        If Not IsNothing(SelectedDevice) Then
            Dim puttycommand As String = ManagementPutty.PuttyCommandLine(INET_NTOA(SelectedDevice.IPAddress), RemoteManagementProtocol.Telnet, "", "")
            If Not String.IsNullOrEmpty(puttycommand) Then
                ManagementPutty.StartPuttyCommand(puttycommand)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only toggles how groups are displayed. Each row keeps its FOUND or NOTFOUND group either
    ''' way.
    ''' </summary>
    Private Sub chkViewListViewGroups_CheckedChanged(sender As Object, e As EventArgs) Handles chkViewListViewGroups.CheckedChanged
        Try
            If chkViewListViewGroups.Checked Then
                ListView1.ShowGroups = True
            Else
                ListView1.ShowGroups = False
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
