' Reads CPU load, memory and storage figures from Cisco agents, Cisco wireless controllers and
' Host Resources agents, walks the IP routing and IP-to-media address tables, and sets the MIB-II
' location, contact and name strings over SNMP. Cisco values are fetched by building an SNMPv1 Get
' directly with the Snmp_pp library, after copying the class-wide _GlobalTimeout and
' _GlobalRetries into the SnmpTarget defaults. The other readers delegate to SNMPGet,
' SNMPGetArray, WalkSubTree and the Host Resources helpers of the same partial class. Numeric
' readers report exceptions through the ReturnError event and return 0, while the storage reader
' and the writers report through an SNMP_Data Status and StatusText. Each writer opens its own
' Snmp session and disposes it in a Finally block whenever it was created.
Imports Microsoft.VisualBasic


Imports Org.Snmp
Imports Org.Snmp.Snmp_pp
Imports FGGeneral
Imports System.Collections


Partial Public Class SNMP_Info


#Region " EVENTS "

#End Region

#Region " DECLARES "

#End Region


    ''' <summary>
    ''' Reads one INTEGER from a Cisco agent with a single SNMPv1 Get on the fixed OID below and
    ''' returns it widened to Long. The response varbind is cast to SnmpInt32, so a reply of any
    ''' other type raises InvalidCastException. The inner Catch turns that into a ReturnError event,
    ''' and the function then yields 0, the value a Long function returns when it reaches End
    ''' Function without a Return.
    ''' </summary>
    Public Function getSNMPCiscoOldCPU5Min(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal OID As String) As Long
        Dim objSNMP As Snmp_pp.Snmp
        Dim objTarget As Snmp_pp.CTarget
        Dim objPduSet As Snmp_pp.Pdu
        Dim objOID As Snmp_pp.Oid
        Dim objVbCtl As Snmp_pp.Vb
        Dim objAddress As Snmp_pp.UdpAddress
        Dim objValue As SnmpInt32
        Dim objTargetVersion As SnmpVersion
        Dim intResult As Integer
        Dim result As Snmp_pp.Vb()

        Try



            ' The timeout and retries go into SnmpTarget's shared defaults before the CTarget is
            ' built, so the new target picks them up. Being shared, they also apply to targets
            ' that other methods create afterwards.
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            ' objSNMP starts as Nothing so the inner Catch can tell whether the session was ever
            ' constructed before it tries to dispose it.
            objSNMP = Nothing
            Try
                objSNMP = New Snmp_pp.Snmp(False)

                objAddress = New Snmp_pp.UdpAddress(IPAddress)
                objTargetVersion = Snmp_pp.SnmpVersion.VERSION1
                objTarget = New Snmp_pp.CTarget(objAddress, objTargetVersion, readcommunity, writecommunity)

                objOID = New Snmp_pp.Oid("1.3.6.1.4.1.9.2.1.58.0")
                objVbCtl = New Snmp_pp.Vb(objOID)
                objPduSet = New Snmp_pp.Pdu(Snmp_pp.PduType.Get, objOID)

                ' Only the first varbind of the response is read, which matches the single OID the
                ' Get carried.
                objValue = CType(objSNMP.Invoke(objPduSet, objTarget).Vbs(0).Value, SnmpInt32)

                ' The session is disposed here on success and in the inner Catch on failure, so it
                ' is released on both paths before the method returns.
                objSNMP.Dispose()
                objSNMP = Nothing
                objOID = Nothing
                objPduSet = Nothing
                Return objValue.Value

            Catch ex As Exception
                ' This inner handler covers address parsing, the request itself and the cast. The
                ' outer handler is left mainly with failures while setting the target defaults.
                RaiseEvent ReturnError("getSNMPCiscoOldCPU5Min - SNMP " & IPAddress, ex.Message)
                If IsNothing(objSNMP) = False Then
                    objSNMP.Dispose()
                    objSNMP = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoOldCPU5Min - Generel " & IPAddress, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the controller's reply parsed as Long. The third argument to SNMPGet is 5000. Any
    ''' non-numeric reply leaves Cpu at its default of 0, so 0 stands for both a real zero and no
    ''' usable data.
    ''' </summary>
    Public Function getSNMPCiscoWLC_CPU(ByVal IPAddress As String, ByVal readcommunity As String, ByVal version As Integer) As Long
        Try


            Dim Cpu As Long
            Dim Value As String
            Value = SNMPGet(IPAddress, readcommunity, version, "1.3.6.1.4.1.14179.1.1.5.1.0", 5000)

            If IsNumeric(Value) = True Then
                Cpu = CLng(Value)
            End If


            Return Cpu

        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoWLC_CPU - Generel " & IPAddress, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as getSNMPCiscoWLC_CPU with a different OID. A reply of "524288" returns 524288
    ''' unscaled, unlike the Windows memory readers, which multiply by 1024.
    ''' </summary>
    Public Function getSNMPCiscoWLC_TotalMem(ByVal IPAddress As String, ByVal readcommunity As String, ByVal version As Integer) As Long
        Try


            Dim TotalMem As Long
            Dim Value As String
            Value = SNMPGet(IPAddress, readcommunity, version, "1.3.6.1.4.1.14179.1.1.5.2.0", 5000)
            If IsNumeric(Value) = True Then
                TotalMem = CLng(Value)
            End If


            Return TotalMem
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoWLC_TotalMem - Generel " & IPAddress, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Together with getSNMPCiscoWLC_TotalMem, this lets a caller derive used memory. For example,
    ''' a total of 524288 minus a free value of 131072 gives 393216 in the agent's units.
    ''' </summary>
    Public Function getSNMPCiscoWLC_FreeMem(ByVal IPAddress As String, ByVal readcommunity As String, ByVal version As Integer) As Long
        Try
            Dim FreeMem As Long
            Dim Value As String
            Value = SNMPGet(IPAddress, readcommunity, version, "1.3.6.1.4.1.14179.1.1.5.3.0", 5000)

            If IsNumeric(Value) = True Then
                FreeMem = CLng(Value)
            End If


            Return FreeMem
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoWLC_FreeMem - Generel " & IPAddress, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Averages the per-processor values returned by getHostRessources_CPU_OIDS. For loads 10, 30
    ''' and 50, the sum is 90, and 90 / 3 returns 30.
    ''' </summary>
    Public Function getSNMPWindowsCPU1Min(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal version As Integer) As Long
        Dim miscollection As FGGeneral.SNMPWalkCollection
        Dim Value As Long

        Try
            miscollection = getHostRessources_CPU_OIDS(IPAddress, readcommunity, version)

            For Each data As FGGeneral.SNMP_Walk_Data In miscollection

                Value += data.Value
            Next
            ' The / operator produces a Double, and assigning it back to the Long rounds with
            ' banker's rounding. For example, 25 / 2 = 12.5 becomes 12, while 35 / 2 = 17.5
            ' becomes 18.
            Value = Value / miscollection.Count

            Return Value
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPWindowsCPU1Min - Generel " & IPAddress, ex.Message)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same single-Get flow as getSNMPCiscoOldCPU5Min, except the reply is expected as a Gauge32,
    ''' so any other reply type fails the cast and yields 0 after ReturnError.
    ''' </summary>
    Public Function getSNMPCiscoMemUsed(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal OID As String) As Long
        Dim objSNMP As Snmp_pp.Snmp
        Dim objTarget As Snmp_pp.CTarget
        Dim objPduSet As Snmp_pp.Pdu
        Dim objOID As Snmp_pp.Oid
        Dim objVbCtl As Snmp_pp.Vb
        Dim objAddress As Snmp_pp.UdpAddress
        Dim objValue As Snmp_pp.Gauge32
        Dim objTargetVersion As SnmpVersion
        Dim intResult As Integer
        Dim result As Snmp_pp.Vb()

        Try


            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            objSNMP = Nothing
            Try
                objSNMP = New Snmp_pp.Snmp(False)

                objAddress = New Snmp_pp.UdpAddress(IPAddress)
                objTargetVersion = Snmp_pp.SnmpVersion.VERSION1
                objTarget = New Snmp_pp.CTarget(objAddress, objTargetVersion, readcommunity, writecommunity)

                objOID = New Snmp_pp.Oid("1.3.6.1.4.1.9.9.48.1.1.1.5.1")
                objVbCtl = New Snmp_pp.Vb(objOID)
                objPduSet = New Snmp_pp.Pdu(Snmp_pp.PduType.Get, objOID)

                objValue = CType(objSNMP.Invoke(objPduSet, objTarget).Vbs(0).Value, Snmp_pp.Gauge32)

                objSNMP.Dispose()
                objSNMP = Nothing
                objOID = Nothing
                objPduSet = Nothing
                Dim xMem As Long
                ' The Gauge32 is viewed as SnmpUInt32 and read with ValueAsInt64, so unsigned
                ' readings above 2147483647 stay positive. For example, 3000000000 comes back as
                ' 3000000000 instead of wrapping negative.
                xMem = CType(objValue, SnmpUInt32).ValueAsInt64
                Return xMem

            Catch ex As Exception
                RaiseEvent ReturnError("getSNMPCiscoMemUsed - SNMP " & IPAddress, ex.Message)
                If IsNothing(objSNMP) = False Then
                    objSNMP.Dispose()
                    objSNMP = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoMemUsed - Generel " & IPAddress, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Single SNMPv1 Get of a Cisco INTEGER cast to SnmpInt32. A caller can pair it with
    ''' getSNMPCiscoOldMemTotal to compute the used share; a failure of either call shows up as 0.
    ''' </summary>
    Public Function getSNMPCiscoOldMemFree(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal OID As String) As Long
        Dim objSNMP As Snmp_pp.Snmp
        Dim objTarget As Snmp_pp.CTarget
        Dim objPduSet As Snmp_pp.Pdu
        Dim objOID As Snmp_pp.Oid
        Dim objVbCtl As Snmp_pp.Vb
        Dim objAddress As Snmp_pp.UdpAddress
        Dim objValue As Snmp_pp.SnmpInt32
        Dim objTargetVersion As SnmpVersion
        Dim intResult As Integer
        Dim result As Snmp_pp.Vb()


        Try


            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            objSNMP = Nothing
            Try
                objSNMP = New Snmp_pp.Snmp(False)

                objAddress = New Snmp_pp.UdpAddress(IPAddress)
                objTargetVersion = Snmp_pp.SnmpVersion.VERSION1

                objTarget = New Snmp_pp.CTarget(objAddress, objTargetVersion, readcommunity, writecommunity)


                objOID = New Snmp_pp.Oid("1.3.6.1.4.1.9.2.1.8.0")
                objVbCtl = New Snmp_pp.Vb(objOID)
                objPduSet = New Snmp_pp.Pdu(Snmp_pp.PduType.Get, objOID)

                objValue = CType(objSNMP.Invoke(objPduSet, objTarget).Vbs(0).Value, Snmp_pp.SnmpInt32)

                objSNMP.Dispose()
                objSNMP = Nothing
                objOID = Nothing
                objPduSet = Nothing

                Return objValue.Value

            Catch ex As Exception

                RaiseEvent ReturnError("getSNMPCiscoOldMemFree - SNMP " & IPAddress, ex.Message)
                If IsNothing(objSNMP) = False Then
                    objSNMP.Dispose()
                    objSNMP = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoOldMemFree - Generel " & IPAddress, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as getSNMPCiscoOldMemFree against another fixed OID, returning the SnmpInt32 value
    ''' widened to Long, or 0 after a ReturnError event.
    ''' </summary>
    Public Function getSNMPCiscoOldMemTotal(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal OID As String) As Long
        Dim objSNMP As Snmp_pp.Snmp
        Dim objTarget As Snmp_pp.CTarget
        Dim objPduSet As Snmp_pp.Pdu
        Dim objOID As Snmp_pp.Oid
        Dim objVbCtl As Snmp_pp.Vb
        Dim objAddress As Snmp_pp.UdpAddress
        Dim objValue As Snmp_pp.SnmpInt32
        Dim objTargetVersion As SnmpVersion
        Dim intResult As Integer
        Dim result As Snmp_pp.Vb()


        Try


            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            objSNMP = Nothing
            Try
                objSNMP = New Snmp_pp.Snmp(False)

                objAddress = New Snmp_pp.UdpAddress(IPAddress)
                objTargetVersion = Snmp_pp.SnmpVersion.VERSION1

                objTarget = New Snmp_pp.CTarget(objAddress, objTargetVersion, readcommunity, writecommunity)


                objOID = New Snmp_pp.Oid("1.3.6.1.4.1.9.3.6.6.0")
                objVbCtl = New Snmp_pp.Vb(objOID)
                objPduSet = New Snmp_pp.Pdu(Snmp_pp.PduType.Get, objOID)

                objValue = CType(objSNMP.Invoke(objPduSet, objTarget).Vbs(0).Value, Snmp_pp.SnmpInt32)

                objSNMP.Dispose()
                objSNMP = Nothing
                objOID = Nothing
                objPduSet = Nothing

                Return objValue.Value

            Catch ex As Exception

                RaiseEvent ReturnError("getSNMPCiscoOldMemTotal - SNMP " & IPAddress, ex.Message)
                If IsNothing(objSNMP) = False Then
                    objSNMP.Dispose()
                    objSNMP = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoOldMemTotal - Generel " & IPAddress, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds up every numeric entry from getHostRessourcesMemForProc and skips the rest, then scales
    ''' the total by 1024. Entries "2048", "n/a" and "512" give 2560 * 1024 = 2621440. An empty
    ''' collection gives 0.
    ''' </summary>
    Public Function getSNMPWindowsMemUsed(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal Version As Integer) As Long
        Dim miscollection As FGGeneral.SNMPWalkCollection
        Dim TotalMem As Long

        Try
            miscollection = New FGGeneral.SNMPWalkCollection
            miscollection = getHostRessourcesMemForProc(IPAddress, readcommunity, Version)

            For Each data As FGGeneral.SNMP_Walk_Data In miscollection

                ' The IsNumeric guard keeps one unparsable entry from throwing and discarding the
                ' whole sum through the Catch.
                If IsNumeric(data.Value) = True Then

                    TotalMem += CType(data.Value, Long)

                End If

            Next

            Return TotalMem * 1024
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPWindowsMemUsed - Generel " & IPAddress, ex.Message)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Reads hrMemorySize from the Host Resources MIB, which that standard defines in kilobytes;
    ''' the 1024 factor converts to bytes. For example, 4194304 becomes 4294967296, which still fits
    ''' the Long result.
    ''' </summary>
    Public Function getSNMPWindowsMemTotal(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal Version As Integer) As Long
        Try


            Dim Value As String


            Value = SNMPGet(IPAddress, readcommunity, Version, "1.3.6.1.2.1.25.2.2.0", 5000)

            If IsNumeric(Value) = True Then
                Return CType(Value, Long) * 1024
            Else

                ' A non-numeric first reply gets a second attempt with 10000 instead of 5000 as
                ' the SNMPGet argument. Only when both replies are non-numeric does the method
                ' return 0, and no ReturnError is raised in that case.
                Value = SNMPGet(IPAddress, readcommunity, Version, "1.3.6.1.2.1.25.2.2.0", 10000)

                If IsNumeric(Value) = True Then
                    Return CType(Value, Long) * 1024
                Else
                    Return 0
                End If
            End If


        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPWindowsMemTotal - Generel " & IPAddress, ex.Message)
            Return 0
        End Try


    End Function


    ''' <summary>
    ''' Same single-Get flow as getSNMPCiscoMemUsed on a neighbouring fixed OID. The reply must be a
    ''' Gauge32 and is read unsigned through ValueAsInt64.
    ''' </summary>
    Public Function getSNMPCiscoMemFree(ByVal IPAddress As String, ByVal readcommunity As String, ByVal writecommunity As String, ByVal OID As String) As Long
        Dim objSNMP As Snmp_pp.Snmp
        Dim objTarget As Snmp_pp.CTarget
        Dim objPduSet As Snmp_pp.Pdu
        Dim objOID As Snmp_pp.Oid
        Dim objVbCtl As Snmp_pp.Vb
        Dim objAddress As Snmp_pp.UdpAddress
        Dim objValue As Snmp_pp.Gauge32
        Dim objTargetVersion As SnmpVersion
        Dim intResult As Integer
        Dim result As Snmp_pp.Vb()

        Try
            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries


            objSNMP = Nothing
            Try

                objSNMP = New Snmp_pp.Snmp(False)
                objAddress = New Snmp_pp.UdpAddress(IPAddress)
                objTargetVersion = Snmp_pp.SnmpVersion.VERSION1


                objTarget = New Snmp_pp.CTarget(objAddress, objTargetVersion, readcommunity, writecommunity)


                objOID = New Snmp_pp.Oid("1.3.6.1.4.1.9.9.48.1.1.1.6.1")
                objVbCtl = New Snmp_pp.Vb(objOID)
                objPduSet = New Snmp_pp.Pdu(Snmp_pp.PduType.Get, objOID)

                objValue = CType(objSNMP.Invoke(objPduSet, objTarget).Vbs(0).Value, Snmp_pp.Gauge32)

                objSNMP.Dispose()
                objSNMP = Nothing
                objOID = Nothing
                objPduSet = Nothing
                Dim xMem As Long
                xMem = CType(objValue, SnmpUInt32).ValueAsInt64
                Return xMem
            Catch ex As Exception

                RaiseEvent ReturnError("getSNMPCiscoMemFree - SNMP " & IPAddress, ex.Message)
                If IsNothing(objSNMP) = False Then
                    objSNMP.Dispose()
                    objSNMP = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError("Error in getSNMPCiscoMemFree - Generel " & IPAddress, ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fetches one row of the Host Resources hrStorageTable in a single SNMPGetArray call. On
    ''' success, Value holds three strings in a fixed order: allocation unit size, storage size in
    ''' units, and units used. OID is set to StorageIndex on every path this method builds itself.
    ''' </summary>
    Public Function getHostRessourcesStorageUsed(ByVal ipaddress As String, ByVal community As String, ByVal version As String, ByVal StorageIndex As Integer) As SNMP_Data

        Dim retvalue As SNMP_Data
        Dim collection As ArrayList
        Dim data As SNMP_Data_Value
        Dim item As SNMP_Data
        retvalue = New SNMP_Data


        Try

            collection = New ArrayList

            ' Each column OID gets StorageIndex appended as the row suffix. For example, index 3
            ' produces 1.3.6.1.2.1.25.2.3.1.4.3, then .5.3 and .6.3.
            data = New SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.4." & StorageIndex, SNMP_DataType.Value, Nothing)
            collection.Add(data)

            data = New SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.5." & StorageIndex, SNMP_DataType.Value, Nothing)
            collection.Add(data)

            data = New SNMP_Data_Value("1.3.6.1.2.1.25.2.3.1.6." & StorageIndex, SNMP_DataType.Value, Nothing)
            collection.Add(data)

            ' CInt converts the version string here. A non-numeric version throws and ends in the
            ' Catch with Status False.
            item = SNMPGetArray(ipaddress, community, CInt(version), collection, 10000, 3)

            If IsNothing(item) = False Then
                If item.Status = True Then
                    Dim mylist As ArrayList = New ArrayList
                    Dim vbArray As Vb()
                    ' The varbind indexes follow the order the OIDs were added. With units "4096",
                    ' size "1000" and used "250", a caller can compute 250 * 4096 = 1024000 bytes
                    ' used out of 4096000.
                    vbArray = CType(item.Value, Vb())

                    mylist.Add(vbArray(0).Value.ToString)
                    mylist.Add(vbArray(1).Value.ToString)
                    mylist.Add(vbArray(2).Value.ToString)

                    retvalue.OID = StorageIndex
                    retvalue.Value = mylist
                    retvalue.StatusText = "OK"
                    retvalue.Status = True
                    Return retvalue

                Else
                    ' A failed item is passed back exactly as SNMPGetArray returned it, without
                    ' OID being set to StorageIndex.
                    Return item
                End If
            Else
                ' A Nothing result is reported as "No data", which is kept distinct from the
                ' exception path below.
                retvalue.OID = StorageIndex
                retvalue.StatusText = "No data"
                retvalue.Status = False
                Return retvalue
            End If


        Catch ex As Exception
            retvalue.OID = StorageIndex
            retvalue.StatusText = "Error in getHostRessourvesStorageUsed " & ex.Message
            retvalue.Status = False
            Return retvalue
        End Try

    End Function


    ''' <summary>
    ''' Walks the MIB-II ipRouteTable subtree and returns WalkSubTree's collection unchanged.
    ''' Nothing is returned only when an exception escapes, without raising ReturnError.
    ''' </summary>
    Public Function getSNMPipRoute(ByVal ipaddress As String, ByVal community As String, ByVal version As Integer) As FGGeneral.SNMPWalkCollection

        Try

            Dim retarray As SNMPWalkCollection
            retarray = New SNMPWalkCollection

            Return WalkSubTree(ipaddress, community, version, "1.3.6.1.2.1.4.21")

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Walks the MIB-II ipNetToMediaTable subtree, which maps IP addresses to media addresses, and
    ''' returns Nothing if an exception escapes.
    ''' </summary>
    Public Function getSNMPipNetToMediaTable(ByVal ipaddress As String, ByVal community As String, ByVal version As Integer) As FGGeneral.SNMPWalkCollection

        Try

            Dim retarray As SNMPWalkCollection
            retarray = New SNMPWalkCollection

            Return WalkSubTree(ipaddress, community, version, "1.3.6.1.2.1.4.22")

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Wraps the raw value in Snmp_pp TimeTicks, which count hundredths of a second, and uses its
    ''' ToString as the text. For example, 8640000 ticks is one day. The method returns Nothing if
    ''' that conversion throws.
    ''' </summary>
    Public Function convertSysuptimeToStr(ByVal Sysuptime As Long) As String
        Try


            Dim myTimeTicks As New Org.Snmp.Snmp_pp.TimeTicks(Sysuptime)
            Return myTimeTicks.ToString

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sets MIB-II sysLocation to Value with a single SNMPv1 Set. Success or failure comes back in
    ''' the SNMP_Data Status, with the exception message appended to StatusText on failure.
    ''' </summary>
    Public Function WriteSNMPLocation(ByVal IPAddress As String, ByVal readCommunity As String, ByVal WriteCommunity As String, ByVal Value As String) As SNMP_Data

        Dim s As Snmp_pp.Snmp = Nothing

        Try

            s = New Snmp_pp.Snmp(False)

            Dim addr As New Snmp_pp.UdpAddress(IPAddress)
            Dim v As SnmpVersion = SnmpVersion.VERSION1
            Dim target As New CTarget(addr, v, readCommunity, WriteCommunity)

            Dim myOid As New Oid("1.3.6.1.2.1.1.6.0")
            Dim myOctetStr As New OctetStr(Value)
            Dim myVb As New Vb(myOid, myOctetStr)
            ' The Set PDU carries one varbind holding the new text as an OctetStr under the
            ' sysLocation instance OID.
            Dim pdu As New Pdu(PduType.Set, myVb)

            ' Success is reported as soon as Invoke returns without throwing, because the response
            ' PDU is not read.
            s.Invoke(pdu, target)

            Dim retData As SNMP_Data = New SNMP_Data
            retData.StatusText = "SNMP Set Succesfully"
            retData.Status = True
            Return retData

        Catch ex As Exception
            Dim retData As SNMP_Data = New SNMP_Data
            retData.StatusText = "SNMP Failed to set value on device " & ex.Message
            retData.Status = False
            Return retData
        Finally
            ' Runs on both the success and failure paths. s is still Nothing only if the Snmp
            ' constructor itself threw.
            If IsNothing(s) = False Then
                s.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sets MIB-II sysContact to Value, using the same session, target, Set and Finally-dispose
    ''' sequence as WriteSNMPLocation.
    ''' </summary>
    Public Function WriteSNMPContact(ByVal IPAddress As String, ByVal readCommunity As String, ByVal WriteCommunity As String, ByVal Value As String) As SNMP_Data

        Dim retData As SNMP_Data
        Dim s As Snmp_pp.Snmp = Nothing

        Try

            s = New Snmp_pp.Snmp(False)

            Dim addr As New Snmp_pp.UdpAddress(IPAddress)
            Dim v As SnmpVersion = SnmpVersion.VERSION1
            Dim target As New CTarget(addr, v, readCommunity, WriteCommunity)

            Dim myOid As New Oid("1.3.6.1.2.1.1.4.0")
            Dim myOctetStr As New OctetStr(Value)
            Dim myVb As New Vb(myOid, myOctetStr)
            Dim pdu As New Pdu(PduType.Set, myVb)

            s.Invoke(pdu, target)

            retData = New SNMP_Data
            retData.StatusText = "SNMP Set Succesfully"
            retData.Status = True
            Return retData

        Catch ex As Exception
            retData = New SNMP_Data
            retData.StatusText = "SNMP Failed to set value on device " & ex.Message
            retData.Status = False
            Return retData
        Finally
            If IsNothing(s) = False Then
                s.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sets MIB-II sysName to Value in the same way. Status True means only that Invoke returned
    ''' without an exception.
    ''' </summary>
    Public Function WriteSNMPSysName(ByVal IPAddress As String, ByVal readCommunity As String, ByVal WriteCommunity As String, ByVal Value As String) As SNMP_Data

        Dim s As Snmp_pp.Snmp = Nothing

        Try

            s = New Snmp_pp.Snmp(False)

            Dim addr As New Snmp_pp.UdpAddress(IPAddress)
            Dim v As SnmpVersion = SnmpVersion.VERSION1
            Dim target As New CTarget(addr, v, readCommunity, WriteCommunity)

            Dim myOid As New Oid("1.3.6.1.2.1.1.5.0")
            Dim myOctetStr As New OctetStr(Value)
            Dim myVb As New Vb(myOid, myOctetStr)
            Dim pdu As New Pdu(PduType.Set, myVb)

            s.Invoke(pdu, target)

            Dim retData As SNMP_Data = New SNMP_Data
            retData.StatusText = "SNMP Set Succesfully"
            retData.Status = True
            Return retData

        Catch ex As Exception
            Dim retData As SNMP_Data = New SNMP_Data
            retData.StatusText = "SNMP Failed to set value on device " & ex.Message
            retData.Status = False
            Return retData
        Finally
            If IsNothing(s) = False Then
                s.Dispose()
            End If
        End Try

    End Function


End Class
