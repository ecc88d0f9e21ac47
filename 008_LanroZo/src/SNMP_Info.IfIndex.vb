' Reads the MIB-II interface table, plus the ifName and ifAlias columns of ifMIB, from one SNMPv1
' agent and returns one SNMP_IfIndexOperationalStatus per interface index. getSNMP_IfIndex first
' takes the index list from getSNMP_InterfaceIndexNumber, then asks the agent for its interface
' count. Only when that count is positive does it issue one GET per column per index, all over a
' single session. Each reply is converted to a .NET value according to its SMI syntax and then
' stored in the field that matches its column OID. Errors raise ReturnError and yield Nothing, and
' a session that was created is disposed in the Finally block.
Imports Org.Snmp
Imports Org.Snmp.Snmp_pp
Imports FGGeneral
Partial Public Class SNMP_Info


    '------------------ EVENTS ---------------------------------------------------

    'Raised when there is an error in this Component


    '--------------------- PROPERTIES ---------------------------------------------------------------------


#Region "SNMP Implemetation"


    ' **********************************
    ' Interface Informations
    ' **********************************
    Public Function getSNMP_IfIndex(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String) As ArrayList
        'The function is based on MIB-II standard interface table (1.3.6.1.2.1.2.2.1.*)
        'and few other from ifMIB 
        'http://www.ietf.org/rfc/rfc2863.txt
        'http://www.ietf.org/rfc/rfc1213.txt

        Dim i As Integer
        Dim q As Integer


        ' This outer handler reports failures outside the session block, such as setting the
        ' shared defaults, with the "Generel" prefix.
        Try

            ' These shared defaults are set before the CTarget is built, so every GET of this call
            ' uses the class-wide timeout and retry count. One reading costs one request per
            ' column per interface: 24 interfaces take 264 GETs plus the count query.
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            Dim snmpNode As Snmp_pp.Snmp = Nothing
            Try

                Dim interfaces As ArrayList = Nothing
                ' These indexes are fetched before the session exists, and they decide which rows
                ' are read. The interface count queried below only gates whether any row is read.
                Dim idxList As ArrayList = getSNMP_InterfaceIndexNumber(ipaddress, readcommunity, writeCommunity)

                ' These are column OIDs without a row suffix. A column added here also needs a
                ' Case in the Select below, otherwise its value is read and discarded.
                Dim ifStruct As ArrayList = New ArrayList
                ifStruct.Add("1.3.6.1.2.1.2.2.1.1") 'ifIndex
                ifStruct.Add("1.3.6.1.2.1.2.2.1.2") 'ifDescr
                ifStruct.Add("1.3.6.1.2.1.2.2.1.3") 'ifType
                ifStruct.Add("1.3.6.1.2.1.2.2.1.4") 'ifMTU
                ifStruct.Add("1.3.6.1.2.1.2.2.1.5") 'ifSpeed
                ifStruct.Add("1.3.6.1.2.1.2.2.1.6") 'ifPhysAddress
                ifStruct.Add("1.3.6.1.2.1.2.2.1.7") 'ifAdminStatus
                ifStruct.Add("1.3.6.1.2.1.2.2.1.8") 'ifOperStatus
                ifStruct.Add("1.3.6.1.2.1.2.2.1.9") 'ifLastChange
                ifStruct.Add("1.3.6.1.2.1.31.1.1.1.1") 'ifname
                ifStruct.Add("1.3.6.1.2.1.31.1.1.1.18") 'ifAlias

                snmpNode = New Snmp_pp.Snmp(False)

                Dim agentAddress As Snmp_pp.Address = New Snmp_pp.UdpAddress(ipaddress)
                Dim version As Snmp_pp.SnmpVersion = Snmp_pp.SnmpVersion.VER1
                Dim target As Snmp_pp.CTarget = New Snmp_pp.CTarget(agentAddress, version, readcommunity, writeCommunity)
                ' ifNumber scalar, the agent's interface count.
                Dim oidSysGroup1 As Snmp_pp.Oid = New Snmp_pp.Oid("1.3.6.1.2.1.2.1.0")
                Dim vbNumOfIf As Snmp_pp.Vb = New Snmp_pp.Vb(oidSysGroup1)
                Dim pduNumOfIf As Snmp_pp.Pdu = New Snmp_pp.Pdu(Snmp_pp.PduType.get, oidSysGroup1)
                Dim result6 As Snmp_pp.Pdu = Nothing
                Try
                    ' A failed count query is rethrown here, so the catch below raises
                    ' ReturnError with the real message and returns Nothing.
                    result6 = snmpNode.Invoke(pduNumOfIf, target)
                Catch ex As Exception
                    Throw
                End Try

                ' A count of zero or less leaves interfaces as Nothing, so the caller gets Nothing
                ' rather than an empty list. A reply that is not SnmpInt32 makes the cast throw,
                ' and the catch below reports it through ReturnError.
                If CType(result6.Vbs(0).Value, Snmp_pp.SnmpInt32).Value > 0 Then


                    interfaces = New ArrayList
                    For i = 0 To idxList.Count - 1
                        Dim OInterface As SNMP_IfIndexOperationalStatus = New SNMP_IfIndexOperationalStatus
                        ' This method sets no other InterfaceType.
                        OInterface.InterfaceType = SNMP_InterfaceType.Unknown
                        Dim idx As Integer = CType(idxList(i), Integer)


                        For q = 0 To ifStruct.Count - 1
                            ' For example, ifDescr with index 3 gives "1.3.6.1.2.1.2.2.1.2.3".
                            Dim x_oid As String = ifStruct(q) & "." & idx
                            Dim oidSysGroup As Snmp_pp.Oid = New Snmp_pp.Oid(x_oid)
                            Dim vb As Snmp_pp.Vb = New Snmp_pp.Vb(oidSysGroup)
                            Dim pdu As Snmp_pp.Pdu = New Snmp_pp.Pdu(Snmp_pp.PduType.get, oidSysGroup)
                            Dim swValue As Object = Nothing
                            ' Any exception from the request or the conversion is caught below and
                            ' leaves the value Nothing, so one bad column does not lose the whole
                            ' row.
                            Try
                                Dim valueStruc As Snmp_pp.SnmpSyntax = snmpNode.Invoke(pdu, target).Vbs(0).Value
                                ' A syntax not listed here leaves swValue Nothing, the same as a
                                ' failed request.
                                Select Case valueStruc.SmiSyntax
                                    Case Snmp_pp.SmiSyntax.SMI_SYNTAX_COUNTER32
                                        Dim tmpVar As Snmp_pp.Counter32 = CType(valueStruc, Snmp_pp.Counter32)
                                        swValue = CLng(swValue)
                                        ' Unsigned counters and gauges are widened to Int64 so
                                        ' that values above Int32.MaxValue still fit.
                                        swValue = tmpVar.ValueAsInt64
                                    Case Snmp_pp.SmiSyntax.SMI_SYNTAX_COUNTER64
                                        Dim tmpVar As Snmp_pp.Counter64 = CType(valueStruc, Snmp_pp.Counter64)
                                        swValue = CLng(swValue)
                                        swValue = tmpVar.ValueAsInt64
                                    Case Snmp_pp.SmiSyntax.SMI_SYNTAX_GAUGE32
                                        Dim tmpVar As Snmp_pp.Gauge32 = CType(valueStruc, Snmp_pp.Gauge32)
                                        swValue = CLng(swValue)
                                        swValue = tmpVar.ValueAsInt64
                                    Case Snmp_pp.SmiSyntax.SMI_SYNTAX_INT
                                        Dim tmpVar As Snmp_pp.SnmpInt32 = CType(valueStruc, Snmp_pp.SnmpInt32)
                                        swValue = CInt(swValue)
                                        swValue = tmpVar.Value
                                    Case Snmp_pp.SmiSyntax.SMI_SYNTAX_IP_ADDRESS
                                        Dim tmpVar As Snmp_pp.IpAddress = CType(valueStruc, Snmp_pp.IpAddress)
                                        swValue = CType(swValue, String)
                                        swValue = tmpVar.ToString
                                    Case Snmp_pp.SmiSyntax.SMI_SYNTAX_OCTETS
                                        Dim tmpVar As Snmp_pp.OctetStr = CType(valueStruc, Snmp_pp.OctetStr)
                                        swValue = CType(swValue, String)
                                        ' Only ifPhysAddress is rendered as hex. Every other octet
                                        ' string, such as ifDescr, ifName or ifAlias, goes through
                                        ' OctetStr.ToString.
                                        If ifStruct(q) = "1.3.6.1.2.1.2.2.1.6" Then
                                            ' ifPhysAddress
                                            Dim data() As Byte = tmpVar.Bytes
                                            Dim strVal As String
                                            Dim s As Integer
                                            swValue = ""
                                            strVal = ""
                                            ' Each byte becomes two uppercase hex digits followed
                                            ' by a colon. For example, bytes 0x00, 0x1A, 0x2B give
                                            ' "00:1A:2B:", because Hex(0) is "0" and is padded to
                                            ' "00".
                                            For s = 0 To data.Length - 1
                                                strVal = Hex(data(s))
                                                If strVal.Length <> 2 Then
                                                    strVal = "0" & strVal
                                                End If
                                                swValue = swValue & strVal & ":"
                                            Next
                                            ' This removes the trailing colon. An empty address
                                            ' leaves length 0, so Left gets -1 and throws, and the
                                            ' catch below turns the value into Nothing.
                                            swValue = Microsoft.VisualBasic.Left(swValue, Microsoft.VisualBasic.Len(swValue) - 1)
                                        Else
                                            swValue = tmpVar.ToString
                                        End If

                                    Case Snmp_pp.SmiSyntax.SMI_SYNTAX_TIME_TICKS
                                        Dim tmpVar As Snmp_pp.TimeTicks = CType(valueStruc, Snmp_pp.TimeTicks)
                                        swValue = CLng(swValue)
                                        swValue = tmpVar.ValueAsInt64
                                End Select
                            Catch ex As Exception
                                ' Nothing converts to 0 under CLng and CInt, so the numeric fields
                                ' of a failed column read as 0.
                                swValue = Nothing
                            End Try
                            ' The reply is dispatched by its base column OID. The Case strings
                            ' must match the ifStruct entries exactly.
                            Select Case CStr(ifStruct(q))
                                Case "1.3.6.1.2.1.2.2.1.1"
                                    OInterface.NodeIndex = CLng(swValue)
                                Case "1.3.6.1.2.1.2.2.1.2"
                                    OInterface.NodeDescr = CStr(swValue)
                                Case "1.3.6.1.2.1.2.2.1.3"
                                    OInterface.NodeType = CInt(swValue)
                                Case "1.3.6.1.2.1.2.2.1.4"
                                    OInterface.NodeMTU = CInt(swValue)
                                Case "1.3.6.1.2.1.2.2.1.5"
                                    OInterface.NodeSpeed = CLng(swValue)
                                Case "1.3.6.1.2.1.2.2.1.6"
                                    OInterface.NodePhysAddress = CStr(swValue)
                                Case "1.3.6.1.2.1.2.2.1.7"
                                    OInterface.NodeAdminStatus = CInt(swValue)
                                Case "1.3.6.1.2.1.2.2.1.8"
                                    OInterface.NodeOperStatus = CInt(swValue)
                                Case "1.3.6.1.2.1.2.2.1.9"
                                    ' ifLastChange is TimeTicks read as Int64. A failed read
                                    ' passes 0 to convertSysuptimeToStr.
                                    OInterface.NodeLastChange = convertSysuptimeToStr(CLng(swValue))
                                Case "1.3.6.1.2.1.31.1.1.1.1"
                                    ' The ifMIB columns are stored as an empty string rather than
                                    ' Nothing when their read failed.
                                    If Not IsNothing(swValue) Then
                                        OInterface.NodeIfName = CType(swValue, String)
                                    Else
                                        OInterface.NodeIfName = ""
                                    End If
                                Case "1.3.6.1.2.1.31.1.1.1.18"
                                    If Not IsNothing(swValue) Then
                                        OInterface.NodeIfAlias = CType(swValue, String)
                                    Else
                                        OInterface.NodeIfAlias = ""
                                    End If
                            End Select
                            ' This reset makes each column start from Nothing even if the next
                            ' conversion path never assigns it.
                            swValue = Nothing
                        Next
                        ' The row is added whatever its columns returned, so the list always has
                        ' one entry per index.
                        interfaces.Add(OInterface)
                    Next


                End If
                pduNumOfIf = Nothing
                result6 = Nothing
                ' Finally runs before control leaves, so the session is disposed before the caller
                ' receives the list.
                Return interfaces

            Catch ex As Exception
                ' The "SNMP" prefix marks failures inside the session stage. The session is
                ' disposed here, so the Finally check then finds Nothing and skips it.
                RaiseEvent ReturnError("Error in getSNMP_IfIndex - SNMP " & ipaddress, ex.Message)
                If Not IsNothing(snmpNode) Then
                    snmpNode.Dispose()
                    snmpNode = Nothing
                End If
            Finally
                If Not IsNothing(snmpNode) Then
                    snmpNode.Dispose()
                    snmpNode = Nothing
                End If
            End Try

            ' Reached only after the inner catch has already raised ReturnError.
            Return Nothing
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMP_IfIndex - Generel " & ipaddress, ex.Message)
            ' The "Generel" prefix distinguishes these failures from the session-stage ones above.
            Return Nothing
        End Try
    End Function


#End Region

End Class
