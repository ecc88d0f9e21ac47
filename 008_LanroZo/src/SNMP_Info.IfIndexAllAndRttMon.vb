' Collects the standard SNMP interface table (ifTable) for every interface index of one device and
' returns one SNMP_IfIndexOperationalStatus per index. getSNMP_IfIndexAll first sets the shared
' timeout and retry defaults and gets the index list from getSNMP_InterfaceIndexNumber. It then
' reads ifNumber, which decides whether any interface is read. For each index it issues one Get
' per ifTable column, converts the returned SMI value to a Long, Integer or String, and stores it
' in the property matching that column's OID. Errors are reported through the ReturnError event
' rather than thrown, and the session is released in the Finally block.
Imports FGGeneral
Imports Org.Snmp
Imports Org.Snmp.Snmp_pp
Imports System.Net.Sockets

Partial Public Class SNMP_Info

    ''' <summary>
    ''' Returns an ArrayList of SNMP_IfIndexOperationalStatus, one per index from
    ''' getSNMP_InterfaceIndexNumber and in that list's order. It returns Nothing when ifNumber is 0
    ''' or less, or when an error reaches either catch block. The cost is 22 Gets per interface, so
    ''' a device with 10 indexes takes 220 Gets plus the ifNumber Get.
    ''' </summary>
    Function getSNMP_IfIndexAll(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String) As ArrayList
        Try
            ' These are set on the SnmpTarget type before the target below is built, so they
            ' change the shared defaults, not only this call.
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            Dim snmp As Snmp_pp.Snmp = Nothing
            Try
                Dim tmpSNMP_IfIndex As ArrayList = Nothing

                Dim tmpVb As Snmp_pp.Vb
                Dim tmp_IfIndexList As New ArrayList
                Dim tmp_Interface As Integer

                ' This list drives the outer loop, while ifNumber only decides whether the loop
                ' runs. A device whose ifNumber and index list disagree still gets one entry per
                ' listed index.
                tmp_IfIndexList = getSNMP_InterfaceIndexNumber(ipaddress, readcommunity, writeCommunity)


                Dim tmpOID_list As New ArrayList

                ' These are the 22 ifTable column OIDs, from .1 ifIndex through .22 ifSpecific.
                ' Each one gets the interface index appended to form the instance OID. The same
                ' strings are matched again in the Select Case below, so a column added here needs
                ' a case there too.
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.1") 'Table of IfIndex
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.2") 'Table of IfDescr
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.3") ' Table of IfType

                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.4")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.5")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.6")

                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.7")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.8")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.9")

                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.10")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.11")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.12")

                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.13")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.14")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.15")

                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.16")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.17")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.18")

                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.19")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.20")
                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.21")

                tmpOID_list.Add("1.3.6.1.2.1.2.2.1.22")


                ' One session is reused for every Get in this call.
                snmp = New Snmp_pp.Snmp(False)

                Dim snmpaddress As New Snmp_pp.UdpAddress(ipaddress)
                Dim tmpversion As Snmp_pp.SnmpVersion = 0

                Dim target As New Snmp_pp.CTarget(snmpaddress, tmpversion, readcommunity, writeCommunity)


                Dim Request As Snmp_pp.Pdu

                Dim tmpIfNumber As Snmp_pp.Pdu
                ' ifNumber is a scalar, so a plain Get on its .0 instance is used.
                Dim oidIfNumber = New Oid("1.3.6.1.2.1.2.1.0")
                tmpVb = New Vb(oidIfNumber)
                Request = New Snmp_pp.Pdu(PduType.Get, oidIfNumber)


                tmpIfNumber = Nothing
                Try
                    tmpIfNumber = snmp.Invoke(Request, target)
                Catch ex As Exception
                    Throw
                End Try
                ' If the ifNumber request failed, its exception goes to the outer catch, which
                ' raises ReturnError, and the function returns
                ' Nothing. A value that is not SnmpInt32 ends the same way.
                Dim LenIFNumber As Integer = CType(tmpIfNumber.Vbs(0).Value, SnmpInt32).Value

                If LenIFNumber > 0 Then
                    Dim tmpIfNumber1 As Integer
                    Dim tmpInterface As Integer
                    tmpSNMP_IfIndex = New ArrayList
                    For tmpIfNumber1 = 0 To tmp_IfIndexList.Count - 1
                        ' A new object is made for each interface, so no field carries over from
                        ' the previous interface.
                        Dim tmpIfIndexOperationalStatus As New SNMP_IfIndexOperationalStatus
                        tmpInterface = tmp_IfIndexList(tmpIfNumber1)

                        For tmp_Interface = 0 To tmpOID_list.Count - 1

                            ' For example, column "1.3.6.1.2.1.2.2.1.5" with index 3 gives
                            ' "1.3.6.1.2.1.2.2.1.5.3", the speed of interface 3.
                            Dim tmp_IfIndex_OID As New Oid(tmpOID_list(tmp_Interface) & "." & tmpInterface)

                            tmpVb = New Vb(tmp_IfIndex_OID)
                            Dim tmpPdu As New Snmp_pp.Pdu(PduType.Get, tmp_IfIndex_OID)

                            ' Reset for each column, so a failed or unhandled read leaves Nothing
                            ' instead of the previous column's value.
                            Dim tmp_IfIndexInfo As Object = Nothing
                            Try
                                ' Each column is a separate Get with one varbind, so its result is
                                ' at Vbs(0).
                                Dim smiValue As Snmp_pp.SnmpSyntax = snmp.Invoke(tmpPdu, target).Vbs(0).Value
                                Dim tmpSmiType As SmiSyntax = smiValue.SmiSyntax
                                ' Counter and gauge types become Long through ValueAsInt64,
                                ' Integer32 becomes Integer, and IpAddress and OctetString become
                                ' String. Any syntax not listed, and the three empty cases, leave
                                ' the value Nothing. For example, a TimeTicks ifLastChange reaches
                                ' NodeLastChange as Nothing.
                                Select Case tmpSmiType
                                    Case SmiSyntax.Counter32
                                        Dim val As Counter32
                                        val = smiValue
                                        tmp_IfIndexInfo = CLng(tmp_IfIndexInfo)
                                        tmp_IfIndexInfo = val.ValueAsInt64
                                    Case SmiSyntax.Counter64
                                        Dim val As Counter64
                                        val = smiValue
                                        tmp_IfIndexInfo = CLng(tmp_IfIndexInfo)
                                        tmp_IfIndexInfo = val.ValueAsInt64
                                    Case SmiSyntax.Gauge32
                                        Dim val As Gauge32
                                        val = smiValue
                                        tmp_IfIndexInfo = CLng(tmp_IfIndexInfo)
                                        tmp_IfIndexInfo = val.ValueAsInt64
                                    Case SmiSyntax.Integer32
                                        Dim val As SnmpInt32
                                        val = smiValue
                                        tmp_IfIndexInfo = CInt(tmp_IfIndexInfo)
                                        tmp_IfIndexInfo = val.Value
                                    Case SmiSyntax.IpAddress
                                        Dim val As IpAddress
                                        val = smiValue
                                        tmp_IfIndexInfo = CStr(tmp_IfIndexInfo)
                                        tmp_IfIndexInfo = val.ToString
                                    Case SmiSyntax.OctetString
                                        Dim val As OctetStr
                                        val = smiValue
                                        tmp_IfIndexInfo = CStr(tmp_IfIndexInfo)

                                        ' ifPhysAddress is binary, so it is written out as
                                        ' colon-separated two-digit hex instead of val.ToString.
                                        If tmpOID_list(tmp_Interface) = "1.3.6.1.2.1.2.2.1.6" Then
                                            Dim tmp_st As Byte() = val.Bytes
                                            Dim tmp_hex As String

                                            tmp_IfIndexInfo = ""
                                            tmp_hex = ""

                                            For IP_Adress_net = 0 To tmp_st.Length - 1
                                                ' Hex gives no leading zero, so bytes 0x0A and 0x1B
                                                ' give "A" and "1B". Padding builds "0A:1B:", and
                                                ' the Left call drops the trailing colon to give
                                                ' "0A:1B".
                                                tmp_hex = Hex(tmp_st(IP_Adress_net))
                                                If tmp_hex.Length <> 2 Then
                                                    tmp_hex = "0" + tmp_hex
                                                End If
                                                tmp_IfIndexInfo = tmp_IfIndexInfo & tmp_hex & ":"
                                            Next
                                            ' For a zero-length address the length passed is -1,
                                            ' so Left throws and the catch below stores Nothing.
                                            tmp_IfIndexInfo = Left(tmp_IfIndexInfo, Len(tmp_IfIndexInfo) - 1)
                                        Else
                                            tmp_IfIndexInfo = val.ToString
                                        End If

                                    Case SmiSyntax.TimeTicks

                                    Case SmiSyntax.Opaque

                                    Case SmiSyntax.NsapAddress

                                End Select

                            Catch ex As Exception
                                ' A failed Get or cast blanks only that one field, and the loop
                                ' goes on with the remaining columns and interfaces.
                                tmp_IfIndexInfo = Nothing

                            End Try

                            ' Routes the converted value by column OID. The property receives
                            ' whatever type the conversion produced, or Nothing.
                            Select Case CStr(tmpOID_list(tmp_Interface))
                                Case "1.3.6.1.2.1.2.2.1.1"
                                    tmpIfIndexOperationalStatus.NodeIndex = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.2"
                                    tmpIfIndexOperationalStatus.NodeDescr = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.3"
                                    tmpIfIndexOperationalStatus.NodeType = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.4"
                                    tmpIfIndexOperationalStatus.NodeMTU = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.5"
                                    tmpIfIndexOperationalStatus.NodeSpeed = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.6"
                                    tmpIfIndexOperationalStatus.NodePhysAddress = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.7"
                                    tmpIfIndexOperationalStatus.NodeAdminStatus = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.8"
                                    tmpIfIndexOperationalStatus.NodeOperStatus = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.9"
                                    tmpIfIndexOperationalStatus.NodeLastChange = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.10"
                                    tmpIfIndexOperationalStatus.NodeIfInOctets = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.11"
                                    tmpIfIndexOperationalStatus.NodeIfInUcastPkts = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.12"
                                    tmpIfIndexOperationalStatus.NodeIfInNUcastPkts = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.13"
                                    tmpIfIndexOperationalStatus.NodeIfInDiscards = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.14"
                                    tmpIfIndexOperationalStatus.NodeIfInErrors = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.15"
                                    tmpIfIndexOperationalStatus.NodeIfInUnknownProtos = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.16"
                                    tmpIfIndexOperationalStatus.NodeIfOutOctets = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.17"
                                    tmpIfIndexOperationalStatus.NodeIfOutUcastPkts = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.18"
                                    tmpIfIndexOperationalStatus.NodeIfOutNUcastPkts = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.19"
                                    tmpIfIndexOperationalStatus.NodeIfOutDiscards = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.20"
                                    tmpIfIndexOperationalStatus.NodeIfOutErrors = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.21"
                                    tmpIfIndexOperationalStatus.NodeIfOutQlen = tmp_IfIndexInfo
                                Case "1.3.6.1.2.1.2.2.1.22"
                                    tmpIfIndexOperationalStatus.NodeIfSpecific = tmp_IfIndexInfo

                            End Select


                            tmp_IfIndexInfo = Nothing
                        Next
                        ' Added only after all 22 columns are read, so each entry has every field
                        ' set or left Nothing where its read failed.
                        tmpSNMP_IfIndex.Add(tmpIfIndexOperationalStatus)

                    Next
                End If

                Request = Nothing
                tmpIfNumber = Nothing

                Return tmpSNMP_IfIndex

            Catch ee As Exception
                ' Errors from the index lookup, session setup or the ifNumber Get end here. The
                ' caller sees them only through ReturnError, with the device address in the first
                ' argument.
                RaiseEvent ReturnError("Error in getSNMP_IfIndex - SNMP " & ipaddress, ee.Message)
                ' Setting snmp to Nothing after Dispose stops the Finally block from disposing it
                ' a second time.
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
            Finally
                ' This also runs after the Return above, so the session is released on success as
                ' well.
                If IsNothing(snmp) = False Then
                    snmp.Dispose()
                    snmp = Nothing
                End If
            End Try
            ' Reached only after the inner catch, so the function result is Nothing.
            getSNMP_IfIndexAll = Nothing
        Catch ee As Exception
            ' Handles errors raised outside the inner Try, such as while setting the SnmpTarget
            ' defaults.
            RaiseEvent ReturnError("Error in getSNMP_IfIndex - Generel " & ipaddress, ee.Message)
            getSNMP_IfIndexAll = Nothing
        End Try
    End Function
    Public Function getSNMP_rttMonCtrilAdminTable(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String) As ArrayList

    End Function
End Class
