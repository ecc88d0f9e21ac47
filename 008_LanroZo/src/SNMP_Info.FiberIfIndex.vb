' Reads per-interface status from a device over SNMP v1 and returns one
' SNMP_IfIndexOperationalStatus object per interface index. getSNMP_InterfaceIndexNumber first
' supplies the list of interface indexes. The scalar ifNumber is then queried once as a gate. For
' each index, every column OID is fetched with its own Get and decoded by its SMI syntax. Each
' decoded value is then copied into the matching property. Failures of single Gets only blank one
' field, while any other failure raises ReturnError and yields Nothing.
Imports Org.Snmp
Imports Org.Snmp.Snmp_pp
Imports FGGeneral


Partial Public Class SNMP_Info


#Region "Snmp functions"

#Region "Status oid's on Fiber interfaces"


#End Region

    ''' <summary>
    ''' This function overwrites the Global snmp setting where it can be choosen which snmp string should be used to communnicate with this node.
    ''' The oid used is ifIndex an OID that will be present on every device
    ''' </summary>
    ''' <param name="ipaddress">The ipaddress to contact</param>
    ''' <param name="readcommunity">The readcommunity to be used</param>
    ''' <param name="writeCommunity">The writecommunity, that's used in this class now</param>
    ''' <remarks></remarks>
    Public Function getSNMP_FiberIfIndex(ByVal ipaddress As String, ByVal readcommunity As String, ByVal writeCommunity As String) As ArrayList
        ' The outer Try only catches failures outside the inner block, such as setting the timeout
        ' defaults. Errors in the inner block are handled by its own catch, so its message says
        ' "Generel" instead of "SNMP".
        Try

            ' The class-wide timeout and retry values are set before the session and target below
            ' are created.
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            Dim snmpsession As Snmp_pp.Snmp = Nothing
            Try
                'First get all the iFindexes
                'Create the new SnmpObj, the true/false is the IPV6 true/false setting...true=IPV6
                Dim return_ArrayList As ArrayList = Nothing 'This is the returnvalue

                'When answer is back on first query then do the second round

                'Set up the with IfIndex as key and value a list of value
                Dim ifIndex As ArrayList = New ArrayList
                ifIndex = getSNMP_InterfaceIndexNumber(ipaddress, readcommunity, writeCommunity)

                Dim nodeOids As ArrayList = New ArrayList

                nodeOids.Add("1.3.6.1.2.1.2.2.1.1") 'Noderowindex
                nodeOids.Add("1.3.6.1.2.1.2.2.1.2") 'Descr
                nodeOids.Add("1.3.6.1.2.1.2.2.1.3") 'if type
                nodeOids.Add("1.3.6.1.2.1.2.2.1.4") 'mtu
                nodeOids.Add("1.3.6.1.2.1.2.2.1.5") 'speed
                nodeOids.Add("1.3.6.1.2.1.2.2.1.6") 'Mac address
                nodeOids.Add("1.3.6.1.2.1.2.2.1.7") 'admin status
                nodeOids.Add("1.3.6.1.2.1.2.2.1.8") 'Oper Status
                nodeOids.Add("1.3.6.1.2.1.2.2.1.9") 'Last change
                nodeOids.Add("1.3.6.1.2.1.31.1.1.1.1") 'ifName
                nodeOids.Add("1.3.6.1.2.1.31.1.1.1.18") 'AliasName

                snmpsession = New Snmp_pp.Snmp(False)
                Dim peer As New UdpAddress(ipaddress)
                ' Version 1 is hard-wired, so the read and write communities are the only
                ' credentials sent.
                Dim proxyVers As Snmp_pp.SnmpVersion = Snmp_pp.SnmpVersion.ver1
                Dim ctarget As New Snmp_pp.CTarget(peer, proxyVers, readcommunity, writeCommunity)

                ' The ifNumber instance is read only to decide whether any interface rows are
                ' fetched at all; its value is not used as a loop bound.
                Dim oid As New Oid("1.3.6.1.2.1.2.1.0")
                Dim result1 As New Vb(oid)

                Dim pdu2 As New Snmp_pp.Pdu(Snmp_pp.PduType.Get, oid)
                Dim nodeInfoPdu2 As Snmp_pp.Pdu = Nothing
                Try
                    ' A failure here is rethrown to the enclosing catch rather than treated like a
                    ' single missing value.
                    nodeInfoPdu2 = snmpsession.Invoke(pdu2, ctarget)
                Catch ex As Exception
                    Throw
                End Try

                ' A failed ifNumber query is rethrown, so the outer catch raises ReturnError with
                ' the real message and the function returns Nothing. If the device reports zero interfaces, return_ArrayList stays Nothing,
                ' so Nothing is returned with no error event.
                If CType(nodeInfoPdu2.Vbs(0).Value, Snmp_pp.SnmpInt32).Value > 0 Then
                    return_ArrayList = New ArrayList
                    Dim MaxDevices As Integer
                    For MaxDevices = 0 To ifIndex.Count - 1
                        Dim tmpObj As New SNMP_IfIndexOperationalStatus
                        Dim SearchIndex As Integer = CType(ifIndex.Item(MaxDevices), Integer)
                        Dim loop1 As Integer
                        For loop1 = 0 To nodeOids.Count - 1
                            ' The column OID is extended with the interface index to address one
                            ' table cell. For example, speed for index 3 becomes
                            ' "1.3.6.1.2.1.2.2.1.5.3".
                            Dim NewOidStr As String = CType(nodeOids.Item(loop1) & "." & SearchIndex, String)

                            Dim oid1 As New Oid(NewOidStr)
                            Dim result As New Vb(oid1)
                            Dim pdu1 As New Snmp_pp.Pdu(Snmp_pp.PduType.Get, oid1)

                            Dim returnValue1 As Object = Nothing

                            Try
                                ' One round trip is made per cell, so an interface costs eleven
                                ' Gets and the call costs eleven times the index count.
                                Dim nodeinfopdu1 As Snmp_pp.Pdu = snmpsession.Invoke(pdu1, ctarget)

                                Dim returnSnmpValue As Snmp_pp.SnmpSyntax = nodeinfopdu1.Vbs(0).Value
                                ' Numeric syntaxes are widened to Long, except INTEGER32, which
                                ' stays Integer. NULL_VALUE, OBJECT_IDENTIFIER and any unlisted
                                ' syntax leave returnValue1 as Nothing.
                                Select Case returnSnmpValue.SmiSyntax
                                    Case SmiSyntax.COUNTER32
                                        Dim val As Counter32 = CType(returnSnmpValue, Counter32)
                                        returnValue1 = CType(returnValue1, Long)
                                        returnValue1 = val.ValueAsInt64
                                    Case SmiSyntax.COUNTER64
                                        Dim val As Counter64 = CType(returnSnmpValue, Counter64)
                                        returnValue1 = CType(returnValue1, Long)
                                        returnValue1 = val.ValueAsInt64
                                    Case SmiSyntax.GAUGE32
                                        Dim val As Gauge32 = CType(returnSnmpValue, Gauge32)
                                        returnValue1 = CType(returnValue1, Long)
                                        returnValue1 = val.ValueAsInt64
                                    Case SmiSyntax.INTEGER32
                                        Dim val As SnmpInt32 = CType(returnSnmpValue, SnmpInt32)
                                        returnValue1 = CType(returnValue1, Integer)
                                        returnValue1 = val.Value
                                    Case SmiSyntax.IPADDRESS
                                        Dim val As IpAddress = CType(returnSnmpValue, IpAddress)
                                        returnValue1 = CType(returnValue1, String)
                                        returnValue1 = val.ToString
                                    Case SmiSyntax.OCTET_STRING
                                        Dim val As OctetStr = CType(returnSnmpValue, OctetStr)
                                        returnValue1 = CType(returnValue1, String)
                                        If nodeOids.Item(loop1) = "1.3.6.1.2.1.2.2.1.6" Then 'This is a macaddres and needs to be converted ito the cisco format
                                            Dim HexArray() As Byte = val.Bytes()
                                            returnValue1 = ""
                                            Dim HexStr As String = ""
                                            ' Each byte becomes two uppercase hex digits followed
                                            ' by a colon. For example, bytes 0, 26, 171 give "0:",
                                            ' then "1A:", then "AB:", and padding turns the first
                                            ' into "00:".
                                            For loophex As Integer = 0 To (HexArray.Length - 1)
                                                HexStr = Hex(HexArray(loophex))

                                                If HexStr.Length <> 2 Then
                                                    HexStr = "0" & HexStr
                                                End If
                                                returnValue1 = returnValue1 & HexStr & ":"
                                            Next
                                            ' The trailing colon is cut off, so the result is
                                            ' "00:1A:AB".
                                            returnValue1 = Left(CType(returnValue1, String), Len(returnValue1) - 1)
                                        Else
                                            returnValue1 = val.ToString
                                        End If

                                    Case SmiSyntax.TIMETICKS
                                        Dim val As TimeTicks = CType(returnSnmpValue, TimeTicks)
                                        returnValue1 = CType(returnValue1, Long)
                                        returnValue1 = val.ValueAsInt64
                                    Case SmiSyntax.NULL_VALUE
                                        'Do nothing

                                    Case SmiSyntax.OBJECT_IDENTIFIER
                                        'Do nothing

                                End Select
                            Catch ee As Exception
                                ' A failed or undecodable Get blanks only this cell; the loop goes
                                ' on with the next column.
                                returnValue1 = Nothing

                            End Try

                            ' A Nothing value converts to 0 for the numeric properties and stays
                            ' Nothing for NodeDescr and NodePhysAddress. Only ifName and ifAlias
                            ' are forced to an empty string.
                            Select Case CType(nodeOids.Item(loop1), String)
                                Case "1.3.6.1.2.1.2.2.1.1"  '1.3.6.1.2.1.2.2.1.<IfIndex>
                                    ' NodeIndex is taken from the device's reply, not from
                                    ' SearchIndex. It therefore reads 0 when that Get failed.
                                    tmpObj.NodeIndex = CType(returnValue1, Long)
                                Case "1.3.6.1.2.1.2.2.1.2"
                                    tmpObj.NodeDescr = CType(returnValue1, String)
                                Case "1.3.6.1.2.1.2.2.1.3"
                                    tmpObj.NodeType = CType(returnValue1, Integer)
                                Case "1.3.6.1.2.1.2.2.1.4"
                                    tmpObj.NodeMTU = CType(returnValue1, Integer)
                                Case "1.3.6.1.2.1.2.2.1.5"
                                    tmpObj.NodeSpeed = CType(returnValue1, Long)
                                Case "1.3.6.1.2.1.2.2.1.6"
                                    tmpObj.NodePhysAddress = CType(returnValue1, String)
                                Case "1.3.6.1.2.1.2.2.1.7"
                                    tmpObj.NodeAdminStatus = CType(returnValue1, Integer)
                                Case "1.3.6.1.2.1.2.2.1.8"
                                    tmpObj.NodeOperStatus = CType(returnValue1, Integer)
                                Case "1.3.6.1.2.1.2.2.1.9"
                                    ' A failed ifLastChange read reaches convertSysuptimeToStr as
                                    ' 0.
                                    tmpObj.NodeLastChange = convertSysuptimeToStr(CType(returnValue1, Long))
                                Case "1.3.6.1.2.1.31.1.1.1.1"
                                    If Not IsNothing(returnValue1) Then
                                        tmpObj.NodeIfName = CType(returnValue1, String)
                                    Else
                                        tmpObj.NodeIfName = ""
                                    End If
                                Case "1.3.6.1.2.1.31.1.1.1.18"
                                    If Not IsNothing(returnValue1) Then
                                        tmpObj.NodeIfAlias = CType(returnValue1, String)
                                    Else
                                        tmpObj.NodeIfAlias = ""
                                    End If

                            End Select
                            returnValue1 = Nothing
                        Next
                        return_ArrayList.Add(tmpObj)
                    Next
                End If

                pdu2 = Nothing
                nodeInfoPdu2 = Nothing

                Return return_ArrayList
            Catch ex As Exception
                ' The event names getSNMP_IfIndex, not this function, so log searches must use
                ' that text. Execution then falls through to the Return Nothing after the Finally.
                RaiseEvent ReturnError("Error in getSNMP_IfIndex - SNMP " & ipaddress, ex.Message)
                If Not IsNothing(snmpsession) Then
                    snmpsession.Dispose()
                    snmpsession = Nothing
                End If
            Finally
                ' This covers the success path; after the catch has run, snmpsession is already
                ' Nothing and nothing is disposed twice.
                If Not IsNothing(snmpsession) Then
                    snmpsession.Dispose()
                    snmpsession = Nothing
                End If
            End Try
            Return Nothing
        Catch ex As Exception
            ' Callers cannot tell this path from a device with zero interfaces except by the
            ' ReturnError event, because both return Nothing.
            RaiseEvent ReturnError("Error in getSNMP_IfIndex - Generel " & ipaddress, ex.Message)
            Return Nothing
        End Try
    End Function

#End Region

End Class
