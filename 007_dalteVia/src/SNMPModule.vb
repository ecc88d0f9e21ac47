' Reads switching, bridge, LLDP, ARP and IPsec tables from network devices over SNMP and turns the
' flat walk results into typed record lists. Most fetch functions pick a subtree OID, walk it
' through mgr's network-agent calls or, for some of them when the agent ID is empty, directly with
' LanroZo.SNMP_Info.WalkSubTree2, then pass the rows to a WalkTo parser. The parsers share one
' pattern: strip a leading dot, match the column prefix with Select Case True, create a record
' from the first column, then fill later columns by finding that record through the trailing OID
' arcs. That pattern relies on the walk delivering columns in ascending order. Per-VLAN bridge
' data is read by adding "@" and the VLAN number to the read community, and MAC entries are joined
' to base ports to get interface indexes.
Imports FGGeneral
Imports System.Text
Imports dalteVia.Module1
Module SNMPModule
    ''' <summary>
    ''' Raised only by WalkToInterface and WalkTo_Interface when a single column value fails to
    ''' convert, so one bad cell is reported while the rest of the table keeps being parsed. The
    ''' first argument names the parser and column and the second carries the exception message.
    ''' </summary>
    Public Event ReturnError(ByVal Description As String, ByVal Message As String)
    ''' <summary>
    ''' Only a non-Nothing Cred leads to a walk. When Cred is Nothing the Try block ends without a
    ''' Return, so the caller gets the return type's default, just as it does from either Return
    ''' Nothing branch.
    ''' </summary>
    Function snmptest_systeminfo(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As FGGeneral.SNMP_SystemInfo
        Try
            If IsNothing(Cred) = False Then
                Dim SnmpTest As FGGeneral.SNMP_SystemInfo
                ' Uses a 10000 ms timeout, longer than the 3000 ms used by the other agent walks
                ' in this module. The walk result is only tested for Nothing and is not parsed
                ' here.
                If IsNothing(mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1", Cred, 10000)) = False Then
                    Return SnmpTest
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty list, never Nothing, when the walk yields nothing or throws, so callers can
    ''' iterate the result without a null check. Rows come from WalkToSTPortTable, which keys them
    ''' by the port number in the first column.
    ''' </summary>
    Function getSNMP_STPTable(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential) As List(Of FGGeneral.SNMP_STP_PortTable)
        Dim ReturnData As New List(Of FGGeneral.SNMP_STP_PortTable)

        Try
            Dim OID As String = "1.3.6.1.2.1.17.2.15.1"
            ' The timeout is fixed at 3000 ms here and is not taken from the caller.
            Dim SNMPresults As List(Of FGGeneral.SNMP_Walk_Data) = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, OID, Cred, 3000)

            If IsNothing(SNMPresults) = False Then
                ' WalkToSTPortTable returns a partial list if it fails midway, so the caller may
                ' receive fewer ports than the device reports rather than an error.
                ReturnData = WalkToSTPortTable(SNMPresults)
                Return ReturnData
            Else
                Return ReturnData
            End If

        Catch ex As Exception
            Return ReturnData
        End Try
    End Function

    ''' <summary>
    ''' The walk root is one arc above the port table, so the result also holds the port table rows.
    ''' WalkToSTP ignores those rows because its prefixes end in a dot: "1.3.6.1.2.1.17.2.15.1.1"
    ''' does not start with "1.3.6.1.2.1.17.2.1.".
    ''' </summary>
    Function getSNMP_dot1dSTP(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal cred As FGGeneral.DeviceCredential) As FGGeneral.SNMP_Dot1dSTP
        Dim ReturnData As New FGGeneral.SNMP_Dot1dSTP
        Try
            Dim OID As String = "1.3.6.1.2.1.17.2"
            Dim SNMPresults As List(Of FGGeneral.SNMP_Walk_Data) = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, OID, cred, 3000)

            If IsNothing(SNMPresults) = False Then
                Return WalkToSTP(SNMPresults)
            Else
                ' Unlike getSNMP_STPTable, this returns Nothing rather than an empty object when
                ' the walk fails, so callers must check for Nothing before reading fields.
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks the same subtree as getSNMP_IPSEC_ikePeerTable. A non-Nothing result takes the empty
    ''' branch and the function ends without a Return, so the declared Object result is Nothing on
    ''' every path.
    ''' </summary>
    Function getSNMP_IPSEC_FLOW(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential)
        Try
            Dim OID As String = "1.3.6.1.4.1.9.9.171.1.2.3.1"
            Dim SNMPresults As List(Of FGGeneral.SNMP_Walk_Data) = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, OID, Cred, 3000)
            If IsNothing(SNMPresults) = False Then
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Walks the tunnel subtree, parses it with WalkToPhaseTwo_TunnelTable, and writes one console
    ''' line per tunnel with readable algorithm names. Nothing is returned on any path, and an
    ''' exception is swallowed, so output simply stops at the failing tunnel.
    ''' </summary>
    Function getSNMP_IPSEC_PhaseTwoTable(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential)
        Try
            Dim OID As String = "1.3.6.1.4.1.9.9.171.1.3.2.1"
            Dim SNMPresults As List(Of FGGeneral.SNMP_Walk_Data) = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, OID, Cred, 3000)
            If IsNothing(SNMPresults) = False Then
                ' WalkToPhaseTwo_TunnelTable yields Nothing when its own parsing throws, which is
                ' why the list is tested before the loop.
                Dim TunnelTable As List(Of FGGeneral.secTunnelEntryPhaseTwo) = WalkToPhaseTwo_TunnelTable(SNMPresults)
                If IsNothing(TunnelTable) = False Then
                    For Each Tunnel As FGGeneral.secTunnelEntryPhaseTwo In TunnelTable
                        Dim InEncrypt As String
                        ' Maps the inbound encryption code to a name. Code 4 prints "AES128", and
                        ' a code outside the listed set, such as 20, reaches Case Else and is
                        ' converted implicitly to the string "20".
                        Select Case Tunnel.InSaEncryptAlgorithm
                            Case 0
                                InEncrypt = "Unknown"
                            Case 1
                                InEncrypt = "None"
                            Case 2
                                InEncrypt = "DES"
                            Case 3
                                InEncrypt = "3DES"
                            Case 4
                                InEncrypt = "AES128"
                            Case 5
                                InEncrypt = "AES192"
                            Case 6
                                InEncrypt = "AES256"
                            Case 7
                                InEncrypt = "RC4"
                            Case 8
                                InEncrypt = "RC5"
                            Case 9
                                InEncrypt = "Idea"
                            Case 10
                                InEncrypt = "Cast"
                            Case 11
                                InEncrypt = "Blowfish"
                            Case 12
                                InEncrypt = "AES"
                            Case 255
                                InEncrypt = "Various"

                            Case Else
                                InEncrypt = Tunnel.InSaEncryptAlgorithm
                        End Select

                        Dim Auth As String
                        ' Codes 0 to 3 get names. Any other number is printed as it is.
                        Select Case Tunnel.InSaEspAuthAlgorithm
                            Case 0
                                Auth = "Unknown"
                            Case 1
                                Auth = "None"
                            Case 2
                                Auth = "HMAC-MD5"
                            Case 3
                                Auth = "HMAC-SHA"

                            Case Else
                                Auth = Tunnel.InSaEspAuthAlgorithm
                        End Select

                        ' Example of one printed line: "Index 3 InEncryption : AES256 Auth :
                        ' HMAC-SHA InOctets 1200 OutOctets 800", using the counters stored by
                        ' WalkToPhaseTwo_TunnelTable.
                        Console.WriteLine("Index " & Tunnel.Index & " InEncryption : " & InEncrypt & " Auth : " & Auth & " InOctets " & Tunnel.HcInOctets & " OutOctets " & Tunnel.HcOutOctets)
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Walks the peer tunnel subtree, parses it with WalkToIPSEC_TunnelTable, and prints a
    ''' four-line block per peer with decoded algorithm names, geo-located remote address and
    ''' traffic counters. The success path falls off the end of the function, so every path yields
    ''' Nothing; output goes only to the console.
    ''' </summary>
    Function getSNMP_IPSEC_ikePeerTable(NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential)
        Try
            Dim OID As String = "1.3.6.1.4.1.9.9.171.1.2.3.1"
            Dim SNMPresults As List(Of FGGeneral.SNMP_Walk_Data) = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, OID, Cred, 3000)
            If IsNothing(SNMPresults) = False Then
                ' WalkToIPSEC_TunnelTable returns Nothing if any column for an unknown tunnel
                ' index appears, and that case leads to the Return Nothing in the Else branch.
                Dim PeerTable As List(Of FGGeneral.IPSEC_Tunnel) = WalkToIPSEC_TunnelTable(SNMPresults)
                If IsNothing(PeerTable) = False Then
                    For Each Peer As FGGeneral.IPSEC_Tunnel In PeerTable
                        ' Status starts empty and is set only for codes 0 and 1, so any other
                        ' status code prints as an empty field rather than a number.
                        Dim Status As String = ""
                        Dim Hash As String
                        Dim Encryption As String
                        Dim Auth As String
                        Dim RemoteName As String = ""
                        Select Case Peer.TunStatus
                            Case 0
                                Status = "Down"
                            Case 1
                                Status = "Up"

                        End Select
                        ' Code 0 has no named case here and prints as "0" through Case Else.
                        ' INTToIkeHashAlgo at the end of the module maps the same codes
                        ' differently and turns every unknown code into "None".
                        Select Case Peer.TunHashAlgo
                            Case 1
                                Hash = "None"

                            Case 2
                                Hash = "MD5"
                            Case 3
                                Hash = "SHA"
                            Case Else
                                Hash = Peer.TunHashAlgo
                        End Select

                        ' Uses the same code-to-name table as the inbound encryption mapping in
                        ' getSNMP_IPSEC_PhaseTwoTable, including the 255 entry; unlisted codes
                        ' print as their number.
                        Select Case Peer.TunEncryptAlgo
                            Case 0
                                Encryption = "Unknown"

                            Case 1
                                Encryption = "None"
                            Case 2
                                Encryption = "DES"
                            Case 3
                                Encryption = "3DES"
                            Case 4
                                Encryption = "AES128"
                            Case 5
                                Encryption = "AES192"
                            Case 6
                                Encryption = "AES256"
                            Case 7
                                Encryption = "RC4"
                            Case 8
                                Encryption = "RC5"
                            Case 9
                                Encryption = "Idea"
                            Case 10
                                Encryption = "Cast"
                            Case 11
                                Encryption = "Blowfish"
                            Case 12
                                Encryption = "AES"
                            Case 255
                                Encryption = "Various"
                            Case Else
                                Encryption = Peer.TunEncryptAlgo
                        End Select
                        ' Codes 0 to 11 get names and any other method code prints as its number.
                        Select Case Peer.TunAuthMethod
                            Case 0
                                Auth = "Unknown"
                            Case 1
                                Auth = "Other"
                            Case 2
                                Auth = "PreSharedKey"
                            Case 3
                                Auth = "RSA Signature"
                            Case 4
                                Auth = "RSA Encryption"
                            Case 5
                                Auth = "Rev RSA Encryption"
                            Case 6
                                Auth = "DSS Signature"
                            Case 7
                                Auth = "ElGamal Encryption"
                            Case 8
                                Auth = "Rev ElGamalEncryption"
                            Case 9
                                Auth = "ECSDA Signature"
                            Case 10
                                Auth = "GSS APIv1"
                            Case 11
                                Auth = "GSS APIv2"
                            Case Else
                                Auth = Peer.TunAuthMethod
                        End Select
                        Select Case Peer.TunDiffHellmanGrp
                            Case 1
                            Case 2

                            Case 3

                        End Select
                        Select Case Peer.TunNegoMode
                            Case 1
                        End Select
                        Select Case Peer.TunLocalType
                            Case 1
                        End Select
                        Select Case Peer.TunRemoteType
                            Case 1

                        End Select

                        ' A geo-location lookup runs once per peer that has a remote address, so
                        ' printing time grows with the number of peers. When the lookup returns
                        ' Nothing the bracketed country is left out. If the lookup throws, the
                        ' outer Catch ends the whole loop and later peers are not printed.
                        If String.IsNullOrEmpty(Peer.TunRemoteAddr) = False Then
                            Dim mIPStackLocation As IPStackLocation = IPStackLocationAPI.getIPGeoLocation(Peer.TunRemoteAddr)
                            If IsNothing(mIPStackLocation) = False Then
                                RemoteName = "[" & mIPStackLocation.country_name & "]"
                            End If
                        End If

                        ' TunActiveTime is formatted as a readable duration by
                        ' getPrettyTimeFromSysUptime from the raw value the walk returned.
                        Console.WriteLine("Ike Index " & Peer.TunnelIndex & " Status " & Status & " Peer : " & Peer.TunRemoteAddr & " " & RemoteName & " Connection Time : " & FGGeneral.mdSyslogFunctions.getPrettyTimeFromSysUptime(Peer.TunActiveTime))

                        Console.WriteLine("     Hash :  " & Hash & " Encryption : " & Encryption & " Auth : " & Auth)

                        ' Each counter is printed twice: first in the short size form from
                        ' CalcBytesShortSizeDescr, then as the raw octet count, followed by
                        ' dropped packets and notifies for that direction.
                        Console.WriteLine("     Ike In: " & FGGeneral.mdSyslogFunctions.CalcBytesShortSizeDescr(Peer.TunInOctets) & " " & Peer.TunInOctets & " In Dropped " & Peer.TunInDropPkts & " InNotifys " & Peer.TunInNotiFys)

                        Console.WriteLine("     Ike Out:" & FGGeneral.mdSyslogFunctions.CalcBytesShortSizeDescr(Peer.TunOutOctets) & " " & Peer.TunOutOctets & " Out Dropped " & Peer.TunOutDropPkts & " OutNotifys " & Peer.TunOutNotiFys)
                        ' The blank line separates one peer's block from the next.
                        Console.WriteLine("")
                    Next
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs only the IKE peer printout and swallows any exception, so a failure shows as missing
    ''' console output rather than an error.
    ''' </summary>
    Sub CiscoSNMPTest(NetworkAgentID As String, IPAddress As String, Cred As FGGeneral.DeviceCredential)

        Try
            getSNMP_IPSEC_ikePeerTable(NetworkAgentID, IPAddress, Cred)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a per-interface VLAN picture: for each interface with IfType 6, it records whether
    ''' the interface is trunked or has an access VLAN. Inputs are the access VLAN list, the full
    ''' interface list from mgr and the trunk state list. Any exception is swallowed and the built
    ''' list stays local.
    ''' </summary>
    Sub SNMPTest(NetworkAgentID As String, IPAddress As String, Cred As FGGeneral.DeviceCredential)

        Try
            ' The returned VLAN list is not kept; only the request itself is made.
            getSNMP_CiscoActiveVLANS(NetworkAgentID, IPAddress, Cred, 3000)

            ' getCiscoVlanAccessByIfIndex returns a list even after a failed walk, so the inner
            ' loop below can iterate it without a null check.
            Dim InterfaceAccess As List(Of FGGeneral.SNMP_InterfaceAccess) = getCiscoVlanAccessByIfIndex(NetworkAgentID, IPAddress, Cred, 3000)

            Dim SW As New Stopwatch
            SW.Start()
            ' Only the IP address is passed, so this call uses no agent ID or credential from the
            ' parameters. The stopwatch brackets just this call.
            Dim Interfaces As List(Of FGGeneral.SNMP_Interface) = mgr.SNMPGetAllInterfacesByDeviceAsList(IPAddress)
            SW.Stop()

            ' Like the access list, the trunk list is returned even after a failure. The Nothing
            ' assigned in that function's Finally does not reach this caller, because the Return
            ' value is fixed before Finally runs.
            Dim InterfaceTrunkState As List(Of FGGeneral.SNMP_InterfaceTrunkState) = getCiscoVlanTrunkStatusByIfIndex(NetworkAgentID, IPAddress, Cred, 3000)
            Dim InterfaceVlanConfiguration As New List(Of FGGeneral.SNMP_Interface_VLAN_conf)
            ' Interfaces can be Nothing; For Each over Nothing throws, and the Catch below then
            ' ends the whole routine silently.
            For Each inti As FGGeneral.SNMP_Interface In Interfaces
                ' Only interfaces whose IfType is 6 get a configuration entry; all others are
                ' skipped entirely.
                If inti.IfType = 6 Then
                    Dim VLANCONF As New FGGeneral.SNMP_Interface_VLAN_conf
                    VLANCONF.IfInterface = inti
                    ' Matches trunk rows to the interface by ifIndex and keeps the first row whose
                    ' state is Trunked. Rows with Access or Undefined state are passed over.
                    For Each TMP As FGGeneral.SNMP_InterfaceTrunkState In InterfaceTrunkState
                        If TMP.IfIndex = inti.IfIndex Then
                            Select Case TMP.TrunkState
                                Case FGGeneral.Interface_TrunkState.Trunked
                                    Dim DebugString As String = String.Concat(" > ", TMP.TrunkState.ToString)
                                    ' Exit For stops the trunk scan once a Trunked row is stored,
                                    ' so later duplicate rows for the same ifIndex are never seen.
                                    VLANCONF.InterfaceTrunkState = TMP
                                    Exit For
                                    getSNMP_CiscoTrunkVLANS(NetworkAgentID, IPAddress, Cred, inti.IfIndex, 3000)
                            End Select
                        End If
                    Next
                    ' Runs after the trunk scan, so an access entry for the same ifIndex replaces
                    ' any stored trunk state with a fresh Access record. When several access
                    ' entries match, the last one wins.
                    For Each VLANACCESS As FGGeneral.SNMP_InterfaceAccess In InterfaceAccess
                        If VLANACCESS.IfIndex = inti.IfIndex Then
                            Dim DebugString As String = String.Concat(" > VLAN ", VLANACCESS.VlaNId)
                            Dim Def As New FGGeneral.SNMP_InterfaceTrunkState
                            Def.TrunkState = FGGeneral.Interface_TrunkState.Access
                            Def.IfIndex = inti.IfIndex
                            VLANCONF.InterfaceTrunkState = Def
                            VLANCONF.InterfaceAccess = VLANACCESS
                        End If
                    Next
                    ' Every interface with IfType 6 is added, even with no trunk or access match,
                    ' in which case both VLAN fields keep their defaults.
                    InterfaceVlanConfiguration.Add(VLANCONF)
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Turns the VLANS byte array into a comma list of set bit positions, or "ALL" for one specific
    ''' byte total. Only the VLANS field is read; VLANS2K, VLANS3K and VLANS4K are ignored.
    ''' </summary>
    Public Function CalcVLAN(VLANS As FGGeneral.SNMP_TrunkVLANS) As String
        Try

            Dim sb As New StringBuilder
            Dim sb2 As New StringBuilder
            Dim VlanIds As New List(Of String)
            For i As Integer = 0 To VLANS.VLANS.Length - 1
                ' Each byte becomes exactly eight characters, most significant bit first. For
                ' example 0x40 gives "1000000" from Convert.ToString, and padding makes it
                ' "01000000", so every byte fills a fixed slot in the bit string.
                sb.Append(Convert.ToString(VLANS.VLANS(i), 2).PadLeft(8, "0"c))
            Next

            Dim id As Integer
            For i As Integer = 0 To VLANS.VLANS.Length - 1
                ' Adds the byte values, not the count of set bits. Different bit patterns with the
                ' same total therefore give the same sum.
                id = id + VLANS.VLANS(i)
            Next
            ' A byte total of exactly 32512 returns "ALL" instead of listing positions. Any other
            ' total, including an all-zero array, falls through to the position list.
            If id = 32512 Then
                VlanIds.Add("ALL")
            Else

                ' Positions count from 0 at the top bit of the first byte. With bytes {0x40, 0x01}
                ' the string is "0100000000000001", the sum is 65, and the result is "1,15". An
                ' all-zero array yields an empty string.
                For id3 As Integer = 0 To sb.Length - 1
                    If sb(id3) = "1" Then
                        VlanIds.Add(id3)
                    End If
                Next
            End If

            Return String.Join(",", VlanIds.ToArray)

        Catch ex As Exception
            ' A Nothing VLANS field makes Length throw, which lands here and returns an empty
            ' string, the same result as an array with no bits set.
            Return ""
        End Try
    End Function
    Function WriteTest()
        Dim GI As FGGeneral.SNMP_Data_Value
        Try
            GI = New FGGeneral.SNMP_Data_Value("", FGGeneral.SNMP_DataType.int, 2)
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Hex gives no zero padding and every byte is followed by a space. For example {10, 255}
    ''' becomes "A FF ", with a trailing space, so single-digit bytes cannot be told apart by width.
    ''' </summary>
    Public Function ByteArrayToString(ByVal Bytes As Byte()) As String
        Dim sb As New Text.StringBuilder

        Try
            For Each i In Bytes
                sb.Append(Hex(i).ToString)
                sb.Append(" ")
            Next
            ' If Bytes is Nothing, For Each throws and the empty Catch ends the function without a
            ' Return, so the result is Nothing.
            Return sb.ToString
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reads four per-interface octet strings with one multi-OID GET and stores their raw bytes as
    ''' the four VLAN bitmaps of an SNMP_TrunkVLANS. The result can be passed to CalcVLAN, which
    ''' decodes only the first bitmap.
    ''' </summary>
    Function getSNMP_CiscoTrunkVLANS(ByVal NetworkAgentID As String, ByVal Ipaddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal IfInterface As Integer, ByVal timeout As Integer) As FGGeneral.SNMP_TrunkVLANS
        Dim ReturnData As New FGGeneral.SNMP_TrunkVLANS
        Try
            Dim MulitData As List(Of FGGeneral.SNMP_Data_Value) = New List(Of FGGeneral.SNMP_Data_Value)
            ' Each OID is a column prefix plus the interface index, for example column 4 with
            ' index 10101 gives "1.3.6.1.4.1.9.9.46.1.6.1.1.4.10101". Each request has the str
            ' type and no value, since this is a read.
            Dim TestXX As FGGeneral.SNMP_Data_Value = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.46.1.6.1.1.4." & IfInterface, FGGeneral.SNMP_DataType.str, Nothing)
            MulitData.Add(TestXX)
            TestXX = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.46.1.6.1.1.17." & IfInterface, FGGeneral.SNMP_DataType.str, Nothing)
            MulitData.Add(TestXX)
            TestXX = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.46.1.6.1.1.18." & IfInterface, FGGeneral.SNMP_DataType.str, Nothing)
            MulitData.Add(TestXX)
            TestXX = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.9.9.46.1.6.1.1.19." & IfInterface, FGGeneral.SNMP_DataType.str, Nothing)
            MulitData.Add(TestXX)

            ' The answers are read by position, so the request order 4, 17, 18, 19 must match the
            ' order of VLANS, VLANS2K, VLANS3K and VLANS4K below.
            Dim SNMPVLANArray As List(Of FGGeneral.SNMP_Walk_Data) = mgr.NetworkAgent_SNMPgetArray(NetworkAgentID, Ipaddress, MulitData, Cred, timeout)
            ' Fewer than four results, or a Nothing result, makes indexing throw. The Catch has no
            ' Return, so the caller then gets Nothing rather than the partly filled object.
            ReturnData.VLANS = SNMPVLANArray(0).Raw
            ReturnData.VLANS2K = SNMPVLANArray(1).Raw
            ReturnData.VLANS3K = SNMPVLANArray(2).Raw
            ReturnData.VLANS4K = SNMPVLANArray(3).Raw
            Return ReturnData
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Walks the root "1.0.8802" and lets WalkToLLDP keep only the remote-system rows it
    ''' recognises. Every other row under that root is ignored.
    ''' </summary>
    Function getSNMP_ShowLLDPRemoteDevices(ByVal NetworkAgentID As String, ByVal IPddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal Timeout As Integer) As List(Of FGGeneral.SNMP_lldpRemTable)
        Dim ReturnData As New List(Of FGGeneral.SNMP_lldpRemTable)
        Dim Walkdata As List(Of FGGeneral.SNMP_Walk_Data)

        Try


            ' With no agent ID the device is walked directly with only the read community and
            ' protocol version. Otherwise the walk goes through the agent with the full
            ' credential.
            If String.IsNullOrEmpty(NetworkAgentID) Then
                Dim snmpInfo As New LanroZo.SNMP_Info
                ' The direct path passes only the read community and protocol version, so
                ' credential fields beyond those two are not used here.
                Walkdata = snmpInfo.WalkSubTree2(IPddress, Cred.CommunityRead, Cred.ProtocolVersion, "1.0.8802", Timeout)
            Else
                Dim OID As String = "1.0.8802"
                Walkdata = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPddress, OID, Cred, Timeout)

            End If
            ' A Nothing walk leaves ReturnData as the empty list created at the top, so the caller
            ' gets an empty list, not Nothing.
            If IsNothing(Walkdata) = False Then


                ' WalkToLLDP returns Nothing when it throws, and that Nothing replaces the empty
                ' list, so this method can still return Nothing.
                ReturnData = WalkToLLDP(Walkdata)
            End If

            Return ReturnData

        Catch ex As Exception
            Return ReturnData
        Finally
            ' Clearing the local in Finally does not affect the result, since the Return value has
            ' already been taken.
            Walkdata = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Reads the address-translation table into SNMP_ipnetToMediaTable rows, with the same row key
    ''' and parsing as getSNMP_ipNetToMediaTable but on a different subtree. A Nothing walk or any
    ''' parse failure returns Nothing for the whole table.
    ''' </summary>
    Function getSNMP_ShowArpTable(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal Timeout As Integer, Optional ByVal VlanID As Integer = 0) As List(Of FGGeneral.SNMP_ipnetToMediaTable)
        ' ipNetToMedia Table
        Try
            Dim OID As String = "1.3.6.1.2.1.3.1.1"
            Dim Walkdata As List(Of FGGeneral.SNMP_Walk_Data)

            If String.IsNullOrEmpty(NetworkAgentID) Then
                Dim snmpInfo As New LanroZo.SNMP_Info
                Walkdata = snmpInfo.WalkSubTree2(IPAddress, Cred.CommunityRead, Cred.ProtocolVersion, OID, Timeout)
            Else
                Walkdata = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, OID, Cred, Timeout)
            End If

            Dim ReturnData As New List(Of FGGeneral.SNMP_ipnetToMediaTable)

            ' A Nothing walk makes For Each throw, and the Catch returns Nothing.
            For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata
                Dim ID As String = tmp.OID
                Dim IDD As String()
                IDD = Split(tmp.OID, ".")
                ' The key joins the last five OID arcs so every column of one row shares it. For
                ' example "1.3.6.1.2.1.3.1.1.2.12.1.10.0.0.5" gives "1.10.0.0.5".
                Dim GID As String = String.Concat(IDD(IDD.Length - 5), ".", IDD(IDD.Length - 4), ".", IDD(IDD.Length - 3), ".", IDD(IDD.Length - 2), ".", IDD(IDD.Length - 1))
                ' The leading dot is stripped after the key is built; that is safe because only
                ' trailing arcs go into the key. The prefix tests below need the stripped form.
                If tmp.OID.StartsWith(".") Then
                    tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                End If
                ' Here are all the if's and else
                Select Case True
                    ' The first column creates the row and stores the ifIndex from the value;
                    ' later columns only fill that row. The trailing dot keeps, for example,
                    ' column 1 from also matching columns 10 to 19.
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.3.1.1.1.")
                        Dim tmpData As New FGGeneral.SNMP_ipnetToMediaTable
                        tmpData.IfIndex = tmp.Value.ToString
                        tmpData.ID = GID
                        ReturnData.Add(tmpData)


                    Case tmp.OID.StartsWith("1.3.6.1.2.1.3.1.1.2.")
                        ' The row must already exist. If no first-column row matches the key, Find
                        ' returns Nothing and the assignment throws, which turns the whole result
                        ' into Nothing.
                        Dim tmpData As FGGeneral.SNMP_ipnetToMediaTable = ReturnData.Find(Function(Entry) Entry.ID = GID)
                        ' The MAC is built from the raw bytes, not the value string. An empty
                        ' conversion leaves PhysAddress unset instead of storing an empty string.
                        Dim Address As String = FGGeneral.mdSyslogFunctions.SNMPOctetToMAC(tmp.Raw)
                        If String.IsNullOrEmpty(Address) = False Then
                            tmpData.PhysAddress = Address
                        End If

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.3.1.1.3.")
                        Dim tmpData As FGGeneral.SNMP_ipnetToMediaTable = ReturnData.Find(Function(Entry) Entry.ID = GID)
                        Dim SS As New System.Text.UTF8Encoding
                        tmpData.IPAddress = tmp.Value.ToString
                End Select


            Next
            Return ReturnData

        Catch ex As Exception
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Gathers the forwarding table for one VLAN or for every VLAN the device reports, and gathers
    ''' base ports for the same VLANs. It then copies each base port's interface index onto the MAC
    ''' entries with the same base port number.
    ''' </summary>
    Function getSNMP_ShowMacAddressTable(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal Timeout As Integer, Optional ByVal VlanID As Integer = 0) As List(Of FGGeneral.SNMP_MacAddressTable)
        Dim ReturnData As New List(Of FGGeneral.SNMP_MacAddressTable)
        Dim GetBasePortList As New List(Of FGGeneral.SNMP_Base_PortTable)

        Dim VlanList As New List(Of FGGeneral.SNMP_vtpVLAN)
        Try
            ' A VlanID of 0 means query every active VLAN. Any other value queries only that VLAN.
            If VlanID = 0 Then
                VlanList = getSNMP_CiscoActiveVLANS(NetworkAgentID, IPAddress, Cred, Timeout)
                ' If the device lists no VLANs, VLAN 1 is queried alone. If discovery returned
                ' Nothing, Count throws and the Catch returns the still empty list.
                If VlanList.Count = 0 Then
                    Dim NDA = New FGGeneral.SNMP_vtpVLAN
                    NDA.VLANIndex = 1
                    VlanList.Add(NDA)
                End If
            Else
                Dim NewVlan As New FGGeneral.SNMP_vtpVLAN
                NewVlan.VLANIndex = VlanID
                VlanList.Add(NewVlan)
            End If

            ' The loop variable is a VLAN record; only its VLANIndex is used, to pick the
            ' community suffix in both calls.
            For Each FgtVDOM As FGGeneral.SNMP_vtpVLAN In VlanList

                ' getSNMP_MacAddressTable returns Nothing on failure, and AddRange(Nothing)
                ' throws. The Catch then returns the entries gathered for earlier VLANs only, and
                ' later VLANs are skipped.
                ReturnData.AddRange(getSNMP_MacAddressTable(NetworkAgentID, IPAddress, Cred, Timeout, FgtVDOM.VLANIndex))

                GetBasePortList.AddRange(getSNMP_BasePortList(NetworkAgentID, IPAddress, Cred, Timeout, FgtVDOM.VLANIndex))

            Next

            ' A nested join, so the work is base ports times MAC entries.
            For Each BasePort In GetBasePortList
                For Each MacAddress In ReturnData
                    ' The match uses only the base port number, not the VLAN. When two VLANs
                    ' report the same base port, the entry processed last sets IfIndex for every
                    ' MAC entry with that port. For example, if VLAN 1 maps port 5 to 10105 and
                    ' VLAN 20 later maps port 5 to 10205, all port-5 MACs get 10205.
                    If BasePort.BasePort = MacAddress.BasePort Then
                        MacAddress.IfIndex = BasePort.BaseIfPortIndex
                    End If
                Next
            Next

            Return ReturnData
        Catch ex As Exception
            Return ReturnData
        Finally
            ' Both locals are cleared only after the Return value is fixed, so the caller still
            ' receives the list.
            VlanList = Nothing
            ReturnData = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Reads the bridge base port table for one VLAN, mapping base port numbers to interface
    ''' indexes. The default VlanID of 1 uses the plain community, and any other VLAN uses the
    ''' suffixed community form.
    ''' </summary>
    Function getSNMP_BasePortList(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal Timeout As Integer, Optional ByVal VlanID As Integer = 1) As List(Of FGGeneral.SNMP_Base_PortTable)
        Dim ReturnData As New List(Of FGGeneral.SNMP_Base_PortTable)
        Dim Walkdata As List(Of FGGeneral.SNMP_Walk_Data)

        Try
            Dim NewCred As New FGGeneral.DeviceCredential
            ' VLAN 1 keeps the community as is; any other VLAN appends "@" and the number, so
            ' community "abc" with VLAN 20 becomes "abc@20".
            If VlanID = 1 Then
                NewCred.CommunityRead = Cred.CommunityRead
            Else
                NewCred.CommunityRead = String.Concat(Cred.CommunityRead, "@", VlanID)
            End If
            ' Only the community, protocol version and credential type are copied into the new
            ' credential, so the agent path receives only these three fields.
            NewCred.ProtocolVersion = Cred.ProtocolVersion
            NewCred.CredentialType = Cred.CredentialType

            If String.IsNullOrEmpty(NetworkAgentID) Then
                Dim snmpInfo As New LanroZo.SNMP_Info
                Walkdata = snmpInfo.WalkSubTree2(IPAddress, NewCred.CommunityRead, NewCred.ProtocolVersion, "1.3.6.1.2.1.17.1.4", Timeout)
            Else
                Dim OID As String = "1.3.6.1.2.1.17.1.4"
                Walkdata = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, OID, NewCred, Timeout)
            End If
            If IsNothing(Walkdata) = False Then


                ' WalkToBaseTable tags every row with VlanID, and the MAC table join later matches
                ' on those base port numbers.
                ReturnData = WalkToBaseTable(Walkdata, VlanID)
            End If

            Return ReturnData
        Catch ex As Exception
            Return ReturnData
        Finally
            Walkdata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists VLANs with state, type, name and MTU. The result feeds getSNMP_ShowMacAddressTable
    ''' when it needs every VLAN, and that caller relies on a non-Nothing list.
    ''' </summary>
    Function getSNMP_CiscoActiveVLANS(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal Timeout As Integer) As List(Of FGGeneral.SNMP_vtpVLAN)
        Dim ReturnData As New List(Of FGGeneral.SNMP_vtpVLAN)
        Dim SNMP_Info As New LanroZo.SNMP_Info
        Dim Walkdata As List(Of FGGeneral.SNMP_Walk_Data)

        Try

            If String.IsNullOrEmpty(NetworkAgentID) Then

                ' The direct path uses a fixed 5000 ms timeout and ignores Timeout; only the agent
                ' path uses the parameter.
                Walkdata = SNMP_Info.WalkSubTree2(IPAddress, Cred.CommunityRead, Cred.ProtocolVersion, "1.3.6.1.4.1.9.9.46.1.3.1.1", 5000)
            Else
                Walkdata = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, IPAddress, "1.3.6.1.4.1.9.9.46.1.3.1.1", Cred, Timeout)
            End If
            If IsNothing(Walkdata) = False Then

                For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata
                    Dim ID As String = tmp.OID
                    Dim IDD As String()
                    IDD = Split(tmp.OID, ".")
                    ' The VLAN number is the last OID arc. For example "...46.1.3.1.1.4.1.20"
                    ' gives "20", which is stored as VLANIndex and used as the lookup key for
                    ' later columns.
                    Dim GID As String = IDD(IDD.Length - 1)
                    If tmp.OID.StartsWith(".") Then
                        tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                    End If
                    ' Here are all the if's and else
                    Select Case True
                        ' These prefixes have no trailing dot, so order matters. An arc such as 12
                        ' also starts with the prefix ending in 1, and Select Case True takes the
                        ' first matching case, which for column 1 does nothing.
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.46.1.3.1.1.1")
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.46.1.3.1.1.2")
                            ' Column 2 is the one that creates records, so a VLAN appears only if
                            ' the device reports this column for it.
                            Dim tmpData As New FGGeneral.SNMP_vtpVLAN
                            tmpData.VLANIndex = GID
                            tmpData.VLANState = CInt(tmp.Value)
                            ReturnData.Add(tmpData)

                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.46.1.3.1.1.3")
                            Dim tmpData As FGGeneral.SNMP_vtpVLAN = ReturnData.Find(Function(Entry) Entry.VLANIndex = GID)

                            ' Type codes 1 to 6 map to vtpVlanType values, and any other code
                            ' leaves VLANType at its default.
                            Select Case tmp.Value
                                Case 1
                                    tmpData.VLANType = FGGeneral.vtpVlanType.ethernet
                                Case 2
                                    tmpData.VLANType = FGGeneral.vtpVlanType.fddi
                                Case 3
                                    tmpData.VLANType = FGGeneral.vtpVlanType.tokenRing
                                Case 4
                                    tmpData.VLANType = FGGeneral.vtpVlanType.fddiNet
                                Case 5
                                    tmpData.VLANType = FGGeneral.vtpVlanType.trNet
                                Case 6
                                    tmpData.VLANType = FGGeneral.vtpVlanType.cisco3kScsi
                            End Select

                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.46.1.3.1.1.4")
                            ' As with the other columns, a missing record from column 2 makes the
                            ' assignment throw and the whole method return Nothing.
                            Dim tmpData As FGGeneral.SNMP_vtpVLAN = ReturnData.Find(Function(Entry) Entry.VLANIndex = GID)
                            tmpData.VLANName = tmp.Value.ToString
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.46.1.3.1.1.5")
                            Dim tmpData As FGGeneral.SNMP_vtpVLAN = ReturnData.Find(Function(Entry) Entry.VLANIndex = GID)
                            tmpData.VLANMTU = tmp.Value
                    End Select
                Next
            End If


            Return ReturnData

        Catch ex As Exception
            ' Returns Nothing on any failure, while a Nothing walk returns the empty list. Callers
            ' must handle both outcomes.
            Return Nothing
        Finally
            Walkdata = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the bridge forwarding table for one VLAN, using the same community suffix rule as
    ''' getSNMP_BasePortList. Each entry gets its address from the OID index, its base port from
    ''' column 2 and its status from column 3.
    ''' </summary>
    Function getSNMP_MacAddressTable(ByVal NetworkAgentID As String, ByVal ipaddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal timeout As Integer, Optional ByVal VlanID As Integer = 1) As List(Of FGGeneral.SNMP_MacAddressTable)
        Dim ReturnData As New List(Of FGGeneral.SNMP_MacAddressTable)
        Dim Walkdata As List(Of FGGeneral.SNMP_Walk_Data)

        Try
            Dim NewCred As New FGGeneral.DeviceCredential
            If VlanID = 1 Then
                NewCred.CommunityRead = Cred.CommunityRead
            Else
                NewCred.CommunityRead = String.Concat(Cred.CommunityRead, "@", VlanID)
            End If


            NewCred.ProtocolVersion = Cred.ProtocolVersion
            NewCred.CredentialType = Cred.CredentialType
            If String.IsNullOrEmpty(NetworkAgentID) Then
                Dim snmpInfo As New LanroZo.SNMP_Info
                Walkdata = snmpInfo.WalkSubTree2(ipaddress, NewCred.CommunityRead, NewCred.ProtocolVersion, "1.3.6.1.2.1.17.4.3.1", timeout)
            Else
                Walkdata = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ipaddress, "1.3.6.1.2.1.17.4.3.1", NewCred, timeout)

            End If

            ' A Nothing walk makes For Each throw, so this method returns Nothing;
            ' getSNMP_ShowMacAddressTable then stops adding entries for later VLANs.
            For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata
                Dim ID As String = tmp.OID
                Dim IDD As String()
                IDD = Split(tmp.OID, ".")
                ' The MAC used to look up the status row is taken from the OID before the leading
                ' dot is stripped. The address stored at creation is taken after stripping.
                Dim MACAddress As String = FGGeneral.mdSyslogFunctions.SNMPOIDToMAC(tmp.OID)
                If tmp.OID.StartsWith(".") Then
                    tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                End If
                ' Here are all the if's and else
                Select Case True

                    'dot1dTpFdbAddress

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.17.4.3.1.2")
                        Dim tmpData As New FGGeneral.SNMP_MacAddressTable

                        ' The address comes from the OID index, not from a value, so the first
                        ' column of the table is never needed.
                        tmpData.PhysAddress = FGGeneral.mdSyslogFunctions.SNMPOIDToMAC(tmp.OID)

                        ' Entries are tagged with the queried VLAN so merged lists from several
                        ' VLANs stay distinguishable.
                        tmpData.VlanID = VlanID


                        ' BasePort is the join key that getSNMP_ShowMacAddressTable uses to attach
                        ' an interface index.
                        tmpData.BasePort = CType(tmp.Value, Integer)
                        ReturnData.Add(tmpData)


                        ' dot1dTpFdbStatus

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.17.4.3.1.3")
                        ' Looks up the row by MAC address. Find returns the first match, and a
                        ' status with no matching row throws, which returns Nothing for the whole
                        ' table.
                        Dim tmpData As FGGeneral.SNMP_MacAddressTable = ReturnData.Find(Function(Entry) Entry.PhysAddress = MACAddress)
                        tmpData.Status = CInt(tmp.Value)
                End Select
            Next
            Return ReturnData
        Catch ex As Exception
            Return Nothing
        Finally
            Walkdata = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same row key and parsing as getSNMP_ShowArpTable, applied to the "1.3.6.1.2.1.4.22" subtree.
    ''' A Nothing walk or a column for an unknown row makes the method return Nothing.
    ''' </summary>
    Function getSNMP_ipNetToMediaTable(ByVal NetworkAgentID As String, ByVal ipaddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal timeout As Integer) As List(Of FGGeneral.SNMP_ipnetToMediaTable)
        Dim ReturnData As List(Of FGGeneral.SNMP_ipnetToMediaTable)
        Dim Walkdata As List(Of FGGeneral.SNMP_Walk_Data)
        Try
            ReturnData = New List(Of FGGeneral.SNMP_ipnetToMediaTable)

            If String.IsNullOrEmpty(NetworkAgentID) Then
                Dim snmpInfo As New LanroZo.SNMP_Info
                Walkdata = snmpInfo.WalkSubTree2(ipaddress, Cred.CommunityRead, Cred.ProtocolVersion, "1.3.6.1.2.1.4.22", timeout)
            Else
                Walkdata = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ipaddress, "1.3.6.1.2.1.4.22", Cred, timeout)

            End If

            For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata
                Dim ID As String = tmp.OID
                Dim IDD As String()
                IDD = Split(tmp.OID, ".")
                ' The five trailing arcs form the row key. For example
                ' "1.3.6.1.2.1.4.22.1.2.12.10.0.0.5" gives "12.10.0.0.5", shared by the ifIndex,
                ' address and MAC columns of that row.
                Dim GID As String = String.Concat(IDD(IDD.Length - 5), ".", IDD(IDD.Length - 4), ".", IDD(IDD.Length - 3), ".", IDD(IDD.Length - 2), ".", IDD(IDD.Length - 1))
                If tmp.OID.StartsWith(".") Then
                    tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                End If
                ' Here are all the if's and else
                Select Case True

                    'ipNetToMediaIfIndex


                    Case tmp.OID.StartsWith("1.3.6.1.2.1.4.22.1.1.")

                        Dim tmpData As New FGGeneral.SNMP_ipnetToMediaTable
                        ' The ifIndex is kept as text from the value, and only this column adds
                        ' rows.
                        tmpData.IfIndex = tmp.Value.ToString
                        tmpData.ID = GID
                        ReturnData.Add(tmpData)


                        ' ipNetToMediaPhysAddress


                    Case tmp.OID.StartsWith("1.3.6.1.2.1.4.22.1.2.")
                        Dim tmpData As FGGeneral.SNMP_ipnetToMediaTable = ReturnData.Find(Function(Entry) Entry.ID = GID)
                        Dim Address As String = FGGeneral.mdSyslogFunctions.SNMPOctetToMAC(tmp.Raw)

                        If String.IsNullOrEmpty(Address) = False Then
                            tmpData.PhysAddress = Address
                        End If

                        ' ipNetToMediaNetAddress


                    Case tmp.OID.StartsWith("1.3.6.1.2.1.4.22.1.3.")
                        Dim tmpData As FGGeneral.SNMP_ipnetToMediaTable = ReturnData.Find(Function(Entry) Entry.ID = GID)
                        Dim SS As New System.Text.UTF8Encoding
                        tmpData.IPAddress = tmp.Value.ToString

                End Select
            Next

            Return ReturnData
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads seven scalar values with separate GETs, one round trip each, each bounded by Timeout.
    ''' Unlike the walk helpers it has no direct path, so it always goes through mgr with the agent
    ''' ID.
    ''' </summary>
    Function getSNMPSystemInformation(ByVal NetworkAgentID As String, ByVal IPAddress As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal Timeout As Integer) As FGGeneral.SNMP_SystemInfo
        Dim ReturnData As New FGGeneral.SNMP_SystemInfo

        Try
            Dim SNMPRes_SysDescription As FGGeneral.SNMP_Data
            SNMPRes_SysDescription = mgr.NetworkAgent_SNMPGet(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1.1.0", Cred, Timeout)
            If IsNothing(SNMPRes_SysDescription) = False Then
                ' A field is set only when the GET returned data with a non-empty value, so a
                ' missing or empty reply leaves that field at its default without failing the
                ' call.
                If String.IsNullOrEmpty(SNMPRes_SysDescription.Value) = False Then
                    ReturnData.SysDescription = SNMPRes_SysDescription.Value.ToString
                End If
            End If

            Dim SNMPRes_sysObjectId As FGGeneral.SNMP_Data
            SNMPRes_sysObjectId = mgr.NetworkAgent_SNMPGet(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1.2.0", Cred, Timeout)
            If IsNothing(SNMPRes_sysObjectId) = False Then
                If String.IsNullOrEmpty(SNMPRes_sysObjectId.Value) = False Then
                    ReturnData.SysObjectID = SNMPRes_sysObjectId.Value.ToString
                End If
            End If


            Dim SNMPRes_sysUpTime As FGGeneral.SNMP_Data
            SNMPRes_sysUpTime = mgr.NetworkAgent_SNMPGet(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1.3.0", Cred, Timeout)
            If IsNothing(SNMPRes_sysUpTime) = False Then
                If String.IsNullOrEmpty(SNMPRes_sysUpTime.Value) = False Then
                    ReturnData.SysUptime = SNMPRes_sysUpTime.Value.ToString
                End If
            End If

            Dim SNMPRes_sysContact As FGGeneral.SNMP_Data
            SNMPRes_sysContact = mgr.NetworkAgent_SNMPGet(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1.4.0", Cred, Timeout)
            If IsNothing(SNMPRes_sysContact) = False Then
                If String.IsNullOrEmpty(SNMPRes_sysContact.Value) = False Then
                    ReturnData.SysContact = SNMPRes_sysContact.Value.ToString
                End If
            End If

            Dim SNMPRes_sysName As FGGeneral.SNMP_Data
            SNMPRes_sysName = mgr.NetworkAgent_SNMPGet(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1.5.0", Cred, Timeout)
            If IsNothing(SNMPRes_sysName) = False Then
                If String.IsNullOrEmpty(SNMPRes_sysName.Value) = False Then
                    ReturnData.SysName = SNMPRes_sysName.Value.ToString
                End If
            End If

            Dim SNMPRes_sysLocation As FGGeneral.SNMP_Data
            SNMPRes_sysLocation = mgr.NetworkAgent_SNMPGet(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1.6.0", Cred, Timeout)
            If IsNothing(SNMPRes_sysLocation) = False Then
                If String.IsNullOrEmpty(SNMPRes_sysLocation.Value) = False Then
                    ReturnData.SysLocation = SNMPRes_sysLocation.Value.ToString
                End If
            End If


            Dim SNMPRes_sysServices As FGGeneral.SNMP_Data
            SNMPRes_sysServices = mgr.NetworkAgent_SNMPGet(NetworkAgentID, IPAddress, "1.3.6.1.2.1.1.7.0", Cred, Timeout)
            If IsNothing(SNMPRes_sysServices) = False Then
                If String.IsNullOrEmpty(SNMPRes_sysServices.Value) = False Then
                    ' The services value is converted with CInt. A non-numeric reply throws, and
                    ' the Catch discards every field gathered so far.
                    ReturnData.SysServices = CInt(SNMPRes_sysServices.Value)
                End If
            End If

            Return ReturnData
        Catch ex As Exception
            ' Any exception returns Nothing rather than the partly filled object.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the trunk state of each interface found under column 14. It always uses the agent
    ''' path, with no direct walk when the agent ID is empty.
    ''' </summary>
    Function getCiscoVlanTrunkStatusByIfIndex(ByVal NetworkAgentID As String, ByVal ip As String, ByVal Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of FGGeneral.SNMP_InterfaceTrunkState)
        Dim Resultsa As New List(Of FGGeneral.SNMP_Walk_Data)
        Dim LR As New List(Of FGGeneral.SNMP_InterfaceTrunkState)

        Try

            Resultsa = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ip, "1.3.6.1.4.1.9.9.46.1.6.1.1.14", Cred, Timeout)

            ' A Nothing walk makes For Each throw. The Catch then returns LR, which is still the
            ' empty or partial list, because Finally runs only after the Return value is taken.
            For Each tmp As FGGeneral.SNMP_Walk_Data In Resultsa
                Dim CheckInterface As Long

                Dim NewInterface As New FGGeneral.SNMP_InterfaceTrunkState


                If tmp.OID.StartsWith(".") Then
                    tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                End If

                Dim NTM As String() = Split(tmp.OID, ".")

                ' The ifIndex is the last OID arc, converted implicitly to Long. For example
                ' ".1.3.6.1.4.1.9.9.46.1.6.1.1.14.10101" gives 10101.
                CheckInterface = NTM(NTM.Length - 1)
                NewInterface.IfIndex = CheckInterface
                ' Value 1 maps to Trunked, 2 to Access, and anything else to Undefined, so every
                ' walked row yields a record.
                Select Case tmp.Value
                    Case 1
                        NewInterface.TrunkState = FGGeneral.Interface_TrunkState.Trunked
                    Case 2
                        NewInterface.TrunkState = FGGeneral.Interface_TrunkState.Access
                    Case Else
                        NewInterface.TrunkState = FGGeneral.Interface_TrunkState.Undefined
                End Select
                LR.Add(NewInterface)
            Next
            Return LR
        Catch ex As Exception
            Return LR
        Finally
            Resultsa = Nothing
            ' Clearing both locals here does not change what the caller receives.
            LR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the access VLAN of each interface from column 2 of the membership table. This is the
    ''' same column that setCiscoAccessVlan writes.
    ''' </summary>
    Function getCiscoVlanAccessByIfIndex(ByVal NetworkAgentID As String, ByVal ip As String, ByVal Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of FGGeneral.SNMP_InterfaceAccess)
        Dim Resultsa As New List(Of FGGeneral.SNMP_Walk_Data)
        Dim LR As New List(Of FGGeneral.SNMP_InterfaceAccess)

        Try

            Resultsa = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ip, "1.3.6.1.4.1.9.9.68.1.2.2.1.2", Cred, Timeout)


            For Each tmp As FGGeneral.SNMP_Walk_Data In Resultsa
                Dim CheckInterface As Long
                Dim Newvlan As New FGGeneral.SNMP_InterfaceAccess
                If tmp.OID.StartsWith(".") Then
                    tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                End If
                Dim NTM As String() = Split(tmp.OID, ".")
                ' As in getCiscoVlanTrunkStatusByIfIndex, the last arc is the ifIndex.
                CheckInterface = NTM(NTM.Length - 1)
                Newvlan.IfIndex = CheckInterface


                ' A non-numeric value throws, and the Catch returns the entries gathered before
                ' that row.
                Newvlan.VlaNId = CInt(tmp.Value)
                LR.Add(Newvlan)
            Next
            Return LR
        Catch ex As Exception
            Return LR
        Finally
            Resultsa = Nothing
            LR = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets one interface's access VLAN with a single SET. The OID is the membership column plus
    ''' "." and the ifIndex, so IfIndex 10101 with VLAN 20 writes the integer 20 to
    ''' "1.3.6.1.4.1.9.9.68.1.2.2.1.2.10101".
    ''' </summary>
    Function setCiscoAccessVlan(ByVal NetworkAgentID As String, ByVal ip As String, ByVal Cred As FGGeneral.DeviceCredential, ByVal Timeout As Integer, IfIndex As Integer, VLAN As Integer)
        Dim L As New List(Of FGGeneral.SNMP_Data_Value)
        Dim GTT As FGGeneral.SNMP_Data_Value
        Try
            GTT = New FGGeneral.SNMP_Data_Value(String.Concat("1.3.6.1.4.1.9.9.68.1.2.2.1.2", ".", IfIndex), FGGeneral.SNMP_DataType.int, VLAN)
            L.Add(GTT)
            ' Passes on whatever mgr returns for the SET, as Object since the function declares no
            ' type. Any exception becomes Nothing.
            Return mgr.NetworkAgent_SNMPSet(NetworkAgentID, ip, L, Cred, Timeout)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one record per base port from column 1, then fills interface index, circuit and
    ''' discard counters from columns 2 to 5 by the port number in the last arc. Every record
    ''' carries VlanID.
    ''' </summary>
    Function WalkToBaseTable(ByVal Walkdata As List(Of FGGeneral.SNMP_Walk_Data), Optional ByVal VlanID As Integer = 1) As List(Of FGGeneral.SNMP_Base_PortTable)

        Dim returndata As New List(Of FGGeneral.SNMP_Base_PortTable)

        Try
            If IsNothing(Walkdata) = False Then
                For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata

                    If tmp.OID.StartsWith(".") Then
                        tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                    End If
                    Dim NTM As String() = Split(tmp.OID, ".")
                    Dim CheckInterface As Long
                    Select Case True


                        ' Only column 1 creates records, and it stores the port number from the
                        ' value, so it must appear in the walk before the other columns.
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.1.4.1.1.")
                            Dim newUser As New FGGeneral.SNMP_Base_PortTable
                            newUser.VlanID = VlanID
                            newUser.BasePort = tmp.Value
                            returndata.Add(newUser)

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.1.4.1.2.")

                            ' The last arc is the port number, for example
                            ' "1.3.6.1.2.1.17.1.4.1.2.5" updates port 5. If no record for that
                            ' port exists, Find returns Nothing, the assignment throws, and the
                            ' whole table becomes Nothing.
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim CHeckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.BasePort = CheckInterface).BaseIfPortIndex = tmp.Value


                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.1.4.1.3.")

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim CHeckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            ' The circuit is stored as the value's text rather than raw bytes.
                            returndata.Find(Function(Entry) Entry.BasePort = CheckInterface).BasePortCircuit = tmp.Value.ToString
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.1.4.1.4.")


                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim CHeckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.BasePort = CheckInterface).BasePortDelayExceededDiscards = tmp.Value
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.1.4.1.5.")


                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim CHeckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.BasePort = CheckInterface).BasePortMtuExceededDiscards = tmp.Value

                    End Select
                Next
                Return returndata
            Else

                Return returndata
            End If

        Catch ex As Exception

            ' A parse failure discards every row built so far, unlike WalkToSTPortTable, which
            ' keeps them.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds one record per spanning-tree port from column 1 and fills priority, state, enable
    ''' flag, costs, designated bridge data and transition counts from columns 2 to 11. Records are
    ''' looked up by the port number in the last arc.
    ''' </summary>
    Function WalkToSTPortTable(ByVal Walkdata As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.SNMP_STP_PortTable)

        Dim returndata As New List(Of FGGeneral.SNMP_STP_PortTable)

        Try
            If IsNothing(Walkdata) = False Then
                For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata

                    If tmp.OID.StartsWith(".") Then
                        tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                    End If
                    Dim NTM As String() = Split(tmp.OID, ".")
                    Dim CheckInterface As Long
                    Select Case True


                        ' The trailing dot keeps column 1 from also matching columns 10 and 11.
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.1.")

                            Dim NewUser = New FGGeneral.SNMP_STP_PortTable
                            ' The port number is read from the value and must equal the last arc
                            ' of later columns for the lookups to succeed.
                            NewUser.Port = CInt(tmp.Value.ToString)
                            returndata.Add(NewUser)


                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.2.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortPriority = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.3.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            Dim tmpData = returndata.Find(Function(Entry) Entry.Port = CheckInterface)

                            ' Codes 1 to 6 map to StpPortState values, and any other code leaves
                            ' the default.
                            Select Case CInt(tmp.Value)
                                Case 1
                                    tmpData.PortState = FGGeneral.StpPortState.Disabled_disabled
                                Case 2
                                    tmpData.PortState = FGGeneral.StpPortState.Blocking_blocking
                                Case 3
                                    tmpData.PortState = FGGeneral.StpPortState.Listening_Listeing
                                Case 4
                                    tmpData.PortState = FGGeneral.StpPortState.Learning_Learing
                                Case 5
                                    tmpData.PortState = FGGeneral.StpPortState.Forwarding_forwarding
                                Case 6
                                    tmpData.PortState = FGGeneral.StpPortState.Broken_broken
                            End Select
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.4.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            Dim tmpData = returndata.Find(Function(Entry) Entry.Port = CheckInterface)

                            ' Only codes 1 and 2 are mapped, so any other code leaves PortEnable
                            ' at its default.
                            Select Case CInt(tmp.Value)
                                Case 1
                                    tmpData.PortEnable = FGGeneral.StpPortEnable.Enabled_Enabled
                                Case 2
                                    tmpData.PortEnable = FGGeneral.StpPortEnable.Disabled_Disabled
                            End Select
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.5.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortPathCost = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.6.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            ' The designated root is raw octets turned into text by
                            ' SNMPOctetToMAC, not read from the value string; columns 8 and 9 are
                            ' converted the same way.
                            Dim tmpData As String = FGGeneral.mdSyslogFunctions.SNMPOctetToMAC(tmp.Raw)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortDesignatedRoot = tmpData

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.7.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortDesignatedCost = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.8.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            Dim tmpData As String = FGGeneral.mdSyslogFunctions.SNMPOctetToMAC(tmp.Raw)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortDesignatedBridge = tmpData
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.9.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            Dim tmpData As String = FGGeneral.mdSyslogFunctions.SNMPOctetToMAC(tmp.Raw)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortDesignatedPort = tmpData
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.10.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortForwardTransitions = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.15.1.11.")

                            CheckInterface = NTM((NTM.Length) - 1)

                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)
                            returndata.Find(Function(Entry) Entry.Port = CheckInterface).PortPathCost32 = CInt(tmp.Value)

                    End Select
                Next

                Return returndata
            Else
                Return returndata
            End If
        Catch ex As Exception
            ' Returns the rows built before the failure, so a caller cannot tell a partial table
            ' from a complete one.
            Return returndata
        End Try
    End Function
    ''' <summary>
    ''' Fills one SNMP_Dot1dSTP from the scalar objects under the spanning-tree group, one field per
    ''' prefix. Rows that match no prefix, including the whole port table, are skipped.
    ''' </summary>
    Function WalkToSTP(ByVal Walkdata As List(Of FGGeneral.SNMP_Walk_Data)) As FGGeneral.SNMP_Dot1dSTP
        Dim ReturnDdata As New FGGeneral.SNMP_Dot1dSTP
        Try
            If IsNothing(Walkdata) = False Then
                For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata

                    If tmp.OID.StartsWith(".") Then
                        tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                    End If
                    Dim NTM As String() = Split(tmp.OID, ".")
                    Select Case True
                        ' Every prefix ends in a dot, so "17.2.1." cannot match "17.2.10." to
                        ' "17.2.15.". The ordering of these cases therefore has no effect.
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.1.")
                            ' Codes 1 to 3 map to StpProtocolSpecification values, and other codes
                            ' leave the field at its default.
                            Select Case CInt(tmp.Value)
                                Case 1
                                    ReturnDdata.ProtocolSpecification = FGGeneral.StpProtocolSpecification.ibm_unknown
                                Case 2
                                    ReturnDdata.ProtocolSpecification = FGGeneral.StpProtocolSpecification.decLb100_unknown
                                Case 3
                                    ReturnDdata.ProtocolSpecification = FGGeneral.StpProtocolSpecification.iee8021d_dot1d
                            End Select

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.2.")

                            ReturnDdata.STPPriority = CInt(tmp.Value)

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.3.")

                            ' Read as Long, unlike the neighbouring Integer fields.
                            ReturnDdata.TimeSinceTopologyChange = CLng(tmp.Value)

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.4.")

                            ReturnDdata.TopChanges = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.5.")

                            ' The designated root is built from raw bytes with SNMPOctetToMAC.
                            Dim Tmp_Designated As String = FGGeneral.mdSyslogFunctions.SNMPOctetToMAC(tmp.Raw)
                            ReturnDdata.DesignatedRoot = Tmp_Designated

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.6.")

                            ReturnDdata.RootCost = CInt(tmp.Value)

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.7.")

                            ReturnDdata.RootPort = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.8.")

                            ReturnDdata.MaxAge = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.9.")

                            ReturnDdata.HelloTime = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.10.")

                            ReturnDdata.HoldTime = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.11.")

                            ReturnDdata.ForwardDely = CInt(tmp.Value)

                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.12.")

                            ReturnDdata.BridgeMaxAge = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.13.")

                            ReturnDdata.BridgeHelloTime = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.2.1.17.2.14.")

                            ReturnDdata.BridgeForwardDelay = CInt(tmp.Value)
                    End Select
                Next
                Return ReturnDdata
            Else
                ' A Nothing walk returns Nothing here, while the table parsers return an empty
                ' list.
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds LLDP remote records keyed by the pair of last two OID arcs, local port number and
    ''' remote index. Column 4 creates each record, and columns 5 to 10 fill chassis ID, port
    ''' subtype, port ID, port description, system name and system description.
    ''' </summary>
    Function WalkToLLDP(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.SNMP_lldpRemTable)
        Dim ReturnData As New List(Of FGGeneral.SNMP_lldpRemTable)
        Try
            ' WalkData must not be Nothing: For Each would throw and the Catch would return
            ' Nothing.
            For Each tmp As FGGeneral.SNMP_Walk_Data In WalkData
                If tmp.OID.StartsWith(".") Then
                    tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                End If
                Dim NTM As String() = Split(tmp.OID, ".")

                Select Case True
                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.4.")

                        Dim User As New FGGeneral.SNMP_lldpRemTable
                        ' The chassis subtype stored here later decides how column 5 is decoded,
                        ' so column 4 must precede column 5 in the walk.
                        User.lldpRemChassisIdSubtype = tmp.Value
                        ' For example "1.0.8802.1.1.2.1.4.1.1.4.0.7.3" gives local port 7 and
                        ' remote index 3; the arc before them is not stored.
                        User.lldpRemLocalPortNum = CInt(NTM(NTM.Length - 2))
                        User.lldpRemIndex = CInt(NTM(NTM.Length - 1))
                        ReturnData.Add(User)

                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.5.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))
                        ' Matches on both parts of the key, since one local port can have several
                        ' remote entries. A row for an unknown key is skipped, not treated as an
                        ' error.
                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                                ' A macAddress subtype is decoded from raw bytes. Every other
                                ' subtype is treated as Base64 text and decoded as UTF-8.
                                Select Case LocalSTPTable.lldpRemChassisIdSubtype
                                    Case FGGeneral.LldpChassisIdSubtype.macAddress
                                        LocalSTPTable.lldpRemChassisId = FGGeneral.mdSyslogFunctions.ByteToMacAddress(tmp.Raw)
                                    Case Else
                                        Dim S As New System.Text.UTF8Encoding
                                        ' A value that is not valid Base64 makes FromBase64String
                                        ' throw FormatException, and the whole LLDP result becomes
                                        ' Nothing.
                                        LocalSTPTable.lldpRemChassisId = S.GetString(System.Convert.FromBase64String(tmp.Value))

                                End Select

                            Else
                                LocalSTPTable.lldpRemChassisId = ""
                            End If
                        End If

                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.6.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))
                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            LocalSTPTable.lldpRemPortIdSubtype = tmp.Value
                        End If
                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.7.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))
                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                                LocalSTPTable.lldpRemPortId = tmp.Value
                            Else
                                LocalSTPTable.lldpRemPortId = ""
                            End If

                        End If
                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.8.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))
                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                                ' Descriptions and names are trimmed of surrounding spaces; an
                                ' empty value stores an empty string.
                                LocalSTPTable.lldpRemPortDesc = Trim(tmp.Value)
                            Else
                                LocalSTPTable.lldpRemPortDesc = ""
                            End If

                        End If
                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.9.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))

                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                                LocalSTPTable.lldpRemSysName = Trim(tmp.Value)
                            Else
                                LocalSTPTable.lldpRemSysName = ""
                            End If

                        End If


                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.10.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))
                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                                LocalSTPTable.lldpRemSysdesc = Trim(tmp.Value)
                            Else
                                LocalSTPTable.lldpRemSysdesc = ""
                            End If

                        End If
                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.11.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))
                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                            End If
                        End If
                    Case tmp.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.12.")

                        Dim ChecklldpLocalPortNum As Long
                        Dim ChecklldpIndex As Long
                        ChecklldpIndex = CLng(NTM(NTM.Length - 1))
                        ChecklldpLocalPortNum = CLng(NTM(NTM.Length - 2))
                        Dim LocalSTPTable As FGGeneral.SNMP_lldpRemTable = ReturnData.Find(Function(Entry) Entry.lldpRemIndex = ChecklldpIndex And Entry.lldpRemLocalPortNum = ChecklldpLocalPortNum)
                        If IsNothing(LocalSTPTable) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                            End If
                        End If
                End Select
            Next
            Return ReturnData
        Catch ex As Exception
            ' Any failure not caught per row returns Nothing and discards every remote entry
            ' already parsed.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds interface records from the 22 columns of the interface table. Column 1 creates each
    ''' record, and the other columns find it by the index in the last arc. Each column from 4 on
    ''' has its own Try that raises ReturnError and keeps going.
    ''' </summary>
    Function WalkToInterface(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.SNMP_IfIndexOperationalStatus)
        Dim ReturnDdata As New List(Of FGGeneral.SNMP_IfIndexOperationalStatus)
        Try
            For Each tmp As FGGeneral.SNMP_Walk_Data In WalkData
                If tmp.OID.StartsWith(".") Then
                    ' Removes one leading dot so the dotless prefixes below can match.
                    tmp.OID = tmp.OID.Remove(0, 1)
                End If
                Dim NTM As String() = Split(tmp.OID, ".")
                Dim CheckInterface As Long
                Select Case True

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.1.")

                        Dim NewOds As New FGGeneral.SNMP_IfIndexOperationalStatus


                        ' The index comes from the value and must equal the last arc of later
                        ' columns, or those columns are skipped silently.
                        NewOds.NodeIndex = CLng(tmp.Value)
                        ReturnDdata.Add(NewOds)
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.2.")

                        ' Columns 2 and 3 have no inner Try. A failure there reaches the outer
                        ' Catch and returns Nothing for the whole table.
                        CheckInterface = NTM((NTM.Length) - 1)
                        Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                        If IsNothing(TMPObject) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                                Dim Encode As New System.Text.UTF8Encoding
                                TMPObject.NodeDescr = tmp.Value.ToString
                            Else
                                TMPObject.NodeDescr = ""
                            End If
                        End If
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.3.")

                        CheckInterface = NTM((NTM.Length) - 1)
                        Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                        If IsNothing(TMPObject) = False Then

                            TMPObject.NodeType = CInt(tmp.Value)

                        End If

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.4.")
                        ' From here on a bad value drops only that cell. The error is reported
                        ' through ReturnError and parsing continues with the next row.
                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeMTU = CInt(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - MTU ", ex.Message)
                        End Try

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.5.")
                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeSpeed = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - ifSpeed", ex.Message)
                        End Try


                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.6.")
                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                If String.IsNullOrEmpty(tmp.Value) = False Then
                                    Dim RetMac As String = ""
                                    ' The physical address is built from the raw bytes, not the
                                    ' value text.
                                    RetMac = FGGeneral.mdSyslogFunctions.ByteToMacAddress(tmp.Raw)
                                    TMPObject.NodePhysAddress = RetMac
                                Else
                                    TMPObject.NodePhysAddress = ""
                                End If
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - NodePhysAddress ", ex.Message)
                        End Try

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.7.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then

                                TMPObject.NodeAdminStatus = CInt(tmp.Value)

                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - AdminStatus ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.8.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then

                                TMPObject.NodeOperStatus = CInt(tmp.Value)

                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - OperStatus ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.9.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                ' The value is converted to Long and then to its decimal text, so
                                ' a non-numeric value raises ReturnError instead of being stored
                                ' as text.
                                TMPObject.NodeLastChange = CType(CLng(tmp.Value), String)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - NodeLastChange ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.10.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfInOctets = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfinOctets ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.11.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfInUcastPkts = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfInUcastPkts ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.12.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfInNUcastPkts = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfInNUcastPkts ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.13.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfInDiscards = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfinDiscards ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.14.")

                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfInErrors = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfInErrors ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.15.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfInUnknownProtos = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfInUnknownErrors ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.16.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfOutOctets = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfOutOctets ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.17.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfOutUcastPkts = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfOutUcastPkts ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.18.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfOutNUcastPkts = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfOutNUcastPkts ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.19.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfOutDiscards = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfOutDiscards ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.20.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfOutErrors = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfOutErrors ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.21.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfOutQlen = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - IfOutQlen ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.22.")
                        Try
                            NTM = Split(tmp.OID, ".")
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_IfIndexOperationalStatus = ReturnDdata.Find(Function(Entry) Entry.NodeIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.NodeIfSpecific = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - NodeIfSpecific ", ex.Message)
                        End Try
                End Select
            Next
            ' Rows whose index has no record are skipped silently, so the result can hold fewer
            ' filled fields than the walk returned.
            Return ReturnDdata
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same creation-then-fill scheme as WalkToInterface for the first nine columns, building
    ''' SNMP_Interface records. It does not strip a leading dot, so OIDs that start with "." match
    ''' no case and the list comes back empty.
    ''' </summary>
    Function WalkTo_Interface(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.SNMP_Interface)
        Dim ReturnDdata As New List(Of FGGeneral.SNMP_Interface)
        Try
            For Each tmp As FGGeneral.SNMP_Walk_Data In WalkData
                Dim NTM As String() = Split(tmp.OID, ".")
                Dim CheckInterface As Long
                Select Case True

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.1.")

                        Dim NewOds As New FGGeneral.SNMP_Interface
                        ' IfIndex is taken from the value and is the key later columns search
                        ' with.
                        NewOds.IfIndex = tmp.Value
                        ReturnDdata.Add(NewOds)
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.2.")

                        CheckInterface = NTM((NTM.Length) - 1)
                        Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                        If IsNothing(TMPObject) = False Then
                            If String.IsNullOrEmpty(tmp.Value) = False Then
                                Dim Encode As New System.Text.UTF8Encoding
                                TMPObject.IfDescr = tmp.Value.ToString
                            Else
                                TMPObject.IfDescr = ""
                            End If
                        End If
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.3.")


                        CheckInterface = NTM((NTM.Length) - 1)
                        Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                        If IsNothing(TMPObject) = False Then

                            TMPObject.IfType = CInt(tmp.Value)

                        End If

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.4.")
                        Try


                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.IfMTU = CInt(tmp.Value)
                            End If
                        Catch ex As Exception
                            ' The ReturnError labels reuse the text "WalkToInterface", so handlers
                            ' cannot tell which of the two interface parsers raised them.
                            RaiseEvent ReturnError("Error in WalkToInterface - MTU ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.5.")
                        Try

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.IfSpeed = CLng(tmp.Value)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - ifSpeed", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.6.")
                        Try
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                If String.IsNullOrEmpty(tmp.Value) = False Then
                                    Dim RetMac As String = ""
                                    RetMac = FGGeneral.mdSyslogFunctions.ByteToMacAddress(tmp.Raw)
                                    TMPObject.IfPhysAddress = RetMac
                                Else
                                    TMPObject.IfPhysAddress = ""
                                End If
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - NodePhysAddress ", ex.Message)
                        End Try

                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.7.")

                        Try
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then

                                TMPObject.IfAdminStatus = CInt(tmp.Value)

                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - AdminStatus ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.8.")

                        Try
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then

                                TMPObject.IfOperStatus = CInt(tmp.Value)

                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - OperStatus ", ex.Message)
                        End Try
                    Case tmp.OID.StartsWith("1.3.6.1.2.1.2.2.1.9.")

                        Try
                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim TMPObject As FGGeneral.SNMP_Interface = ReturnDdata.Find(Function(Entry) Entry.IfIndex = CheckInterface)
                            If IsNothing(TMPObject) = False Then
                                TMPObject.IfLastChange = CType(CLng(tmp.Value), String)
                            End If
                        Catch ex As Exception
                            RaiseEvent ReturnError("Error in WalkToInterface - NodeLastChange ", ex.Message)
                        End Try

                End Select
            Next
            Return ReturnDdata
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Creates one record per column-6 row, storing its value as PeerLocalAddr. No other field is
    ''' set, and the result carries no index to tie records back to their rows.
    ''' </summary>
    Function WalkToIPSEC_PeerTable(ByVal Walkdata As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.IPSEC_PeerTable)
        Dim returnDdata As New List(Of FGGeneral.IPSEC_PeerTable)
        Try
            If IsNothing(Walkdata) = False Then
                For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata

                    If tmp.OID.StartsWith(".") Then
                        tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                    End If
                    Dim NTM As String() = Split(tmp.OID, ".")
                    Dim CheckInterface As Long
                    Select Case True


                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.2.1.6.")
                            Dim newUser As New FGGeneral.IPSEC_PeerTable
                            newUser.PeerLocalAddr = tmp.Value.ToString
                            returnDdata.Add(newUser)

                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.2.1.7.")

                            CheckInterface = NTM((NTM.Length) - 1)
                            Dim CheckInterfaceNode As Long = NTM((NTM.Length) - 2)


                    End Select
                Next
                Return returnDdata
            Else

                Return returnDdata
            End If

        Catch ex As Exception

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds phase-two tunnel records from column 2 and fills algorithm codes and octet counters
    ''' from columns 17, 19, 22, 24, 27 and 40. Lookups use the tunnel index in the last arc.
    ''' </summary>
    Function WalkToPhaseTwo_TunnelTable(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.secTunnelEntryPhaseTwo)
        Dim returnDdata As New List(Of FGGeneral.secTunnelEntryPhaseTwo)
        Try
            If IsNothing(WalkData) = False Then
                For Each tmp As FGGeneral.SNMP_Walk_Data In WalkData


                    If tmp.OID.StartsWith(".") Then
                        tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                    End If
                    Dim NTM As String() = Split(tmp.OID, ".")
                    Select Case True


                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.3.2.1.2.")


                            Dim newUser As New FGGeneral.secTunnelEntryPhaseTwo
                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            ' Index is stored as text. Later lookups compare it with a Long
                            ' through implicit conversion, so "7" matches 7.
                            newUser.Index = CStr(CheckTunnelIndex)

                            returnDdata.Add(newUser)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.3.2.1.17.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)

                            ' The prefixes end in a dot, so the non-numeric order of these cases
                            ' has no effect. A column for an unknown index throws, and because the
                            ' Catch has no Return the method yields Nothing.
                            returnDdata.Find(Function(Entry) Entry.Index = CheckTunnelIndex).InSaEncryptAlgorithm = tmp.Value
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.3.2.1.40.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)

                            returnDdata.Find(Function(Entry) Entry.Index = CheckTunnelIndex).HcOutOctets = tmp.Value
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.3.2.1.27.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)

                            returnDdata.Find(Function(Entry) Entry.Index = CheckTunnelIndex).HcInOctets = tmp.Value
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.3.2.1.22.")


                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)

                            returnDdata.Find(Function(Entry) Entry.Index = CheckTunnelIndex).OutSaEncryptAlgorithm = tmp.Value
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.3.2.1.19.")


                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)

                            returnDdata.Find(Function(Entry) Entry.Index = CheckTunnelIndex).InSaEspAuthAlgorithm = tmp.Value

                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.3.2.1.24.")


                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)

                            returnDdata.Find(Function(Entry) Entry.Index = CheckTunnelIndex).OutSaEspAuthAlgorithm = tmp.Value




                    End Select
                Next
                Return returnDdata
            Else
                Return returnDdata
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds one IPsec tunnel record per index from column 2 and fills columns 3 to 35 by the
    ''' index in the last arc. Any column for an unknown index aborts parsing and returns Nothing.
    ''' </summary>
    Function WalkToIPSEC_TunnelTable(ByVal Walkdata As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of FGGeneral.IPSEC_Tunnel)

        Dim returnDdata As New List(Of FGGeneral.IPSEC_Tunnel)

        Try
            If IsNothing(Walkdata) = False Then
                For Each tmp As FGGeneral.SNMP_Walk_Data In Walkdata

                    If tmp.OID.StartsWith(".") Then
                        tmp.OID = Microsoft.VisualBasic.Right(tmp.OID, tmp.OID.Length - 1)
                    End If
                    Dim NTM As String() = Split(tmp.OID, ".")

                    Select Case True

                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.2.")

                            Dim newUser As New FGGeneral.IPSEC_Tunnel
                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            newUser.TunnelIndex = CheckTunnelIndex
                            ' Column 2 both creates the record and stores the local type, so it
                            ' must precede every other column in the walk.
                            newUser.TunLocalType = CInt(tmp.Value)
                            returnDdata.Add(newUser)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.3.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunLocalValue = tmp.Value.ToString
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.4.")
                            ' Get a RAW data
                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            ' Addresses are built from raw bytes by SNMPDataRawToIPAddress; the
                            ' value text is not used.
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunLocalAddr = SNMPDataRawToIPAddress(tmp.Raw)

                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.5.")
                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunLocalName = tmp.Value.ToString
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.6.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunRemoteType = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.7.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunRemoteValue = tmp.Value.ToString
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.8.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunRemoteAddr = SNMPDataRawToIPAddress(tmp.Raw)

                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.9.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunRemoteName = CType(tmp.Value, String)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.10.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunNegoMode = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.11.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunDiffHellmanGrp = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.12.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunEncryptAlgo = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.13.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunHashAlgo = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.14.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunAuthMethod = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.15.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunLifeTime = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.16.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunActiveTime = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.17.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunSaRefreshThreshold = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.18.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunTotalRefreshes = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.19.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInOctets = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.20.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInPkts = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.21.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInDropPkts = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.22.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInNotiFys = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.23.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInP2Exchg = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.24.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInP2ExchgInvalids = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.25.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInP2ExchgRejects = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.26.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunInP2SaDelRequests = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.27.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutOctets = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.28.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutPkts = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.29.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutDropPkts = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.30.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutNotiFys = CLng(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.31.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutP2Exchg = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.32.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutP2ExchgInvalids = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.33.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutP2ExchgRejects = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.34.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunOutP2SaDelRequests = CInt(tmp.Value)
                        Case tmp.OID.StartsWith("1.3.6.1.4.1.9.9.171.1.2.3.1.35.")

                            Dim CheckTunnelIndex As Long = NTM((NTM.Length) - 1)
                            ' TunStatus is the code that getSNMP_IPSEC_ikePeerTable prints as
                            ' "Down" for 0 and "Up" for 1.
                            returnDdata.Find(Function(Entry) Entry.TunnelIndex = CheckTunnelIndex).TunStatus = CInt(tmp.Value)
                    End Select
                Next
                Return returnDdata
            Else
                Return returnDdata
            End If

        Catch ex As Exception
            ' Discards all parsed tunnels on any failure.
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Always returns Nothing and ignores InterfaceId.
    ''' </summary>
    Function SNMPgetInterfaceHighSpeed(ByVal InterfaceId As Long) As FGGeneral.SNMP_Data
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps hash codes 1 to 3 to names. Every other code, including 0, returns "None", so "None"
    ''' does not tell an explicit 1 from an unknown code; getSNMP_IPSEC_ikePeerTable instead prints
    ''' unknown codes as numbers.
    ''' </summary>
    Function INTToIkeHashAlgo(ByVal HashAlgo As Integer) As String

        Select Case HashAlgo

            Case 1
                Return "None"
            Case 2
                Return "MD5"
            Case 3
                Return "SHA"
            Case Else
                Return "None"

        End Select

    End Function


End Module
