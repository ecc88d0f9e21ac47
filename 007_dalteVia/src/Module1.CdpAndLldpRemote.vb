' Walks two SNMP neighbour tables on a device through a network agent, one for CDP cache entries
' and one for LLDP remote entries, and turns the flat walk results into lists of row objects. Each
' function gets a flat list of OID/value pairs from mgr.NetworkAgent_SNMPWalk using GetBulk. It
' strips any leading dot from each OID and splits it into components. A Select Case True on the
' column prefix then sends each value to the right field. Some columns create row objects. Later
' columns find those rows again by the index components at the end of the OID, so they depend on
' the walk returning columns in ascending order.
Imports FGGeneral
Imports LanroZo
Imports NSWMI
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.Core.Connections
Imports System.DirectoryServices
Imports System.DirectoryServices.Protocols
Imports System.Web
Imports Newtonsoft.Json
Partial Module Module1

#Region "CDP LLDP"
    ''' <summary>
    ''' Returns CDP cache rows built from a single bulk walk. On any exception it returns the rows
    ''' collected up to that point, so callers may get a partial list but never Nothing from this
    ''' function. If the walk returns Nothing, the For Each throws and the catch returns the empty
    ''' list.
    ''' </summary>
    Public Function NetworkAgent_getCiscoCDPCacheTable(NetworkAgentid As String, ip As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of SNMP_CiscoCDPCacheEntry)
        Dim walkedOID As New List(Of SNMP_Walk_Data)
        Dim result As New List(Of SNMP_CiscoCDPCacheEntry)

        Try
            ' Every entry in the returned list is expected to sit under this subtree. Entries
            ' whose OID matches none of the column prefixes below fall through the Select Case and
            ' are ignored.
            walkedOID = mgr.NetworkAgent_SNMPWalk(NetworkAgentid, ip, "1.3.6.1.4.1.9.9.23.1.2.1.1", Cred, Timeout, SNMPWalkMethod.GetBulk)
            For Each entry As SNMP_Walk_Data In walkedOID
                Dim indexes As String()
                Dim subIndex As Integer
                Dim ifIndex As Integer
                Dim addressType As Integer

                ' Walk results may carry a leading dot. Removing it makes the StartsWith tests
                ' below, which have no leading dot, match; for example
                ' ".1.3.6.1.4.1.9.9.23.1.2.1.1.6.10.2" becomes
                ' "1.3.6.1.4.1.9.9.23.1.2.1.1.6.10.2".
                If entry.OID.StartsWith(".") Then
                    entry.OID = Right(entry.OID, entry.OID.Length - 1)
                End If
                indexes = Split(entry.OID, ".")
                ' For the example OID ending in ".6.10.2", subIndex is 2 and ifIndex is 10. CInt
                ' throws on a non-numeric component, which ends the loop through the catch.
                subIndex = CInt(indexes(indexes.Length - 1))
                ' The second-to-last component is the interface index of the row.
                ifIndex = CInt(indexes(indexes.Length - 2))

                ' Select Case True runs only the first Case whose test is true. The trailing dot
                ' on each prefix keeps column 1 ("...1.1.1.") from also matching columns 10 to 19
                ' ("...1.1.10." and so on), because the character after "1.1.1" there is a digit,
                ' not a dot.
                Select Case True
                    ' Column 1 adds a new row whose device index is the last OID component and
                    ' whose interface index comes from the value itself. This row never gets Index
                    ' set, so the column 4 to 24 lookups do not target it by Index.
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.1.")
                        Dim ccEntry As New SNMP_CiscoCDPCacheEntry
                        ccEntry.cdpCacheDeviceIndex = subIndex
                        ccEntry.cdpCacheIfIndex = entry.Value
                        result.Add(ccEntry)
                    ' Column 2 also adds its own new row, with the fields filled the other way
                    ' round from column 1: interface index from the OID and device index from the
                    ' value.
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.2.")
                        Dim ccEntry As New SNMP_CiscoCDPCacheEntry
                        ccEntry.cdpCacheIfIndex = subIndex
                        ccEntry.cdpCacheDeviceIndex = entry.Value.ToString
                        result.Add(ccEntry)
                    ' Column 3 creates the rows that later columns fill in. For "...1.1.3.10.2" it
                    ' sets Index and cdpCacheDeviceIndex to 2 and cdpCacheIfIndex to 10, and it
                    ' stores the address type that column 4 reads to choose a decoding.
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.3.")
                        Dim ccEntry As New SNMP_CiscoCDPCacheEntry
                        ccEntry.Index = CInt(indexes(indexes.Length - 1))
                        ccEntry.cdpCacheIfIndex = CInt(indexes(indexes.Length - 2))
                        ccEntry.cdpCacheDeviceIndex = CInt(indexes(indexes.Length - 1))
                        ccEntry.cdpCacheAddressType = entry.Value
                        result.Add(ccEntry)
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.4.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        ' Later columns find their row by Index, and only column 3 sets Index. The
                        ' walk returns columns in ascending order, so column 3 rows exist before
                        ' columns 4 to 24 arrive. Find returns the row whose Index and interface
                        ' index equal the last and second-to-last OID components. If no row
                        ' matches, the assignment throws and the catch returns the rows built so far.
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ' An address type of 1 means the raw bytes are turned into dotted IPv4
                        ' text by SNMPDataRawToIPAddress. Any other type keeps the value's string
                        ' form unchanged. The type must already be set by column 3, which the
                        ' ascending walk order guarantees.
                        If ccEntry.cdpCacheAddressType = 1 Then ' ipv4
                            ccEntry.cdpCacheAddress = SNMPDataRawToIPAddress(entry.Raw)
                        Else
                            ccEntry.cdpCacheAddress = entry.Value.ToString
                        End If

                    ' Columns 5 to 24 all repeat the same lookup by Index and interface index and
                    ' then set one field. String columns use Value.ToString, and numeric columns
                    ' assign Value directly and rely on implicit conversion to the field's type.
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.5.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheVersion = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.6.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheDeviceId = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.7.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheDevicePort = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.8.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCachePlatform = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.9.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheCapabilities = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.10.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheVTPMgmtDomain = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.11.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ' If Value cannot be converted to this field's type, the assignment
                        ' throws. The catch then returns the rows built so far, leaving this and
                        ' all later columns unset.
                        ccEntry.cdpCacheNativeVLAN = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.12.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheDuplex = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.13.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheApplianceID = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.14.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheVlanID = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.15.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCachePowerConsumption = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.16.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheMTU = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.17.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheSysName = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.18.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheSysObjectID = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.19.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCachePrimaryMgmtAddrType = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.20.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCachePrimaryMgmtAddr = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.21.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCachePrimaryMgmtAddrType = entry.Value
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.22.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCacheSecondaryMgmtAddr = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.23.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ccEntry.cdpCachePhysLocation = entry.Value.ToString
                    Case entry.OID.StartsWith("1.3.6.1.4.1.9.9.23.1.2.1.1.24.")
                        Dim iccIndex = CLng(indexes(indexes.Length - 1))
                        Dim ccEntry As SNMP_CiscoCDPCacheEntry = result.Find(Function(s) s.Index = iccIndex AndAlso s.cdpCacheIfIndex = ifIndex)
                        ' This is the last column handled. Anything beyond column 24 under the
                        ' subtree matches no Case and is skipped.
                        ccEntry.cdpCacheLastChange = entry.Value
                End Select

            Next
            ' The returned list holds the rows added by columns 1, 2 and 3 in walk order, with the
            ' column 3 rows enriched by the later columns.
            Return result
        Catch ex As Exception

            ' The exception is swallowed and the partially filled list is returned. This is the
            ' only signal of failure the caller gets.
            Return result
        Finally
            ' Return has already captured the list reference before Finally runs. Setting the
            ' locals to Nothing here does not affect what the caller receives.
            walkedOID = Nothing
            result = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Returns LLDP remote rows keyed by local port number and remote index. Unlike the CDP
    ''' function, it returns Nothing both when the walk yields Nothing and when any exception
    ''' occurs. Callers must therefore tell Nothing apart from an empty list.
    ''' </summary>
    Public Function NetworkAgent_getLLDPRemote(NetworkAgentID As String, ip As String, Cred As FGGeneral.DeviceCredential, Timeout As Integer) As List(Of FGGeneral.SNMP_lldpRemTable)
        Dim walkedOID As New List(Of SNMP_Walk_Data)
        Dim result As New List(Of FGGeneral.SNMP_lldpRemTable)
        Try
            ' Uses the same agent walk and GetBulk method as the CDP function. Rows only come into
            ' being from column 4, so every other column depends on that column arriving first.
            walkedOID = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ip, "1.0.8802.1.1.2.1.4.1", Cred, Timeout, SNMPWalkMethod.GetBulk)
            ' A Nothing walk result is reported as Nothing rather than as an empty list.
            If Not IsNothing(walkedOID) Then
                For Each entry As SNMP_Walk_Data In walkedOID
                    Dim indexes() As String
                    Dim remLocalPortNum, remLldpRemIndex, lldpRemChassisIdSubtype, lldpRemPortIdSubtype As Long
                    If entry.OID.StartsWith(".") Then
                        entry.OID = Right(entry.OID, entry.OID.Length - 1)
                    End If
                    ' Only the last two components are used as the row key. Any component before
                    ' them is ignored, so two entries differing only there resolve to the same
                    ' row.
                    indexes = Split(entry.OID, ".")
                    Select Case True
                        ' Column 4 creates one row per neighbour. For
                        ' "1.0.8802.1.1.2.1.4.1.1.4.0.3.1" the local port number is 3 and the
                        ' remote index is 1, and the value is stored as the chassis ID subtype
                        ' that column 5 reads.
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.4.")
                            Dim re1 As New SNMP_lldpRemTable
                            re1.lldpRemChassisIdSubtype = CType(entry.Value, LldpChassisIdSubtype)
                            re1.lldpRemLocalPortNum = indexes(indexes.Length - 2)
                            re1.lldpRemIndex = indexes(indexes.Length - 1)
                            result.Add(re1)
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.5.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            ' Later columns look up rows by comparing the last OID component with
                            ' lldpRemIndex and the second-to-last with lldpRemLocalPortNum. If
                            ' no row matches, the column value is dropped silently.
                            Dim re5 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re5) Then
                                If Not String.IsNullOrEmpty(entry.Value) Then
                                    ' The subtype set by column 4 decides how column 5's value is
                                    ' turned into text. For example, a row whose subtype is
                                    ' macAddress gets its chassis ID from the raw bytes rather
                                    ' than from the string value.
                                    Select Case re5.lldpRemChassisIdSubtype

                                        Case LldpChassisIdSubtype.macAddress
                                            ' The raw bytes are used here because the value's
                                            ' string form does not carry the MAC as readable text.
                                            ' ByteToMacAddress formats them.
                                            re5.lldpRemChassisId = mdSyslogFunctions.ByteToMacAddress(entry.Raw)
                                        Case LldpChassisIdSubtype.interfaceName
                                            re5.lldpRemChassisId = entry.Value.ToString
                                        Case LldpChassisIdSubtype.local
                                            re5.lldpRemChassisId = entry.Value.ToString
                                        Case LldpChassisIdSubtype.networkAddress
                                            re5.lldpRemChassisId = entry.Value.ToString
                                        ' Any other subtype, including one never set, treats the
                                        ' value as Base64 and decodes it as UTF-8. A value that is
                                        ' not valid Base64 makes FromBase64String throw a
                                        ' FormatException, and the whole function then returns
                                        ' Nothing.
                                        Case Else
                                            Dim en As New System.Text.UTF8Encoding
                                            re5.lldpRemChassisId = en.GetString(Convert.FromBase64String(entry.Value))
                                    End Select
                                Else
                                    ' Empty or null values give an empty chassis ID instead of
                                    ' going through the subtype decoding.
                                    re5.lldpRemChassisId = ""

                                End If
                            End If
                        ' The port ID subtype must be set before column 7 arrives, because column
                        ' 7 chooses its decoding from it. The ascending walk order ensures this.
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.6.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            Dim re6 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re6) Then
                                re6.lldpRemPortIdSubtype = CType(entry.Value, LldpPortIdSubtype)
                            End If
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.7.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            Dim re7 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re7) Then
                                ' A macAddress subtype formats the raw bytes the same way as the
                                ' chassis ID does. Every other subtype keeps the string value as
                                ' it is.
                                Select Case re7.lldpRemPortIdSubtype
                                    Case LldpPortIdSubtype.macAddress
                                        If Not String.IsNullOrEmpty(entry.Value) Then
                                            re7.lldpRemPortId = mdSyslogFunctions.ByteToMacAddress(entry.Raw)
                                        Else
                                            re7.lldpRemPortId = ""
                                        End If
                                    Case Else
                                        If Not String.IsNullOrEmpty(entry.Value) Then
                                            re7.lldpRemPortId = entry.Value
                                        Else
                                            re7.lldpRemPortId = ""
                                        End If
                                End Select
                            End If
                        ' Columns 8 to 10 store trimmed text, so leading and trailing spaces sent
                        ' by the device are dropped. An empty or null value becomes an empty
                        ' string.
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.8.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            Dim re8 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re8) Then
                                If Not String.IsNullOrEmpty(entry.Value) Then
                                    re8.lldpRemPortDesc = Trim(entry.Value)
                                Else
                                    re8.lldpRemPortDesc = ""
                                End If
                            End If
                        ' System name follows the same trim-or-empty rule as the port description.
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.9.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            Dim re9 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re9) Then
                                If Not String.IsNullOrEmpty(entry.Value) Then
                                    re9.lldpRemSysName = Trim(entry.Value)
                                Else
                                    re9.lldpRemSysName = ""
                                End If
                            End If
                        ' System description follows the same trim-or-empty rule.
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.10.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            Dim re10 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re10) Then
                                If Not String.IsNullOrEmpty(entry.Value) Then
                                    re10.lldpRemSysdesc = Trim(entry.Value)
                                Else
                                    re10.lldpRemSysdesc = ""
                                End If
                            End If
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.11.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            Dim re11 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re11) Then
                                If Not String.IsNullOrEmpty(entry.Value) Then
                                End If
                            End If
                        Case entry.OID.StartsWith("1.0.8802.1.1.2.1.4.1.1.12.")
                            remLldpRemIndex = indexes(indexes.Length - 1)
                            remLocalPortNum = indexes(indexes.Length - 2)
                            Dim re12 As SNMP_lldpRemTable = result.Find(Function(g) g.lldpRemIndex = remLldpRemIndex AndAlso g.lldpRemLocalPortNum = remLocalPortNum)
                            If Not IsNothing(re12) Then

                                If Not String.IsNullOrEmpty(entry.Value) Then
                                End If
                            End If
                    End Select
                Next
                ' Rows whose later columns never arrived keep their default field values. They are
                ' still returned, with only the subtype and the key set.
                Return result
            Else
                Return Nothing
            End If
        Catch ex As Exception

            ' Any exception discards all rows collected so far and returns Nothing. This differs
            ' from the CDP function, which returns the partial list.
            Return Nothing
        Finally
            ' As in the CDP function, clearing the locals here runs after the return value has
            ' been fixed, so it does not change what the caller gets.
            walkedOID = Nothing
            result = Nothing
        End Try
    End Function

#End Region
End Module
