' Sweeps a numeric range of IPv4 addresses and builds a record for each host that answers. Scan
' expands the range into an array and runs ScanDevice on up to four addresses at once. Each
' ScanDevice call checks reachability by ping or ARP and resolves the DNS name and MAC. It then
' optionally probes SNMP, WMI and Redfish with the matching credentials and raises DeviceFound or
' DeviceNotFound. For the length of the run, Scan attaches its own DeviceFound handler, so found
' devices land in a locked shared collection that it hands to ScanEnd once every address is done.
' The probe methods take the device record, fill its fields in place and return it, so later
' probes see and may overwrite what earlier ones set.
Imports System.Runtime.InteropServices
Imports PelbeVel
Imports System.Threading
Imports System.Net
Imports System.Net.NetworkInformation
Imports LanroZo

Public Class netScannerClass
    ''' <summary>
    ''' Win32 SendARP from iphlpapi. A return of 0 means success. PhyAddrLen goes in as the buffer
    ''' size and comes back as the number of MAC bytes written, which ScanArp relies on.
    ''' </summary>
    <DllImport("iphlpapi.dll", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Ansi)>
    Public Shared Overloads Function SendARP(ByVal DestIP As UInt32, ByVal SrcIP As UInt32, ByVal pMacAddr() As Byte, ByRef PhyAddrLen As Integer) As Integer
    End Function


    ''' <summary>
    ''' DeviceFound and DeviceNotFound are raised from inside the Parallel.ForEach body, so handlers
    ''' can run on several threads at the same time.
    ''' </summary>
    Public Event DeviceFound(Device As DiscoveredDevice)
    Public Event DeviceNotFound(Device As DiscoveredDevice)
    ''' <summary>
    ''' Raised once per completed Scan, on the thread that called Scan, after all addresses have
    ''' finished, carrying every device reported through DeviceFound during that run.
    ''' </summary>
    Public Event ScanEnd(ByVal Devicelist As DiscoveredDevicesCollection)
    ''' <summary>
    ''' One SNMP_Info instance shared by every ScanSNMP call, including calls running in parallel
    ''' for different addresses.
    ''' </summary>
    Private newSNMP As New LanroZo.SNMP_Info
    ''' <summary>
    ''' Start de Scan op een gegeven range(IP Lonng) op naar een andere Iplong.
    ''' </summary>
    ''' <param name="RangeStart">IP van(long)</param>
    ''' <param name="RangeEnd">IP tot(long)</param>
    ''' <param name="CommunityArray">Arraylist voor SNMP Scanning</param>
    ''' <param name="WMIArray">Arraylist voor WMI Scanning</param>
    ''' <param name="PingTimeout">Timeout op Ping(ms)</param>
    ''' <param name="SNMPTimeout">Timeout op SNMP</param>
    ''' <param name="Paralell">Gebruik paralele scan</param>
    ''' <param name="UseArp">Gebruik ARP as default Ping & Mac Scan</param>
    ''' <param name="UseWMI">Gebruik WMI Scan</param>
    ''' <param name="UseSNMP">Gebruik SNMP Scan</param>
    ''' <remarks>Stap door devices op gegeven IPrange en "scant" erop na gegevens</remarks>
    Sub Scan(ByVal RangeStart As Long, ByVal RangeEnd As Long, ByVal CommunityArray As ArrayList, ByVal WMIArray As ArrayList, ByVal PingTimeout As Integer, ByVal SNMPTimeout As Integer, Optional ByVal Paralell As Boolean = False, Optional ByVal UseArp As Boolean = False, Optional ByVal UseWMI As Boolean = False, Optional ByVal UseSNMP As Boolean = False, Optional ByVal UseRedFish As Boolean = False)

        ' ScanEnd is raised only if everything before it in this block completes; an exception is
        ' swallowed by the empty Catch and no ScanEnd follows.
        Try

            'Init nodige vars
            Dim devicelist As New DiscoveredDevicesCollection
            Dim CommunityList As ArrayList = CommunityArray
            If IsNothing(CommunityList) Then CommunityList = New ArrayList

            If IsNothing(WMIArray) Then WMIArray = New ArrayList

            If CommunityList IsNot Nothing And WMIArray IsNot Nothing Then
                Dim startidx As Long = 0
                Dim stopidx As Long = 0

                startidx = RangeStart
                stopidx = RangeEnd
                ' An inverted range with start above end scans nothing, and ScanEnd still fires
                ' with an empty collection.
                If startidx <= stopidx Then
                    ' VB declares the upper bound, so the array holds stopidx - startidx + 1
                    ' slots. For RangeStart 10 and RangeEnd 12 this gives idxList(2), whose three
                    ' entries are filled below as 10, 11 and 12.
                    Dim idxList(stopidx - startidx) As Long
                    Dim idx As Integer = 0

                    For dev As Long = startidx To stopidx
                        idxList(idx) = dev
                        idx = idx + 1
                    Next

                    Dim parallelOptions As ParallelOptions = New ParallelOptions()
                    ' At most four addresses are probed at the same time, whatever the size of the
                    ' range.
                    parallelOptions.MaxDegreeOfParallelism = 4


                    ' Collects the devices reported by ScanDevice. The SyncLock serialises the Add
                    ' calls that arrive from several worker threads into the one shared
                    ' collection.
                    Dim foundHandler As DeviceFoundEventHandler = Sub(found As DiscoveredDevice)
                                                                      SyncLock devicelist
                                                                          devicelist.Add(found)
                                                                      End SyncLock
                                                                  End Sub
                    ' The handler is attached before the parallel loop and detached after it, so
                    ' only devices found during this run are collected. Any other DeviceFound
                    ' handlers still receive each device as well.
                    AddHandler DeviceFound, foundHandler
                    ' Parallel.ForEach blocks until every address has been handled, so the ScanEnd
                    ' below receives the complete list.
                    Parallel.ForEach(idxList, parallelOptions, Sub(dev)
                                                                   ScanDevice(dev, Credentials, PingTimeout, SNMPTimeout, UseArp, UseWMI, UseSNMP, UseRedFish)
                                                               End Sub)
                    RemoveHandler DeviceFound, foundHandler

                End If
            Else
            End If

            RaiseEvent ScanEnd(devicelist)

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Probes a single address and ends by raising exactly one of DeviceFound or DeviceNotFound. If
    ''' an exception reaches the outer Catch, neither event is raised. The Long address is passed
    ''' through INET_NTOA before each network call.
    ''' </summary>
    Private Sub ScanDevice(ByVal IPAddress As Long, Creds As List(Of DeviceCredential), PingTimeout As Integer, SNMPTimeout As Integer, Optional ByVal UseArp As Boolean = False, Optional ByVal UseWMI As Boolean = False, Optional ByVal UseSNMP As Boolean = False, Optional ByVal UseRedFish As Boolean = False)
        Dim DevicePingReply As New PingReplyStatus
        Try
            ' ScanArp's reply carries the MAC when it succeeds; when a reply has none, the block
            ' further down fetches it another way.
            If Not UseArp Then
                DevicePingReply = PingDevice(INET_NTOA(IPAddress), PingTimeout)
            Else
                DevicePingReply = ScanArp(INET_NTOA(IPAddress))
            End If
            ' Status decides between a full probe and a bare DeviceNotFound record.
            If DevicePingReply.Status Then
                Dim DiscoveredDevice As New DiscoveredDevice
                DiscoveredDevice.IPAddress = IPAddress
                DiscoveredDevice.RTT = DevicePingReply.RTT
                'DNS
                Dim entry As IPHostEntry
                ' The host name comes from a lookup of the address text. If the lookup throws or
                ' returns Nothing, the address text itself becomes DNSName. An entry with an empty
                ' address list leaves DNSName unset.
                Try
                    entry = System.Net.Dns.GetHostEntry(INET_NTOA(IPAddress))
                    If Not IsNothing(entry) Then
                        If entry.AddressList.Length > 0 Then
                            If entry.AddressList.Length = 1 Then
                                DiscoveredDevice.DNSName = entry.HostName
                            Else
                                DiscoveredDevice.DNSName = entry.HostName
                            End If
                        End If
                    Else
                        If String.IsNullOrEmpty(DiscoveredDevice.DNSName) Then
                            DiscoveredDevice.DNSName = INET_NTOA(DiscoveredDevice.IPAddress)
                        End If
                    End If
                Catch ex As Exception
                    If String.IsNullOrEmpty(DiscoveredDevice.DNSName) Then
                        DiscoveredDevice.DNSName = INET_NTOA(DiscoveredDevice.IPAddress)
                    End If
                End Try


                ' If the MacClass lookup throws, MacAddress is left unset rather than set to an
                ' empty string.
                If String.IsNullOrEmpty(DevicePingReply.MacAddress) Then
                    Try
                        Dim macclass As New PelbeVel.MacClass

                        Dim macString As String = macclass.GetMACStringHex(macclass.GetMacAddress(INET_NTOA(IPAddress)))
                        If Not String.IsNullOrEmpty(macString) Then
                            DiscoveredDevice.MacAddress = macString
                        Else
                            DiscoveredDevice.MacAddress = ""
                        End If

                    Catch ex As Exception

                    End Try
                Else
                    DiscoveredDevice.MacAddress = DevicePingReply.MacAddress
                End If
                entry = Nothing
                ' Every SNMP credential is tried in order, and the device record is threaded
                ' through each call. ScanSNMP only writes on success, so the last credential that
                ' answers decides the community and system fields. If Creds is Nothing this query
                ' throws, and the outer Catch drops the address without raising any event.
                Dim selectedCreds As List(Of DeviceCredential) = (From c In Creds Where c.CredentialType = DeviceCredentialType.SNMP).ToList
                If selectedCreds IsNot Nothing Then
                    If UseSNMP = True Then
                        For Each cred As DeviceCredential In selectedCreds
                            If Not IsNothing(cred) Then
                                DiscoveredDevice = ScanSNMP(INET_NTOA(IPAddress), cred.CommunityRead, cred.ProtocolVersion, cred.Timeout, DiscoveredDevice)
                            End If
                        Next
                    End If
                End If
                ' Left keeps the first 15 characters of the sysObjectID. For example,
                ' 1.3.6.1.4.1.311.1.1.3.1.2 gives 1.3.6.1.4.1.311, which equals the literal below,
                ' so WMI is tried. When SNMP gave no answer the prefix stays empty, and that also
                ' lets WMI run.
                Dim SNMP_DeviceOID As String = ""
                If Not String.IsNullOrEmpty(DiscoveredDevice.SNMP_OID) Then
                    SNMP_DeviceOID = Left(DiscoveredDevice.SNMP_OID, 15)
                End If
                If UseWMI Then
                    Dim selectedwmicreds As List(Of DeviceCredential) = (From w In Creds Where w.CredentialType = DeviceCredentialType.WMI).ToList
                    If selectedwmicreds IsNot Nothing Then
                        ' The type set here is provisional. It is EVTLOG only if some WMI
                        ' credential connected, and STDSYSLOG otherwise, including when the WMI
                        ' scan was skipped because the OID prefix did not match. The SNMP block
                        ' below overwrites it whenever SNMP was enabled and answered.
                        If SNMP_DeviceOID.Equals("1.3.6.1.4.1.311") Or String.IsNullOrEmpty(SNMP_DeviceOID) Then DiscoveredDevice = ScanWMI(INET_NTOA(IPAddress), selectedwmicreds, DiscoveredDevice)

                        If DiscoveredDevice.WMISupport Then
                            DiscoveredDevice.DeviceType = "EVTLOG"
                        Else
                            DiscoveredDevice.DeviceType = "STDSYSLOG"
                        End If
                    End If
                End If
                ' Maps the full sysObjectID to a device type. Only an exact string match hits a
                ' named case; any other OID falls through to STDSYSLOG.
                If UseSNMP Then
                    If DiscoveredDevice.SNMPSupport Then
                        If Not IsNothing(DiscoveredDevice.SNMP_OID) Then

                            Select Case DiscoveredDevice.SNMP_OID
                                Case "1.3.6.1.4.1.9.1.670"
                                    'aironetMiniAp
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.669"
                                    'aironet
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.671"
                                    'aironetLightWeightAp
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.672"
                                    'voiceGateway
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.673"
                                    'cisco3124
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.675"
                                    'cisco3620
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.676"
                                    'cisco3640
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.677"
                                    'cisco2507
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.678"
                                    'cisco3661
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.745"
                                    'cisco_warhead
                                    DiscoveredDevice.DeviceType = "PIX"
                                Case "1.3.6.1.4.1.9.1.797"
                                    'cisco_catalyst6k
                                    DiscoveredDevice.DeviceType = "IOSSWITCH"
                                Case "1.3.6.1.4.1.311.1.1.3.1.2"
                                    DiscoveredDevice.DeviceType = "EVTLOG"
                                Case Else
                                    'other
                                    DiscoveredDevice.DeviceType = "STDSYSLOG"
                            End Select
                        Else
                            DiscoveredDevice.DeviceType = "STDSYSLOG"
                        End If
                    End If
                End If
                ' Redfish credentials are tried in order until one returns a service root. A
                ' credential whose AuthProtocol is neither HTTP nor HTTPS matches no case and is
                ' skipped. If none succeeds, the Redfish fields stay untouched.
                If UseRedFish Then
                    Dim SelectedRFCreds As List(Of DeviceCredential) = (From r In Creds Where r.CredentialType = DeviceCredentialType.RedFish).ToList
                    If SelectedRFCreds IsNot Nothing Then
                        For Each RFcred As DeviceCredential In SelectedRFCreds
                            Select Case RFcred.AuthProtocol
                                Case "HTTP"
                                    Dim root As ServiceRoot = ScanRedFishDevice(IPAddress, RFcred.Username, RFcred.Password, RFcred.Port, RedFishApiStandard.RedfishApiClass.HTTPProtocol.HTTP)
                                    If root Is Nothing Then
                                    Else
                                        DiscoveredDevice.RedfishSupport = True
                                        DiscoveredDevice.RedfishProduct = root.Product
                                        DiscoveredDevice.RedfishVendor = root.Vendor
                                        DiscoveredDevice.RedfishVersion = root.RedfishVersion
                                        Exit For
                                    End If
                                Case "HTTPS"
                                    Dim root As ServiceRoot = ScanRedFishDevice(IPAddress, RFcred.Username, RFcred.Password, RFcred.Port, RedFishApiStandard.RedfishApiClass.HTTPProtocol.HTTPS)
                                    If root Is Nothing Then
                                    Else
                                        DiscoveredDevice.RedfishSupport = True
                                        DiscoveredDevice.RedfishProduct = root.Product
                                        DiscoveredDevice.RedfishVendor = root.Vendor
                                        DiscoveredDevice.RedfishVersion = root.RedfishVersion
                                        Exit For
                                    End If
                            End Select
                        Next
                    End If
                End If
                DiscoveredDevice.Active = True
                RaiseEvent DeviceFound(DiscoveredDevice)
            Else

                ' Unreachable addresses still get a record, so DeviceNotFound listeners learn the
                ' IP; RTT -1 marks that there was no reply.
                Dim DiscoveredDevice As New DiscoveredDevice
                DiscoveredDevice.Active = False
                DiscoveredDevice.IPAddress = IPAddress
                DiscoveredDevice.RTT = -1
                RaiseEvent DeviceNotFound(DiscoveredDevice)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the service root only when the discovery result exists and reports Status True. A
    ''' result with Status False reaches the end of the function and yields Nothing by default, as
    ''' does any exception.
    ''' </summary>
    Public Function ScanRedFishDevice(Device As String, Username As String, Password As String, Port As Integer, Protocol As RedFishApiStandard.RedfishApiClass.HTTPProtocol) As ServiceRoot
        Try
            ' The endpoint text is host colon port, so Port 8443 gives the INET_NTOA text followed
            ' by :8443.
            Dim newRF As New RedFishApiStandard.RedfishApiClass(INET_NTOA(Device) & ":" & Port, Username, Password, Protocol)
            Dim rootserv As RedfishServiceRootResult = newRF.redfishDiscoverServiceRoot()
            If rootserv IsNot Nothing Then
                If rootserv.Status Then
                    Return rootserv.Root
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Haal SNMP gegevens van een device op
    ''' </summary>
    ''' <param name="Device">device(IP adres) op te halen van</param>
    ''' <param name="Community">Community voor snmp af te frage</param>
    ''' <param name="Version">versie om met te werken</param>
    ''' <param name="Timeout">timeout op snmp afvraging</param>
    ''' <param name="newDiscoveredDevice">Type voor resultaat</param>
    ''' <returns>newDiscoveredDevice als DiscoveredDeviceType</returns>
    Private Function ScanSNMP(ByVal Device As String, ByVal Community As String, ByVal Version As Integer, ByVal Timeout As Integer, newDiscoveredDevice As DiscoveredDevice) As DiscoveredDevice
        ' The record passed in is changed in place and also returned. An exception part-way
        ' through returns it with whatever fields had already been set.
        Try
            ' sysObjectID is queried first, with the caller's version and timeout; its answer
            ' decides whether the other four system values are fetched at all.
            Dim device_ID As SNMP_Data = newSNMP.getSNMP_SysObjectID(Device, Community, "", Version, Timeout, 2)
            Dim strdevID As String = device_ID.Value
            If IsNothing(strdevID) Then

            Else
                If strdevID.Length > 0 Then
                    ' A Nothing value, an empty value or text containing "timed out" counts as no
                    ' SNMP support and leaves the record untouched.
                    If Not strdevID.Contains("timed out") Then
                        newDiscoveredDevice.SNMPSupport = True
                        newDiscoveredDevice.SNMP_OID = strdevID
                        newDiscoveredDevice.SNMPCommunity = Community
                        ' Each of the four following lookups turns a Nothing result or an empty
                        ' value into an empty string. Unless a call throws, these fields are
                        ' therefore never left Nothing after a successful probe.
                        Dim SNMP_Systemcontact As SNMP_Data = newSNMP.getSNMP_Syscontact(Device, Community, "")
                        If Not IsNothing(SNMP_Systemcontact) Then
                            If Not String.IsNullOrEmpty(SNMP_Systemcontact.Value) Then
                                newDiscoveredDevice.SNMP_SystemContact = SNMP_Systemcontact.Value.ToString
                            Else
                                newDiscoveredDevice.SNMP_SystemContact = ""
                            End If
                        Else
                            newDiscoveredDevice.SNMP_SystemContact = ""
                        End If
                        Dim SNMP_SysDescr As SNMP_Data = newSNMP.getSNMP_SysDescr(Device, Community, "")
                        If Not IsNothing(SNMP_SysDescr) Then
                            If Not String.IsNullOrEmpty(SNMP_SysDescr.Value) Then
                                newDiscoveredDevice.SNMP_SystemDescription = SNMP_SysDescr.Value.ToString
                            Else
                                newDiscoveredDevice.SNMP_SystemDescription = ""
                            End If
                        Else
                            newDiscoveredDevice.SNMP_SystemDescription = ""
                        End If

                        Dim SNMP_SysName As SNMP_Data = newSNMP.getSNMP_SysName(Device, Community, "")
                        If Not IsNothing(SNMP_SysName) Then
                            If Not String.IsNullOrEmpty(SNMP_SysName.Value) Then
                                newDiscoveredDevice.SNMP_SystemName = SNMP_SysName.Value.ToString
                            Else
                                newDiscoveredDevice.SNMP_SystemName = ""
                            End If
                        Else
                            newDiscoveredDevice.SNMP_SystemName = ""
                        End If
                        Dim SNMP_SysLocation As SNMP_Data = newSNMP.getSNMP_SysLocation(Device, Community, "", 3000, 3)
                        If Not IsNothing(SNMP_SysLocation) Then
                            If Not String.IsNullOrEmpty(SNMP_SysLocation.Value) Then
                                newDiscoveredDevice.SNMP_SystemLocation = SNMP_SysLocation.Value.ToString
                            Else
                                newDiscoveredDevice.SNMP_SystemLocation = ""
                            End If
                        Else
                            newDiscoveredDevice.SNMP_SystemLocation = ""
                        End If

                    Else
                    End If
                Else
                End If
            End If
            Return newDiscoveredDevice

        Catch ex As Exception
            Return newDiscoveredDevice

        End Try
    End Function

    ''' <summary>
    ''' A credential that fails to connect sets WMISupport to False, and the loop moves on. The
    ''' first credential that connects wins, and its login and operating system are copied onto the
    ''' record. Nothing entries are skipped, and an empty list returns the record unchanged. An
    ''' exception stops the loop, so later credentials are not tried.
    ''' </summary>
    Private Function ScanWMI(ByVal device As String, ByVal Creds As List(Of DeviceCredential), ByVal discovereddevice As DiscoveredDevice) As DiscoveredDevice
        Try
            ' Each credential is tried in turn until one connects.
            For Each w As DeviceCredential In Creds
                If Not IsNothing(w) Then
                    Dim newWMI As New NSWMI.WMIClass(w, device, False)
                    If Not IsNothing(newWMI) Then

                        If newWMI.IsConnected Then
                            discovereddevice.WMISupport = True
                            discovereddevice.WMIUsername = w.Username
                            discovereddevice.WMIPassword = w.Password
                            discovereddevice.WMIDomain = w.Domain
                            discovereddevice.WMIOperatingSystem = newWMI.WMIgetSW_OperatingSystem()
                            newWMI = Nothing
                            Return discovereddevice
                        Else
                            'WMI not working with this user
                            discovereddevice.WMISupport = False
                        End If
                    Else
                        newWMI = Nothing
                        Return discovereddevice

                    End If
                End If
            Next
            Return discovereddevice
        Catch ex As Exception
            Return discovereddevice

        End Try
    End Function

    ''' <summary>
    ''' Uses an ARP request instead of a ping. Success means a MAC came back; the MAC is written
    ''' with colons, and RTT is the stopwatch time around the SendARP call and the byte formatting.
    ''' An unparsable address or any other failure returns Status False with no MAC.
    ''' </summary>
    Public Function ScanArp(ByVal Device As String) As PingReplyStatus

        Dim stopWatch As New Stopwatch()
        Dim result As New PingReplyStatus
        Try
            Dim macAddr(6) As Byte
            Dim macAddrLen As Integer = macAddr.Length
            Dim destIpAddress As IPAddress = IPAddress.Parse(Device)

            stopWatch.Start()
            ' A non-zero return marks failure. Forcing the length to 0 makes the ToString below
            ' return an empty string, which is the failure signal tested next.
            If SendARP(CType(destIpAddress.Address, UInt32), 0UI, macAddr, macAddrLen) <> 0 Then macAddrLen = 0
            ' Only the first macAddrLen bytes are formatted. A six-byte reply such as
            ' 00-1A-2B-3C-4D-5E becomes 00:1A:2B:3C:4D:5E after the replace.
            Dim macAddressString As String = BitConverter.ToString(macAddr, 0, macAddrLen)
            stopWatch.Stop()
            If Not String.IsNullOrEmpty(macAddressString) Then
                macAddressString = macAddressString.Replace("-", ":")
                result.MacAddress = macAddressString
                result.Status = True
                result.RTT = stopWatch.ElapsedMilliseconds
                Return result
            Else

                result.Status = False
                Return result
            End If
        Catch ex As Exception
            result.Status = False
            Return result

        End Try
    End Function

End Class
