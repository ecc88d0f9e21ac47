' Sweeps a numeric range of IPv4 addresses, probes each one, and builds a DiscoveredDevice record
' for it, reporting progress through events. Scan expands ScanSettings' StartIP..EndIP into an
' array and hands each address to ScanDevice on at most two parallel workers. ScanDevice probes by
' ICMP or ARP, then fills in the MAC, DNS name, SNMP and WMI details, picks a DeviceType and
' appends the record to DeviceCollection under a lock. Each probe goes either through
' Module1.mgr's NetworkAgent_ calls, when NetworkAgentID is non-empty, or runs locally via Ping,
' SendARP, DNS, SNMP_Info and NSWMI.WMIClass. ScanSettings must be set before Scan runs, and the
' events can fire on worker threads.
Imports System.Threading
Imports System.Diagnostics

Imports FGGeneral
Imports MongoDB.Driver

Public Class netScannerClass

    ''' <summary>
    ''' ScanDevice raises DeviceFound and DeviceNotFound inside Parallel.ForEach, so handlers run on
    ''' worker threads, up to two at once, and must do their own marshalling or locking.
    ''' </summary>
    Public Event DeviceFound(Device As DiscoveredDevice)
    Public Event DeviceNotFound(Device As DiscoveredDevice)
    Public Event Logmessage(Timestamp As Date, Message As String)
    ''' <summary>
    ''' The scan workers write to this collection only inside SyncLock on it, so other code reading
    ''' it during a scan should take the same lock. Scan never clears it, so a second Scan appends
    ''' to the earlier records.
    ''' </summary>
    Public DeviceCollection As New DiscoveredDevicesCollection

    Private _StartRange As Long
    Private _EndRange As Long
    Private _Credentials As List(Of DeviceCredential)
    Private _Settings As DiscoverySettings
    ''' <summary>
    ''' Scan and every ScanDevice call read _Settings directly, so replacing it while a scan runs
    ''' changes the settings partway through the sweep.
    ''' </summary>
    Public Property ScanSettings As DiscoverySettings
        Get
            Return _Settings
        End Get
        Set(value As DiscoverySettings)
            _Settings = value
        End Set
    End Property

    ''' <summary>
    ''' Blocks until every address has been probed, because Parallel.ForEach returns only after all
    ''' iterations finish. An exception escaping to the Catch skips the timing and the end message.
    ''' </summary>
    Public Sub Scan()
        Try
            RaiseEvent Logmessage(Date.Now(), "Scanner Discovery Starting!")
            Dim d As New Stopwatch
            d.Start()

            ' With no settings, only the missing-settings message is logged; the timing and end
            ' message still follow.
            If Not IsNothing(_Settings) Then
                Dim startip As Long = 0
                Dim endip As Long = 0
                startip = _Settings.StartIP
                endip = _Settings.EndIP
                ' A reversed range probes nothing and logs nothing about it, but the timing and
                ' end message are still recorded.
                If startip <= endip Then


                    RaiseEvent Logmessage(Date.Now(), "Scanning from " & INET_NTOA(_Settings.StartIP) & " to " & INET_NTOA(_Settings.EndIP))

                    ' The upper bound is endip - startip, so the array has endip - startip + 1
                    ' slots, one per address inclusive; e.g. StartIP 100 and EndIP 102 give devs =
                    ' {100, 101, 102}.
                    Dim devs(endip - startip) As Long
                    Dim k As Integer
                    For i As Long = startip To endip
                        devs(k) = i
                        k = k + 1
                    Next

                    Dim options As System.Threading.Tasks.ParallelOptions = New System.Threading.Tasks.ParallelOptions()
                    ' At most two addresses are probed at a time; a silent address holds its
                    ' worker for the whole probe timeout.
                    options.MaxDegreeOfParallelism = 2
                    System.Threading.Tasks.Parallel.ForEach(devs, options, Sub(dev As Long)
                                                                               ScanDevice(dev, _Settings.NetworkAgentID)
                                                                           End Sub)

                End If

            Else
                RaiseEvent Logmessage(Date.Now(), "Missing settings exiting scanning")
            End If
            d.Stop()
            ' Stopwatch.ElapsedTicks counts in Stopwatch.Frequency units, not TimeSpan ticks.
            Me.DeviceCollection.DiscoveryTimeTicks = d.ElapsedTicks
            RaiseEvent Logmessage(Date.Now(), "Scanner Discovery Ended ")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds one record per address, found or not. Any exception reaching the outer Catch drops
    ''' the address silently: it is not counted, not added and no event fires. Scan passes
    ''' _Settings.NetworkAgentID as NetworkAgentID, so the parameter and the settings field that the
    ''' branches test hold the same value.
    ''' </summary>
    Private Sub ScanDevice(IPAddress As Long, NetworkAgentID As String)
        Try


            Dim PingReply As PingReplyStatus
            ' There are four probe paths: ICMP or ARP, each done either through the talritix
            ' or on this host. A non-empty NetworkAgentID selects the agent.
            If _Settings.useArp = False Then
                If Not String.IsNullOrEmpty(_Settings.NetworkAgentID) Then
                    PingReply = Module1.mgr.NetworkAgent_Ping(NetworkAgentID, INET_NTOA(IPAddress), _Settings.ICMPTimeout)
                Else
                    PingReply = PingDevice(INET_NTOA(IPAddress), _Settings.ICMPTimeout)
                End If

            Else

                If Not String.IsNullOrEmpty(_Settings.NetworkAgentID) Then
                    PingReply = Module1.mgr.NetworkAgent_PingArp(NetworkAgentID, INET_NTOA(IPAddress))
                Else
                    PingReply = ScanArp(INET_NTOA(IPAddress))
                End If

            End If


            ' Status is the success flag from whichever of the four probe paths ran.
            If PingReply.Status Then
                Dim newDiscoveredDevice As New DiscoveredDevice
                newDiscoveredDevice.IPAddress = IPAddress
                newDiscoveredDevice.RTT = PingReply.RTT
                newDiscoveredDevice.NetworkAgentID = _Settings.NetworkAgentID
                If String.IsNullOrEmpty(PingReply.MacAddress) Then
                    newDiscoveredDevice.MacAddress = ""
                Else
                    newDiscoveredDevice.MacAddress = PingReply.MacAddress
                End If
                ' ICMP replies carry no MAC, so a second lookup is made in that case. Its failure
                ' is swallowed and only leaves MacAddress as the empty string set above.
                If String.IsNullOrEmpty(PingReply.MacAddress) Then
                    Try
                        If Not String.IsNullOrEmpty(NetworkAgentID) Then
                            Dim ra As PingReplyStatus = Module1.mgr.NetworkAgent_PingArp(NetworkAgentID, INET_NTOA(IPAddress))
                            If Not String.IsNullOrEmpty(ra.MacAddress) Then
                                newDiscoveredDevice.MacAddress = ra.MacAddress
                            End If
                        Else
                            Dim macr As New MacClass
                            ' MacClass resolves the address locally, and GetMACStringHex turns the
                            ' result into text; an empty result keeps the empty MAC.
                            Dim BSsid As String = macr.GetMACStringHex(macr.GetMacAddress(INET_NTOA(IPAddress)))
                            If Not String.IsNullOrEmpty(BSsid) Then
                                newDiscoveredDevice.MacAddress = BSsid
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Else
                    newDiscoveredDevice.MacAddress = PingReply.MacAddress
                End If

                Dim DNSName As String
                If Not String.IsNullOrEmpty(_Settings.NetworkAgentID) Then
                    DNSName = Module1.mgr.NetworkAgent_GetDNSName(NetworkAgentID, INET_NTOA(IPAddress))
                Else
                    DNSName = GetDNSNAme(INET_NTOA(IPAddress))
                End If
                ' When no name comes back, the address text itself is stored, so a found device
                ' always has a non-empty DNSName.
                If Not String.IsNullOrEmpty(DNSName) Then
                    newDiscoveredDevice.DNSName = DNSName
                Else
                    newDiscoveredDevice.DNSName = INET_NTOA(IPAddress)
                End If

                RaiseEvent Logmessage(Date.Now(), INET_NTOA(IPAddress) & " Reply Successfull , RTT: " & PingReply.RTT.ToString & " MAC Address: " & newDiscoveredDevice.MacAddress & " DNS: " & newDiscoveredDevice.DNSName)


                If _Settings.useSNMP = True Then
                    ' Tries SNMP credentials in list order and stops calling ScanSNMP once one
                    ' sets SNMPSupport. ScanSNMP updates and returns this same object. A Nothing
                    ' Credentials list throws here and drops the address.
                    For Each cr As DeviceCredential In _Settings.Credentials
                        If cr.CredentialType = DeviceCredentialType.SNMP Then
                            If newDiscoveredDevice.SNMPSupport = False Then
                                newDiscoveredDevice = ScanSNMP(INET_NTOA(IPAddress), cr, _Settings.SNMPTimeout, newDiscoveredDevice, NetworkAgentID)
                            End If
                        End If
                    Next
                Else

                End If

                'Scan WMI
                Dim test = Microsoft.VisualBasic.Left(newDiscoveredDevice.SNMP_OID, 15)
                ' test holds the first 15 characters of SNMP_OID, and is "" when no OID was read,
                ' because Left returns "" for Nothing. WMI is tried only when test is empty or
                ' exactly equals the 15-character prefix compared below.
                If _Settings.useWMI = True Then
                    For Each cr As DeviceCredential In _Settings.Credentials
                        If cr.CredentialType = DeviceCredentialType.WMI Then
                            If test.Equals("1.3.6.1.4.1.311") Or String.IsNullOrEmpty(test) Then
                                ' Credentials whose Domain is "." are never used for WMI.
                                If Not cr.Domain = "." Then
                                    newDiscoveredDevice = ScanWMI(INET_NTOA(IPAddress), cr, newDiscoveredDevice, NetworkAgentID)
                                End If
                            End If
                            ' Checked after each WMI credential; the first success sets the type
                            ' and ends the loop, so the remaining credentials are not tried.
                            If newDiscoveredDevice.WMISupport = True Then
                                newDiscoveredDevice.DeviceType = "EVTLOG"
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Runs after WMI, so for an SNMP-supported device this overrides a DeviceType of
                ' EVTLOG set by WMI; e.g. a device answering both, with an OID not listed below,
                ' ends up STDSYSLOG.
                If _Settings.useSNMP = True Then
                    If newDiscoveredDevice.SNMPSupport Then
                        ' Exact string match on the full OID. The EVTLOG case also begins with the
                        ' prefix tested for WMI; any other OID falls to STDSYSLOG.
                        Select Case newDiscoveredDevice.SNMP_OID
                            Case "1.3.6.1.4.1.9.1.670"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.669"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.671"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.672"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.673"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.675"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.676"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.677"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.678"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.745"
                                newDiscoveredDevice.DeviceType = "PIX"
                            Case "1.3.6.1.4.1.9.1.797"
                                newDiscoveredDevice.DeviceType = "IOSSWITCH"
                            Case "1.3.6.1.4.1.311.1.1.3.1.2"
                                newDiscoveredDevice.DeviceType = "EVTLOG"
                            Case Else
                                newDiscoveredDevice.DeviceType = "STDSYSLOG"
                        End Select
                    End If
                End If
                ' Only records built in this branch are marked Active.
                newDiscoveredDevice.Active = True
                ' The two scan threads share the counters and the list.
                SyncLock Me.DeviceCollection
                    Me.DeviceCollection.DiscoveredDevices += 1

                    Me.DeviceCollection.Add(newDiscoveredDevice)
                End SyncLock

                RaiseEvent DeviceFound(newDiscoveredDevice)
            Else
                ' Unanswered addresses are still stored, so the collection covers every scanned
                ' address that did not throw.
                Dim newDiscoveredDevice As New DiscoveredDevice
                newDiscoveredDevice.Active = False
                newDiscoveredDevice.IPAddress = IPAddress
                newDiscoveredDevice.NetworkAgentID = _Settings.NetworkAgentID
                ' RTT -1 marks "no reply", as distinct from a real reply time of 0 ms.
                newDiscoveredDevice.RTT = -1
                SyncLock Me.DeviceCollection
                    Me.DeviceCollection.NotDiscoveredetDevices += 1
                    Me.DeviceCollection.Add(newDiscoveredDevice)
                End SyncLock
                RaiseEvent DeviceNotFound(newDiscoveredDevice)

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills SNMP fields on the given record and returns that same object. Fields are set only if
    ''' the first read returns a non-empty value not containing "timed out". SNMPSupport is set
    ''' before the four later reads, so a failure during them returns a partly filled record that
    ''' still counts as supported and stops the credential loop.
    ''' </summary>
    Private Function ScanSNMP(Device As String, Credential As DeviceCredential, Timeout As Integer, newDiscoveredDevice As DiscoveredDevice, NetworkAgentID As String) As DiscoveredDevice
        Try

            Dim snmpinfo As New LanroZo.SNMP_Info
            '### Detect the OID
            Dim OID As SNMP_Data
            If Not String.IsNullOrEmpty(NetworkAgentID) Then
                ' The agent path requests this OID and takes it as the same value the local path
                ' reads with getSNMP_SysObjectID; the later agent reads use their own OIDs in the
                ' same way.
                OID = Module1.mgr.NetworkAgent_SNMPGet(NetworkAgentID, Device, "1.3.6.1.2.1.1.2.0", Credential, Timeout)
            Else
                OID = snmpinfo.getSNMP_SysObjectID(Device, Credential.CommunityRead, "", Credential.ProtocolVersion, Timeout, 2)
            End If


            If Not IsNothing(OID) Then
                Dim OIDString As String = OID.Value

                If Not IsNothing(OIDString) AndAlso OIDString.Length > 0 AndAlso Not OIDString.Contains("timed out") Then
                    newDiscoveredDevice.CredentialSNMP_ID = Credential.ID
                    newDiscoveredDevice.SNMPSupport = True
                    newDiscoveredDevice.SNMP_OID = OIDString
                    Dim syscontact As SNMP_Data
                    If Not String.IsNullOrEmpty(NetworkAgentID) Then
                        syscontact = Module1.mgr.NetworkAgent_SNMPGet(NetworkAgentID, Device, "1.3.6.1.2.1.1.4.0", Credential, Timeout)
                        newDiscoveredDevice.SNMP_SystemContact = syscontact.Value.ToString
                    Else
                        ' The local reads after the first pass only the device, community and "",
                        ' so the Timeout argument reaches only the first local call.
                        syscontact = snmpinfo.getSNMP_Syscontact(Device, Credential.CommunityRead, "")
                        newDiscoveredDevice.SNMP_SystemContact = syscontact.Value.ToString
                    End If

                    Dim sysdescr As SNMP_Data
                    If Not String.IsNullOrEmpty(NetworkAgentID) Then
                        sysdescr = Module1.mgr.NetworkAgent_SNMPGet(NetworkAgentID, Device, "1.3.6.1.2.1.1.1.0", Credential, Timeout)
                        newDiscoveredDevice.SNMP_SystemDescription = sysdescr.Value.ToString
                    Else
                        sysdescr = snmpinfo.getSNMP_SysDescr(Device, Credential.CommunityRead, "")
                        newDiscoveredDevice.SNMP_SystemDescription = sysdescr.Value.ToString
                    End If
                    Dim sysname As SNMP_Data
                    If Not String.IsNullOrEmpty(NetworkAgentID) Then
                        sysname = Module1.mgr.NetworkAgent_SNMPGet(NetworkAgentID, Device, "1.3.6.1.2.1.1.5.0", Credential, Timeout)
                        newDiscoveredDevice.SNMP_SystemName = sysname.Value.ToString
                    Else
                        sysname = snmpinfo.getSNMP_SysName(Device, Credential.CommunityRead, "")
                        newDiscoveredDevice.SNMP_SystemName = sysname.Value.ToString
                    End If
                    Dim syslocation As SNMP_Data
                    If Not String.IsNullOrEmpty(NetworkAgentID) Then
                        syslocation = Module1.mgr.NetworkAgent_SNMPGet(NetworkAgentID, Device, "1.3.6.1.2.1.1.6.0", Credential, Timeout)
                        newDiscoveredDevice.SNMP_SystemLocation = syslocation.Value.ToString
                    Else
                        ' The location read uses fixed values 3000 and 3 instead of the Timeout
                        ' setting.
                        syslocation = snmpinfo.getSNMP_SysLocation(Device, Credential.CommunityRead, "", 3000, 3)
                        newDiscoveredDevice.SNMP_SystemLocation = syslocation.Value.ToString
                    End If
                End If


            End If
            Return newDiscoveredDevice
        Catch ex As Exception
            Return newDiscoveredDevice
        End Try
    End Function

    ''' <summary>
    ''' Updates the given record and returns it. When NetworkAgentID is set, the agent path decides
    ''' the result and the local connection is never attempted. Any exception returns the record
    ''' with whatever was already set.
    ''' </summary>
    Private Function ScanWMI(device As String, Credentials As DeviceCredential, discovereddevice As DiscoveredDevice, NetworkAgentID As String)
        Dim newwmi As NSWMI.WMIClass
        Try
            If Not String.IsNullOrEmpty(NetworkAgentID) Then

                ' Through the agent, a non-empty OS caption means support. This path copies the
                ' username, password and domain onto the record, whereas the local path stores
                ' CredentialWMI_ID instead.
                Dim res As String = NetworkAgent_WMIgetSW_OperatingSystem(NetworkAgentID, device, Credentials)
                If Not String.IsNullOrEmpty(res) Then
                    discovereddevice.WMISupport = True
                    discovereddevice.WMIUsername = Credentials.Username
                    discovereddevice.WMIPassword = Credentials.Password
                    discovereddevice.WMIDomain = Credentials.Domain
                    discovereddevice.WMIOperatingSystem = res
                    Return discovereddevice
                Else
                    discovereddevice.WMISupport = False
                    Return discovereddevice
                End If
            End If

            newwmi = New NSWMI.WMIClass(Credentials, device, False)
            ' Locally, a successful connection alone marks support, even if the OS query then
            ' returns nothing.
            If newwmi.IsConnected Then
                discovereddevice.WMISupport = True
                discovereddevice.CredentialWMI_ID = Credentials.ID
                discovereddevice.WMIOperatingSystem = newwmi.WMIgetSW_OperatingSystem()
                newwmi = Nothing
                Return discovereddevice
            Else
                discovereddevice.WMISupport = False
                Return discovereddevice
            End If
        Catch ex As Exception
            Return discovereddevice
        Finally
            newwmi = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs a Win32_OperatingSystem caption query through the agent. It returns the first column of
    ''' the single row only when the result has exactly one table with exactly one row; anything
    ''' else, including DBNull or an exception, gives "".
    ''' </summary>
    Public Function NetworkAgent_WMIgetSW_OperatingSystem(NetworkAgentID As String, IPAddress As String, Credential As DeviceCredential) As String
        Dim res As String = ""
        Dim ds As DataSet
        Try

            Dim query As String = "Select Caption from Win32_OperatingSystem"

            ds = Module1.mgr.NetworkAgent_WMIQuery(NetworkAgentID, IPAddress, Credential, query)
            If Not IsNothing(ds) Then
                If ds.Tables.Count = 1 Then
                    If ds.Tables(0).Rows.Count = 1 Then


                        For Each dr As DataRow In ds.Tables(0).Rows
                            If Not IsDBNull(dr(0)) Then
                                res = dr(0).ToString
                                If Not String.IsNullOrEmpty(res) Then

                                    Return res
                                Else
                                    Return ""
                                End If
                            Else
                                Return ""
                            End If
                        Next
                    End If
                End If
            End If
            Return res
        Catch ex As Exception
            Return ""
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Win32 SendARP from iphlpapi.dll. A SrcIP of 0 lets the system choose the interface.
    ''' PhyAddrLen goes in as the buffer size and comes back as the number of bytes written, and the
    ''' function returns 0 on success.
    ''' </summary>
    Public Declare Function SendARP Lib "iphlpapi.dll" (ByVal DestIP As UInteger, ByVal SrcIP As UInteger, ByVal pMacAddr() As Byte, ByRef PhyAddrLen As Integer) As Integer


    Public Function ScanArp(Device As String) As PingReplyStatus
        Dim sw As New Stopwatch
        Dim resStatus As New PingReplyStatus
        Try
            ' A bound of 6 gives a seven-byte buffer, and macAddrLen passes that size in.
            Dim macAddr(6) As Byte
            ' Text that is not an IP address makes Parse throw, which the Catch turns into Status
            ' False.
            Dim remoteIP As System.Net.IPAddress = System.Net.IPAddress.Parse(Device)
            Dim macAddrLen As Integer = macAddr.Length

            ' Send the ARP request
            sw.Start()
            ' IPAddress.Address packs the IPv4 bytes into an integer in the byte order SendARP's
            ' IPAddr takes; the call is timed on its own to produce the RTT.
            Dim result As Integer = SendARP(remoteIP.Address, 0, macAddr, macAddrLen)
            ' Formats only the bytes SendARP reports writing; e.g. six bytes give
            ' "AA-BB-CC-DD-EE-FF", which becomes "AA:BB:CC:DD:EE:FF" below. Zero bytes give an
            ' empty string, so the probe counts as failed.
            Dim mac1 As String = BitConverter.ToString(macAddr, 0, macAddrLen)
            sw.Stop()
            If Not String.IsNullOrEmpty(mac1) Then
                mac1 = mac1.Replace("-", ":")
                resStatus.MacAddress = mac1
                resStatus.Status = True
                ' This RTT is the duration of the ARP call in milliseconds, not an ICMP round
                ' trip.
                resStatus.RTT = sw.ElapsedMilliseconds
                Return resStatus
            Else
                resStatus.Status = False
                Return resStatus
            End If


        Catch ex As Exception
            resStatus.Status = False
            Return resStatus
        End Try

    End Function

    ''' <summary>
    ''' Sends one ICMP echo and waits at most timeout milliseconds. Any non-Success status, or an
    ''' exception such as an unresolvable host, yields Status False with RTT left unset.
    ''' </summary>
    Public Function PingDevice(device As String, timeout As Integer) As PingReplyStatus
        Dim resStatus As New PingReplyStatus
        Try
            Dim p As New System.Net.NetworkInformation.Ping
            Dim pingreply As System.Net.NetworkInformation.PingReply = p.Send(device, timeout)
            If pingreply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                resStatus.RTT = pingreply.RoundtripTime
                resStatus.Status = True
                Return resStatus
            Else
                Select Case pingreply.Status
                    Case System.Net.NetworkInformation.IPStatus.BadDestination
                    Case System.Net.NetworkInformation.IPStatus.BadHeader
                    Case System.Net.NetworkInformation.IPStatus.BadOption
                    Case System.Net.NetworkInformation.IPStatus.BadRoute
                    Case System.Net.NetworkInformation.IPStatus.DestinationHostUnreachable
                    Case System.Net.NetworkInformation.IPStatus.DestinationScopeMismatch
                    Case System.Net.NetworkInformation.IPStatus.DestinationUnreachable
                End Select
                resStatus.Status = False

                Return resStatus
            End If
        Catch ex As Exception
            resStatus.Status = False
            Return resStatus
        End Try

    End Function

    ''' <summary>
    ''' GetHostEntry with address text does a reverse lookup. The host name is returned only when
    ''' the entry lists at least one address; a failed lookup throws and yields "", which ScanDevice
    ''' replaces with the address text.
    ''' </summary>
    Public Function GetDNSNAme(IPAddress As String) As String
        Try
            Dim entryhost As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(IPAddress)
            If entryhost.AddressList.Length > 0 Then
                Dim entryhostlength As Int32 = entryhost.AddressList.Length
                Return entryhost.HostName
            End If
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
