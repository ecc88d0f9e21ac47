' Reads neighbour and port data from a device's LLDP tables, and storage and process data from
' host-resource and vendor-specific tables, over SNMP. It turns the raw rows into typed lists or
' monitor configurations. Every query goes through the shared mgr object, either as a walk from a
' table root or as get/getnext on a list of OIDs. Each method then picks rows by OID prefix and
' reads table indexes from the trailing OID arcs. Several parsers create an entry from one column
' and complete it from later columns, so they depend on rows arriving in the ascending OID order
' of a GetNext walk. Failures are swallowed: list queries return Nothing, parsers return 0 or an
' empty string, and the storage-usage query reports through Status and StatusText.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports FGGeneral
Imports LanroZo

Partial Module Module1


    ''' <summary>
    ''' Walks the remote management address table and adds one entry per address row. It then
    ''' attaches the interface ID and OID columns to the entry with the matching address text.
    ''' Returns Nothing when the walk gives Nothing or any conversion throws, for example CInt on a
    ''' non-numeric arc.
    ''' </summary>
    Public Function NetworkAgent_getLLDPRemoteManAddr(NetworkAgentID As String, ip As String, Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_lldpRemManAddr)

        Dim SnmpData As New List(Of SNMP_Walk_Data)

        Dim tabl As New List(Of SNMP_lldpRemManAddr)

        Try

            ' A GetNext walk returns rows in ascending OID order, so all column 3 rows arrive
            ' before columns 4 and 5, which look up the entries column 3 created.
            SnmpData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ip, "1.0.8802.1.1.2.1.4.2.1", Cred, Timeout, SNMPWalkMethod.SNMPGetNext)

            If IsNothing(SnmpData) = False Then

                For Each row As SNMP_Walk_Data In SnmpData

                    ' The leading dot is removed so that the StartsWith prefixes below match and
                    ' the arc positions from Split line up.
                    If row.OID.StartsWith(".") Then
                        row.OID = Microsoft.VisualBasic.Right(row.OID, row.OID.Length - 1)
                    End If

                    Dim key() As String = Split(row.OID, ".")

                    Select Case True

                        'lldpRemManAddrSubtype .1.0.8802.1.1.2.1.4.2.1.1 - Type of network address represented by lldpRemManAddr.
                        'ipv4(1) | ipv6(2)
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.4.2.1.1.")

                            Dim dRow As New SNMP_lldpRemManAddr
                            dRow.lldpRemManAddrSubType = row.Value

                            ' Reads the last two arcs of the OID as numbers; a non-numeric arc
                            ' makes CInt throw and the whole method returns Nothing.
                            dRow.lldpRemManAddr = CStr(CInt(key(key.Length - 2)))
                            dRow.lldpRemManAddrIfSubtype = CInt(key(key.Length - 1))

                            tabl.Add(dRow)

                            'lldpRemManAddr REF 1.0.8802.1.1.2.1.4.2.1
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.4.2.1.3.")

                            Dim dRow As New SNMP_lldpRemManAddr
                            ' With the column prefix removed, the remaining arcs are the row
                            ' index: OIDPart(1) is the local port, OIDPart(2) the remote index,
                            ' and OIDPart(4) selects the address form, followed by the address
                            ' arcs. For ...4.2.1.3.0.5.1.1.4.10.0.0.1 the parts are
                            ' 0,5,1,1,4,10,0,0,1, giving port 5, index 1 and address 10.0.0.1.
                            Dim OIDPart() As String = Split(row.OID.Replace("1.0.8802.1.1.2.1.4.2.1.3.", ""), ".")
                            Dim ipAdd As String = ""
                            Dim oidlist As List(Of String) = OIDPart.ToList()

                            dRow.lldpRemManAddrIfSubtype = CInt(row.Value)

                            dRow.lldpRemLocalPortNum = CInt(OIDPart(1))
                            dRow.lldpRemIndex = CInt(OIDPart(2))

                            ' A value of 4 means IPv4 and 16 means IPv6. Both drop the first five
                            ' index arcs and join the rest with dots, so an IPv6 address comes out
                            ' as 16 decimal byte values, not colon notation. Any other value
                            ' leaves lldpRemManAddr unset, but the entry is still added.
                            Select Case CStr(OIDPart(4))
                                Case 4
                                    oidlist.RemoveRange(0, 5)
                                    ipAdd = String.Join(".", oidlist.ToArray())
                                    dRow.IpVersion = 4
                                    dRow.lldpRemManAddr = CStr(ipAdd)
                                Case 16
                                    oidlist.RemoveRange(0, 5)
                                    ipAdd = String.Join(".", oidlist.ToArray())
                                    dRow.IpVersion = 6
                                    dRow.lldpRemManAddr = CStr(ipAdd)
                            End Select

                            tabl.Add(dRow)

                            'lldpRemManAddrIfId REF 1.0.8802.1.1.2.1.4.2.1.4 lldpRemManAddrIfSubtype 
                            'The integer value used to identify the interface number regarding this management address.
                            'It depends on the interface numbering method defined by lldpRemManAddrIfSubtype.
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.4.2.1.4.")

                            ' Decodes the index the same way as column 3, so the dotted address
                            ' text can serve as the only key for finding the entry.
                            Dim OIDPart() As String = Split(row.OID.Replace("1.0.8802.1.1.2.1.4.2.1.4.", ""), ".")
                            Dim xz As String = ""
                            Dim xy As New List(Of String)
                            Dim dRow As SNMP_lldpRemManAddr

                            xy = OIDPart.ToList()

                            Select Case CStr(OIDPart(4))
                                Case 4
                                    xy.RemoveRange(0, 5)
                                    xz = String.Join(".", xy.ToArray())
                                Case 16
                                    xy.RemoveRange(0, 5)
                                    xz = String.Join(".", xy.ToArray())
                            End Select

                            ' Find returns the first entry with this address text. If none exists
                            ' the value is dropped and no new entry is created.
                            dRow = tabl.Find(Function(u) u.lldpRemManAddr = xz)

                            If IsNothing(dRow) = False Then
                                dRow.lldpRemManAddrIfId = CInt(row.Value)
                            End If

                            'lldpRemManAddrOID REF 1.0.8802.1.1.2.1.4.2.1.5
                            'A unique identifier associated with the type of device(s)/addressing scheme identified by this remote management address.
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.4.2.1.5.")

                            ' Uses the same address decoding and lookup as column 4, storing the
                            ' value as text.
                            Dim OIDPart() As String = Split(row.OID.Replace("1.0.8802.1.1.2.1.4.2.1.5.", ""), ".")
                            Dim xz As String = ""
                            Dim xy As New List(Of String)
                            Dim dRow As SNMP_lldpRemManAddr

                            xy = OIDPart.ToList()

                            Select Case CStr(OIDPart(4))
                                Case 4
                                    xy.RemoveRange(0, 5)
                                    xz = String.Join(".", xy.ToArray())
                                Case 16
                                    xy.RemoveRange(0, 5)
                                    xz = String.Join(".", xy.ToArray())
                            End Select

                            dRow = tabl.Find(Function(u) u.lldpRemManAddr = xz)

                            If IsNothing(dRow) = False Then
                                dRow.lldpRemManAddrOID = row.Value.ToString()
                            End If

                    End Select

                Next

                ' The return value is fixed when Return runs, so setting tabl to Nothing in
                ' Finally does not change what the caller receives.
                Return tabl

            Else

                Return Nothing

            End If

        Catch ex As Exception

            Return Nothing

        Finally
            SnmpData = Nothing
            tabl = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Walks the local port table and returns one entry per port number, with subtype, port ID and
    ''' description filled from their columns. Returns Nothing if the walk gives Nothing or any row
    ''' throws.
    ''' </summary>
    Public Function NetworkAgent_getLLDPLocal(NetworkAgentID As String, ip As String, Cred As DeviceCredential, Timeout As Integer) As List(Of SNMP_lldpLocPortTable)

        Dim SnmpData As New List(Of SNMP_Walk_Data)

        Dim result As New List(Of SNMP_lldpLocPortTable)

        Dim dat As SNMP_lldpLocPortTable

        Try

            SnmpData = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ip, "1.0.8802.1.1.2.1.3.7", Cred, Timeout, SNMPWalkMethod.SNMPGetNext)

            If IsNothing(SnmpData) = False Then

                If IsNothing(SnmpData) = False Then

                    For Each row As SNMP_Walk_Data In SnmpData

                        Dim lldpLocPortNum As Long

                        If row.OID.StartsWith(".") Then
                            row.OID = Microsoft.VisualBasic.Right(row.OID, row.OID.Length - 1)
                        End If

                        Dim key() As String = Split(row.OID, ".")

                        Select Case True


                            'lldpLocPortTable REF 1.0.8802.1.1.2.1.3.7
                            'This table contains one or more rows per physical network connection known to this agent. The agent may wish to ensure that only one lldpLocPortEntry is present for each local port. 1.0.8802.1.1.2.1.3.7.1
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.3.7.1.1.")
                            ' Column 1 rows also create an entry. The port number kept is the last
                            ' OID arc, which replaces the row value assigned just before it.
                            dat = New SNMP_lldpLocPortTable
                            dat.lldpLocPortNum = row.Value
                            dat.lldpLocPortNum = CInt(key(key.Length - 1))
                            result.Add(dat)

                            'lldpLocPortIdSubtype REF 1.0.8802.1.1.2.1.3.7.1.2
                            'The type of port identifier encoding used in the associated 'lldpLocPortId' object.
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.3.7.1.2.")
                            ' Each column 2 row starts a new entry keyed by the index arc, e.g.
                            ' ...7.1.2.7 gives lldpLocPortNum 7.
                            dat = New SNMP_lldpLocPortTable
                            lldpLocPortNum = CLng(key(key.Length - 1))

                            dat.lldpLocPortIdSubtype = CInt(row.Value)
                            dat.lldpLocPortNum = CInt(key(key.Length - 1))

                            result.Add(dat)

                            'lldpLocPortId REF 1.0.8802.1.1.2.1.3.7.1.3
                            'The string value used to identify the port component associated with a given port in the containing LLDP system (TC PortIdentifier).
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.3.7.1.3.")
                            ' Columns 3 and 4 only update existing entries. If no earlier column 1
                            ' or 2 row created the port, Find returns Nothing, the property set
                            ' throws, and the method returns Nothing. GetNext order brings column
                            ' 2 before columns 3 and 4.
                            lldpLocPortNum = CLng(key(key.Length - 1))
                            result.Find(Function(t) CInt(t.lldpLocPortNum) = CInt(lldpLocPortNum)).lldpLocPortId = row.Value.ToString

                            'lldpLocPortDesc REF 1.0.8802.1.1.2.1.3.7.1.4
                            'A string indicating the port description associated with a given port covered by the containing LLDP system (TC PortDescription).
                        Case row.OID.StartsWith("1.0.8802.1.1.2.1.3.7.1.4.")
                            lldpLocPortNum = CLng(key(key.Length - 1))
                            ' Uses the same lookup by port number as the port ID, storing the
                            ' description instead.
                            result.Find(Function(t) CInt(t.lldpLocPortNum) = CInt(lldpLocPortNum)).lldpLocPortDesc = row.Value.ToString

                    End Select
                    Next

                End If

                Return result

            Else

                Return Nothing

            End If

        Catch ex As Exception

            Return Nothing

        Finally
            SnmpData = Nothing
            result = Nothing

        End Try

    End Function


    Public Function SNMPDataRawToIPAddress(ByVal SNMPRawData As Byte()) As String
        Try
            If IsNothing(SNMPRawData) = False Then
                If SNMPRawData.Length = 4 Then
                    Return New System.Net.IPAddress(SNMPRawData).ToString
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the total size and a second size column for one storage index and returns them as Long
    ''' byte counts in an ArrayList. Every path returns the result object, with failures marked by
    ''' Status False and a StatusText.
    ''' </summary>
    Public Function NetworkAgent_getQNAPHostRessourcesStorageUsed(NetworkAgentID As String, ipaddress As String, Cred As DeviceCredential, StorageIndexStr As String) As SNMP_Data

        Dim result As New SNMP_Data
        Dim snmpvalues As New List(Of SNMP_Data_Value)
        Dim dataval As SNMP_Data_Value
        Dim snmpdata As List(Of SNMP_Walk_Data)

        Try

            ' Only ProtocolVersion 2 or 3 goes on to a query. Any other value returns a failed result
            ' without contacting the device.
            If Cred.ProtocolVersion <> 2 AndAlso Cred.ProtocolVersion <> 3 Then
                result.OID = StorageIndexStr
                result.StatusText = "QNAP Storage : SNMP Version 2 or 3 Should be used instead of SNMP Version 1"
                result.Status = False
                Return result
            End If

            ' Each OID is a column root with StorageIndexStr appended, so one get fetches both
            ' cells of that row. The values are requested as octet strings because they are parsed
            ' as text such as "1.5 GB".
            dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.4." & StorageIndexStr, SNMP_DataType.ASN1OctetString, Nothing) ' Storage Total -> Storage Size
            snmpvalues.Add(dataval)
            dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.5." & StorageIndexStr, SNMP_DataType.ASN1OctetString, Nothing) ' Storage Free -> Freespace Size
            snmpvalues.Add(dataval)

            snmpdata = mgr.NetworkAgent_SNMPgetArray(NetworkAgentID, ipaddress, snmpvalues, Cred, 10000)

            If IsNothing(snmpdata) = False Then

                Dim resVal As New ArrayList
                Dim Convertstroage As Long
                Dim Convertuse As Long

                ' Rows are matched on the exact OIDs built above. A returned OID with a leading
                ' dot, or a missing row, leaves that Long at 0.
                For Each row As SNMP_Walk_Data In snmpdata

                    Select Case row.OID

                        Case "1.3.6.1.4.1.24681.1.2.17.1.4." & StorageIndexStr

                            Convertstroage = QNAP_StorageValue(row.Value.ToString())

                        Case "1.3.6.1.4.1.24681.1.2.17.1.5." & StorageIndexStr

                            Convertuse = QNAP_StorageValue(row.Value.ToString())

                    End Select

                Next

                ' The order is total, total minus the second value, then the second value. For "2
                ' TB" and "512 GB" this gives 2199023255552, 1649267441664 and 549755813888.
                resVal.Add(Convertstroage) ' Total
                resVal.Add(Convertstroage - Convertuse)
                resVal.Add(Convertuse)

                result.OID = StorageIndexStr
                result.Value = resVal
                result.StatusText = "OK"
                result.Status = True


                Return result
            Else
                result.OID = StorageIndexStr
                result.StatusText = "No data"
                result.Status = False
                Return result
            End If

        Catch ex As Exception
            result.OID = StorageIndexStr
            result.StatusText = "Error in getQNAPHostRessourcesStorageUsed " & ex.Message
            result.Status = False
            Return result
        Finally
            snmpvalues = Nothing
            dataval = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Turns size text made of a number, a space and a unit into bytes, using multiples of 1024.
    ''' Units other than TB, GB, MB and KB yield 0. Text without a space makes stor(1) throw, which
    ''' also yields 0.
    ''' </summary>
    Public Function QNAP_StorageValue(StorageVal As String) As Long

        Dim result As Long = 0
        Dim stor() As String
        Dim sttr As String

        Try

            ' The point becomes the current culture's decimal separator before CDec, which parses
            ' with the current culture. For example, "1.5 GB"
            ' gives 1.5 * 1024^3 = 1610612736.
            StorageVal = StorageVal.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            ' Splits on single spaces, so a double space leaves stor(1) empty and the result 0.
            stor = Split(StorageVal, " ")
            sttr = stor(1)

            Select Case sttr

                Case "TB"
                    ' The product is computed in Decimal, and Convert.ToInt64 rounds it to the
                    ' nearest integer, e.g. "1.3 KB" gives 1331.2 and then 1331. A product beyond
                    ' the Long range throws and returns 0.
                    result = Convert.ToInt64(CDec(stor(0)) * New Decimal(1024) * New Decimal(1024) * New Decimal(1024) * New Decimal(1024))
                Case "GB"
                    result = Convert.ToInt64(CDec(stor(0)) * New Decimal(1024) * New Decimal(1024) * New Decimal(1024))
                Case "MB"
                    result = Convert.ToInt64(CDec(stor(0)) * New Decimal(1024) * New Decimal(1024))
                Case "KB"
                    result = Convert.ToInt64(CDec(stor(0)) * New Decimal(1024))

            End Select

            Return result

        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Asks for the next row of three columns and turns each returned row under the first column
    ''' into an active storage monitor configuration.
    ''' </summary>
    Public Function NetworkAgent_DiscoverHostResoucesEquallogic(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As ArrayList

        Dim stor As Boolean = True
        Dim result As ArrayList
        Dim scfg As SNMPMonitorConfiguration
        Dim SnmpValues As List(Of SNMP_Data_Value)
        Dim Dataval As SNMP_Data_Value
        Dim result2 As List(Of SNMP_Walk_Data)

        Try

            result = New ArrayList

            ' An empty NetworkAgentID skips the existence check. A named agent that is not known
            ' gives an empty list rather than Nothing.
            If String.IsNullOrEmpty(NetworkAgentID) = False Then
                If mgr.NetworkAgent_Exist(NetworkAgentID) = False Then
                    Return result
                End If
            End If

            SnmpValues = New List(Of SNMP_Data_Value)
            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.12740.5.1.7.1.1.4", SNMP_DataType.ASN1OctetString, Nothing)
            SnmpValues.Add(Dataval)
            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.12740.5.1.7.1.1.8", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)
            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.12740.5.1.7.7.1.13", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)

            ' Only rows under the first requested column are used. Rows returned for the other two
            ' OIDs match no Case and are skipped.
            result2 = mgr.NetworkAgent_SNMPgetnextArray(NetworkAgentID, IPAddress, SnmpValues, Cred, 10000)

            If IsNothing(result2) = False Then

                For Each row As SNMP_Walk_Data In result2

                    ' Select Case on the constant True runs the first Case whose expression is
                    ' True, so this acts as an If on the prefix test.
                    Select Case stor

                        Case row.OID.StartsWith("1.3.6.1.4.1.12740.5.1.7.1.1.4")


                            scfg = New SNMPMonitorConfiguration
                            scfg.MonAgentType = MonitorAgentType.SNMPMonitor
                            scfg.MonType = MonitorType.StorageMonitor
                            ' OID keeps only the index suffix after the column prefix, e.g.
                            ' ...7.1.1.4.1.2 gives "1.2".
                            scfg.OID = getStorageID_EQUALLOGIC(row.OID)
                            scfg.Description = row.Value.ToString() 'Disk Path
                            scfg.Active = True
                            result.Add(scfg)


                    End Select

                Next

                Return result
            Else
                Return Nothing
            End If

        Catch ex As Exception

            Return Nothing

        Finally
            result = Nothing
            scfg = Nothing
            SnmpValues = Nothing
            Dataval = Nothing
            result2 = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Requests the next row of three columns of the vendor storage table. Each row under the first
    ''' column becomes an active storage monitor, with the row index as OID and the returned value
    ''' as Description.
    ''' </summary>
    Public Function NetworkAgent_DiscoverHostResoucesQNAP(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As ArrayList

        Dim result As ArrayList
        Dim scfg As SNMPMonitorConfiguration
        Dim SnmpValues As List(Of SNMP_Data_Value)
        Dim Dataval As SNMP_Data_Value
        Dim result2 As List(Of SNMP_Walk_Data)

        Try

            result = New ArrayList
            SnmpValues = New List(Of SNMP_Data_Value)

            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.2", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)
            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.4", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)
            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.5", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)

            result2 = mgr.NetworkAgent_SNMPgetnextArray(NetworkAgentID, IPAddress, SnmpValues, Cred, 10000)

            If IsNothing(result2) = False Then

                For Each row As SNMP_Walk_Data In result2

                    If row.OID.StartsWith("1.3.6.1.4.1.24681.1.2.17.1.2") Then
                        scfg = New SNMPMonitorConfiguration
                        scfg.MonAgentType = MonitorAgentType.SNMPMonitor
                        scfg.MonType = MonitorType.StorageMonitor
                        scfg.OID = getStorageID_QNAP(row.OID.ToString)
                        scfg.Description = row.Value.ToString() 'Disk Path
                        scfg.Active = True
                        result.Add(scfg)
                    End If

                Next

                Return result
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        Finally
            result = Nothing
            scfg = Nothing
            SnmpValues = Nothing
            Dataval = Nothing
            result2 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends the same three column requests as the discovery above and builds configurations the
    ''' same way, including the index extraction through getStorageID_QNAP.
    ''' </summary>
    Public Function NetworkAgent_DiscoverDeviceResoucesSynology(NetworkAgentID As String, IPAddress As String, Cred As DeviceCredential) As ArrayList

        Dim result As ArrayList
        Dim scfg As SNMPMonitorConfiguration
        Dim SnmpValues As List(Of SNMP_Data_Value)
        Dim Dataval As SNMP_Data_Value
        Dim result2 As List(Of SNMP_Walk_Data)

        Try

            result = New ArrayList
            SnmpValues = New List(Of SNMP_Data_Value)

            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.2", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)
            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.4", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)
            Dataval = New SNMP_Data_Value("1.3.6.1.4.1.24681.1.2.17.1.5", SNMP_DataType.ASN1Integer, Nothing)
            SnmpValues.Add(Dataval)

            result2 = mgr.NetworkAgent_SNMPgetnextArray(NetworkAgentID, IPAddress, SnmpValues, Cred, 10000)

            If IsNothing(result2) = False Then

                For Each row As SNMP_Walk_Data In result2

                    If row.OID.StartsWith("1.3.6.1.4.1.24681.1.2.17.1.2") Then
                        scfg = New SNMPMonitorConfiguration
                        scfg.MonAgentType = MonitorAgentType.SNMPMonitor
                        scfg.MonType = MonitorType.StorageMonitor
                        scfg.OID = getStorageID_QNAP(row.OID.ToString)
                        scfg.Description = row.Value.ToString() 'Disk Path
                        scfg.Active = True
                        result.Add(scfg)
                    End If

                Next

                Return result
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        Finally
            result = Nothing
            scfg = Nothing
            SnmpValues = Nothing
            Dataval = Nothing
            result2 = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Walks the running-software name column and maps each row to a ProcessInfo whose ProcessID is
    ''' the last OID arc. For example, ...25.4.2.1.2.1234 with value "init" gives ID 1234 and name
    ''' "init".
    ''' </summary>
    Public Function NetworkAgent_getHostRessourcesProcesses(NetworkAgentID As String, ipaddress As String, Cred As DeviceCredential) As List(Of ProcessInfo)

        Dim result As New List(Of ProcessInfo)
        Dim snmpdata As List(Of SNMP_Walk_Data)

        Try

            ' This walk is given 30 * 1000 as its timeout, three times the 10000 passed by the
            ' storage queries.
            snmpdata = mgr.NetworkAgent_SNMPWalk(NetworkAgentID, ipaddress, "1.3.6.1.2.1.25.4.2.1.2", Cred, 30 * 1000, SNMPWalkMethod.SNMPGetNext)

            ' Unlike the other queries, a Nothing walk result gives an empty list here; only an
            ' exception gives Nothing.
            If IsNothing(snmpdata) = False Then
                For Each row As SNMP_Walk_Data In snmpdata
                    Dim ProcessData As New ProcessInfo
                    Dim ProcessIndex As String = row.OID.Substring(row.OID.LastIndexOf(".") + 1)
                    If String.IsNullOrEmpty(ProcessIndex) = False Then
                        ' An empty or non-numeric index gives ProcessID 0, so 0 can stand for an
                        ' unreadable index as well as a real index of 0.
                        If IsNumeric(ProcessIndex) = True Then
                            ProcessData.ProcessID = CInt(ProcessIndex)
                        Else
                            ProcessData.ProcessID = 0
                        End If
                    Else
                        ProcessData.ProcessID = 0
                    End If
                    ProcessData.ProcessName = row.Value.ToString()
                    result.Add(ProcessData)
                Next
            End If

            Return result

        Catch ex As Exception

            Return Nothing

        Finally
            result = Nothing
            snmpdata = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the first process whose name equals ProcessName. It returns Nothing both when none
    ''' matches and when the walk fails, so callers cannot tell these apart. Each call performs a
    ''' full process walk.
    ''' </summary>
    Public Function NetworkAgent_getProcessInfo(NetworkAgentID As String, ipaddress As String, Cred As DeviceCredential, ProcessName As String) As ProcessInfo

        Dim processlist As List(Of ProcessInfo)

        Try
            processlist = NetworkAgent_getHostRessourcesProcesses(NetworkAgentID, ipaddress, Cred)
            If IsNothing(processlist) = False Then
                For Each processdata As ProcessInfo In processlist
                    If processdata.ProcessName = ProcessName Then
                        Return processdata
                    End If
                Next
            End If
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            processlist = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Removes the column prefix and the dot after it to leave the row index, e.g. ...17.1.2.3
    ''' gives "3". If nothing remains after Replace, Right gets -1 and throws, and an empty string
    ''' is returned.
    ''' </summary>
    Private Function getStorageID_QNAP(Oid As String) As String

        Try
            Dim reps As String = Replace(Oid, "1.3.6.1.4.1.24681.1.2.17.1.2", "")
            Return Microsoft.VisualBasic.Right(reps, reps.Length - 1)
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Extracts the index the same way as getStorageID_QNAP, but for the first column prefix of the
    ''' other storage table.
    ''' </summary>
    Private Function getStorageID_EQUALLOGIC(Oid As String) As String

        Try
            Dim reps As String = Replace(Oid, "1.3.6.1.4.1.12740.5.1.7.1.1.4", "")
            Return Microsoft.VisualBasic.Right(reps, reps.Length - 1)
        Catch ex As Exception
            Return ""
        End Try

    End Function


End Module
