' Queries SNMP agents for single MIB-II system values (uptime, description, object ID and contact)
' and maps an OID to an enterprise name. Each query opens a new Snmp session and builds a CTarget.
' It sends one Get PDU, converts the first returned variable binding to the expected SMI type, and
' disposes the session before returning. Results reach callers as return values or SNMP_Data
' records and through the class events. Failures are caught and reported through ReturnError,
' ReturnSNMPUptimeError or a False status rather than thrown. The class-wide SNMP_TimeOut and
' SNMP_Retry values feed only getSNMP_SysDescr and getSNMP_Syscontact.
#Region "Imports"

Imports System.Diagnostics.Eventing.Reader
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports Org.Snmp
Imports Org.Snmp.Snmp_pp
Imports FGGeneral


#End Region

Partial Public Class SNMP_Info

    ''' <summary>
    ''' Callers subscribe to these to receive results and failures, because the query methods raise
    ''' events instead of throwing. get_snmpuptime also sends its round-trip time through
    ''' ReturnError as an informational message.
    ''' </summary>
    Public Event ReturnError As ReturnErrorEventHandler
    Public Event ReturnSNMPInOut As ReturnSNMPInOutEventHandler
    Public Event ReturnSNMPInOutAllCounters As ReturnSNMPInOutAllCountersEventHandler
    Public Event ReturnSNMPError As ReturnSNMPErrorEventHandler
    Public Event ReturnSNMPUptimeError As ReturnSNMPUptimeErrorEventHandler
    Public Event ReturnSNMPUptime As ReturnSNMPUptimeEventHandler

    ''' <summary>
    ''' Class-wide timeout and retry defaults, copied into SnmpTarget's defaults only by
    ''' getSNMP_SysDescr and getSNMP_Syscontact. The other query methods take their own Optional
    ''' arguments, which also default to 3000 and 3.
    ''' </summary>
    Dim _GlobalTimeout As Integer = 3000
    Dim _GlobalRetries As Integer = 3
    ''' <summary>
    ''' Column OIDs of the interface table with no instance suffix, so an interface index has to be
    ''' appended before a Get can address one row.
    ''' </summary>
    Dim IfInOctets As String = "1.3.6.1.2.1.2.2.1.10" ' ifInOctets.0 =Total number of octets received on the interface, including framing characters.
    Dim IfOutOctets As String = "1.3.6.1.2.1.2.2.1.16" ' ifOutOctets.0 =The total number of octets transmitted out of the interface, including framing characters.

    Public Property SNMP_TimeOut As Integer
        Get
            Return _GlobalTimeout
        End Get
        Set(ByVal value As Integer)
            _GlobalTimeout = value
        End Set
    End Property

    Public Property SNMP_Retry As Integer
        Get
            Return _GlobalRetries
        End Get
        Set(ByVal value As Integer)
            _GlobalRetries = value
        End Set
    End Property

    ''' <summary>
    ''' Any exception from the enterprise lookup is swallowed and turned into an empty string, so
    ''' the empty string is the only failure signal a caller receives.
    ''' </summary>
    Public Function getOIDName(ByVal OID As String) As String
        Try
            Return SNMP_Enterprise_oids.getEnterpriseOIDName(OID)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads sysUpTime (1.3.6.1.2.1.1.3.0) and returns it as raw TimeTicks, which are hundredths of
    ''' a second, so 360000 means one hour. On any failure the function raises an event and reaches
    ''' End Function without a Return, so the caller gets the Long default of 0.
    ''' </summary>
    Public Function get_snmpuptime(ipaddress As String, readcommunity As String, writeCommunity As String, Optional Timeout As Integer = 3000, Optional Retries As Integer = 3) As Long
        Try

            Dim target As CTarget
            Dim versionUsed As Integer = 0
            Dim SNMPHost As Snmp_pp.Snmp
            ' Assigned on the type rather than on a target instance, so these act as shared
            ' settings that any other call in this class can overwrite with different values.
            SnmpTarget.DefaultTimeout = Timeout
            SnmpTarget.DefaultRetries = Retries

            Dim pdu As Pdu
            SNMPHost = Nothing

            Try

                SNMPHost = New Snmp(False)

                Dim agentAddress As Address = New UdpAddress(ipaddress)

                ' The integer 0 is passed as the version, so this method offers no per-call
                ' version choice, unlike getSNMP_SysObjectID.
                target = New CTarget(agentAddress, versionUsed, readcommunity, writeCommunity)

                Dim oOids As Oid
                Dim oVbs As Vb

                oOids = New Oid("1.3.6.1.2.1.1.3.0")
                oVbs = New Vb(oOids)
                pdu = New Pdu(PduType.Get, oOids)

                ' The stopwatch brackets only the blocking Invoke call, so the reported time
                ' excludes session, address and PDU construction.
                Dim sw As New Stopwatch
                sw.Start()

                Dim result As Pdu = SNMPHost.Invoke(pdu, target)
                sw.Stop()
                RaiseEvent ReturnError("RTT SNMP Availability", "Rtt from IP : " + ipaddress + " " + sw.ElapsedMilliseconds.ToString + " ms")

                Dim ticks_info As Snmp_pp.TimeTicks
                ' The first variable binding is assumed to hold TimeTicks. If the agent returns
                ' another syntax, the implicit conversion throws and the general catch below
                ' reports it through ReturnError.
                ticks_info = result.Vbs(0).Value
                Dim uptime As Long

                uptime = ticks_info.ValueAsInt64
                oOids = Nothing
                oVbs = Nothing
                pdu = Nothing
                result = Nothing
                RaiseEvent ReturnSNMPUptime(uptime)
                Return uptime


            Catch ex As SnmpClassException
                ' Exceptions of the SNMP library's own class go to ReturnSNMPUptimeError without
                ' any details. Every other exception carries its message through ReturnError.
                RaiseEvent ReturnSNMPUptimeError()
            Catch ex As Exception
                RaiseEvent ReturnError(ipaddress & " get_snmpuptime ", ex.Message)

            Finally
                ' Runs on both success and failure, so the session opened above is disposed even
                ' after the Return in the Try block.
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If
            End Try

        Catch ex As Exception
            ' Catches failures outside the inner block, such as those from setting the shared
            ' defaults. In that case the function also falls through and returns 0.
            RaiseEvent ReturnError(ipaddress & " get_snmpuptime - Generel", ex.Message)
        End Try
    End Function

#Region "SNMP info"
    ''' <summary>
    ''' Sends the same sysUpTime query as get_snmpuptime but returns an SNMP_Data record. On
    ''' success, Status is True, Value holds the ticks, DataType holds the SMI syntax name and
    ''' ResponseTime holds the Invoke time in milliseconds. On failure, Status is False, Value is -1
    ''' and StatusText holds the exception message. ReturnSNMPUptime still fires on success.
    ''' </summary>
    Public Function get_SNMPUptimeWithResponse(ipaddress As String, readcommunity As String, writeCommunity As String, Optional Timeout As Integer = 3000, Optional Retries As Integer = 3) As FGGeneral.SNMP_Data
        Dim sResult As New FGGeneral.SNMP_Data
        Try

            Dim target As CTarget
            Dim versionUsed As Integer = 0
            Dim SNMPHost As Snmp_pp.Snmp
            SnmpTarget.DefaultTimeout = Timeout
            SnmpTarget.DefaultRetries = Retries


            SNMPHost = Nothing

            Try

                SNMPHost = New Snmp(False)

                Dim agentAddress As Address = New UdpAddress(ipaddress)

                target = New CTarget(agentAddress, versionUsed, readcommunity, writeCommunity)

                Dim oOids As Oid
                Dim oVbs As Vb

                oOids = New Oid("1.3.6.1.2.1.1.3.0")
                oVbs = New Vb(oOids)
                Dim pdu As Pdu = New Pdu(PduType.Get, oOids)

                Dim sw As New Stopwatch
                sw.Start()

                Dim result As Pdu = SNMPHost.Invoke(pdu, target)
                sw.Stop()

                ' Keeping the untyped SnmpSyntax lets DataType report the syntax the agent sent.
                ' The TimeTicks conversion below throws if the value is not TimeTicks, before any
                ' success fields are set.
                Dim syntax As SnmpSyntax = result.Vbs(0).Value
                Dim ticks_info As Snmp_pp.TimeTicks
                ticks_info = syntax
                Dim uptime As Long = ticks_info.ValueAsInt64
                RaiseEvent ReturnSNMPUptime(uptime)
                sResult.Status = True
                sResult.Value = uptime
                sResult.DataType = syntax.SmiSyntax.ToString
                sResult.ResponseTime = sw.ElapsedMilliseconds
                oOids = Nothing
                oVbs = Nothing
                pdu = Nothing
                syntax = Nothing
                Return sResult


            Catch ex As SnmpClassException
                ' Library exceptions are returned without raising ReturnError, unlike the general
                ' branch below, so callers must read StatusText to see them.
                sResult.Status = False
                sResult.Value = -1
                sResult.StatusText = ex.Message
                Return sResult
            Catch ex As Exception

                RaiseEvent ReturnError(ipaddress & " get_snmpuptime ", ex.Message)
                sResult.Status = False
                sResult.Value = -1
                sResult.StatusText = ex.Message
                Return sResult
            Finally
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If
            End Try

        Catch ex As Exception
            RaiseEvent ReturnError(ipaddress + " get_snmpuptime - Generel", ex.Message)
            sResult.Status = False
            sResult.Value = -1
            sResult.StatusText = ex.Message
            Return sResult
        End Try
    End Function

    ''' <summary>
    ''' Reads sysDescr (1.3.6.1.2.1.1.1.0) as an OctetStr using the class-wide timeout and retries.
    ''' Value is set only on success. On failure, Status is False and StatusText combines the
    ''' address, a tag and the exception message.
    ''' </summary>
    Public Function getSNMP_SysDescr(ipaddress As String, readcommunity As String, writeCommunity As String) As FGGeneral.SNMP_Data
        Dim sResult As New FGGeneral.SNMP_Data
        Try

            Dim target As CTarget
            Dim versionUsed As Integer = 0
            Dim SNMPHost As Snmp_pp.Snmp

            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            SNMPHost = Nothing
            Try

                SNMPHost = New Snmp(False)

                Dim agentAddress As Address = New UdpAddress(ipaddress)

                target = New CTarget(agentAddress, versionUsed, readcommunity, writeCommunity)

                Dim oOids As Oid
                Dim oVbs As Vb

                oOids = New Oid("1.3.6.1.2.1.1.1.0")
                oVbs = New Vb(oOids)
                Dim pdu As Pdu = New Pdu(PduType.Get, oOids)
                Dim PktOutResult As Pdu = SNMPHost.Invoke(pdu, target)


                Dim syntax As SnmpSyntax = PktOutResult.Vbs(0).Value
                Dim Sysinfo As Snmp_pp.OctetStr

                Sysinfo = syntax
                Dim Sysdescr = Sysinfo.ToString
                ' Carriage returns and line feeds are removed rather than replaced with spaces, so
                ' "A" & vbCrLf & "B" becomes the single line "AB".
                Sysdescr = Sysdescr.Replace(vbCr, "")
                Sysdescr = Sysdescr.Replace(vbLf, "")
                sResult.Status = True
                sResult.Value = Sysdescr
                sResult.DataType = syntax.SmiSyntax.ToString
                PktOutResult = Nothing
                oOids = Nothing
                oVbs = Nothing
                pdu = Nothing
                syntax = Nothing
                Return sResult


            Catch ex As Exception
                RaiseEvent ReturnError(ipaddress & " get_Sysdescr - generel", ex.Message)
                ' Disposing here and clearing the variable makes the Finally block skip its own
                ' Dispose, so on this path the session is released once.
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If


                sResult.Status = False
                sResult.StatusText = ipaddress + " get_Sysdescr - generel " + ex.Message

                Return sResult
            Finally
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If
            End Try


        Catch ex As Exception
            RaiseEvent ReturnError(ipaddress & " get_Sysdescr - end ", ex.Message)
            sResult.Status = False
            sResult.StatusText = ipaddress + " get_Sysdescr - generel " + ex.Message
            Return sResult
        End Try
    End Function

    ''' <summary>
    ''' Reads sysObjectID (1.3.6.1.2.1.1.2.0) and returns its dotted OID text. Timeout and retry go
    ''' straight into the CTarget constructor instead of SnmpTarget's shared defaults, so this
    ''' method does not change the values other calls rely on.
    ''' </summary>
    Public Function getSNMP_SysObjectID(ipaddress As String, readcommunity As String, writeCommunity As String, version As Integer, Optional Timeout As Integer = 3000, Optional retry As Integer = 3) As FGGeneral.SNMP_Data
        Dim sResult As New FGGeneral.SNMP_Data
        Try

            Dim target As Snmp_pp.CTarget
            Dim versionUsed As Snmp_pp.SnmpVersion

            Dim SNMPHost As Snmp_pp.Snmp

            SNMPHost = Nothing
            Try


                SNMPHost = New Snmp_pp.Snmp(False)

                Dim agentAddress As Address = New Snmp_pp.UdpAddress(ipaddress)

                ' Only 1 and 2 are mapped. Any other version leaves versionUsed at the enum's
                ' default value.
                If version = 1 Then
                    versionUsed = SnmpVersion.Ver1
                ElseIf version = 2 Then
                    versionUsed = SnmpVersion.Ver2
                End If
                target = New CTarget(agentAddress, versionUsed, readcommunity, writeCommunity, retry, Timeout)

                Dim oOids As Oid
                Dim oVbs As Vb

                oOids = New Oid("1.3.6.1.2.1.1.2.0")
                oVbs = New Vb(oOids)
                Dim pdu As Pdu = New Pdu(PduType.Get, oOids)
                Dim PktOutResult As Pdu = SNMPHost.Invoke(pdu, target)


                Dim syntax As SnmpSyntax = PktOutResult.Vbs(0).Value
                Dim Sysinfo As Snmp_pp.Oid

                ' The agent's value is converted to Oid. A reply with another syntax throws here
                ' and ends in the catch branch with Status False.
                Sysinfo = syntax
                sResult.Status = True
                sResult.Value = Sysinfo.ToString
                sResult.DataType = syntax.SmiSyntax.ToString
                SNMPHost.Dispose()
                PktOutResult = Nothing
                oOids = Nothing
                oVbs = Nothing
                pdu = Nothing
                syntax = Nothing
                Return sResult


            Catch ex As Exception
                RaiseEvent ReturnError(ipaddress & " Error in SNMPSysObjectID - end", ex.Message)
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If


                sResult.Status = False
                sResult.StatusText = ipaddress + " Error in SNMPSysObjectID - end " + ex.Message
                Return sResult
            Finally
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If
            End Try
        Catch ex As Exception
            RaiseEvent ReturnError(ipaddress & " Error in SNMPSysObjectID - end", ex.Message)
            sResult.Status = False
            sResult.StatusText = ipaddress + " Error in SNMPSysObjectID - end " + ex.Message
            Return sResult
        End Try

    End Function

    ''' <summary>
    ''' Reads sysContact (1.3.6.1.2.1.1.4.0) with the class-wide timeout and retries. Unlike
    ''' getSNMP_SysDescr, the text is returned as received, with any line breaks kept.
    ''' </summary>
    Public Function getSNMP_Syscontact(ipaddress As String, readcommunity As String, writeCommunity As String) As FGGeneral.SNMP_Data
        Dim sResult As New FGGeneral.SNMP_Data
        Try

            Dim target As CTarget
            Dim versionUsed As Integer = 0
            Dim SNMPHost As Snmp_pp.Snmp

            SnmpTarget.DefaultTimeout = _GlobalTimeout
            SnmpTarget.DefaultRetries = _GlobalRetries

            SNMPHost = Nothing
            Try

                SNMPHost = New Snmp(False)

                Dim agentAddress As Address = New UdpAddress(ipaddress)

                target = New CTarget(agentAddress, versionUsed, readcommunity, writeCommunity)

                Dim oOids As Oid
                Dim oVbs As Vb

                oOids = New Oid("1.3.6.1.2.1.1.4.0")
                oVbs = New Vb(oOids)
                Dim pdu As Pdu = New Pdu(PduType.Get, oOids)
                Dim PktOutResult As Pdu = SNMPHost.Invoke(pdu, target)


                Dim syntax As SnmpSyntax = PktOutResult.Vbs(0).Value
                Dim Syscontact As Snmp_pp.OctetStr

                Syscontact = syntax
                sResult.Status = True
                sResult.Value = Syscontact.ToString
                sResult.DataType = syntax.SmiSyntax.ToString
                PktOutResult = Nothing
                oOids = Nothing
                oVbs = Nothing
                pdu = Nothing
                syntax = Nothing
                Return sResult


            Catch ex As Exception
                RaiseEvent ReturnError(ipaddress & " Error in getSNMP_Syscontact - generel", ex.Message)
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If


                ' Value is left unset on failure, so callers should check Status before reading
                ' it.
                sResult.Status = False
                sResult.StatusText = ipaddress + " Error in getSNMP_Syscontact - generel" + ex.Message

                Return sResult
            Finally
                If IsNothing(SNMPHost) Then
                Else
                    SNMPHost.Dispose()
                    SNMPHost = Nothing
                End If
            End Try


        Catch ex As Exception
            ' Handles exceptions that escape the inner Try, including any raised in its Finally
            ' block, and returns the same failure shape as the inner catch.
            RaiseEvent ReturnError(ipaddress & " Error in getSNMP_Syscontact - end", ex.Message)
            sResult.Status = False
            sResult.StatusText = ipaddress + " Error in getSNMP_Syscontact - generel" + ex.Message
            Return sResult
        End Try
    End Function

#End Region

End Class
