' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: Snmp (the session) and the SNMPv3 user database.
Imports System.Collections.Generic
Imports System.Text

Namespace Org.Snmp.Snmp_pp

    ''' <summary>A session that sends requests synchronously over UDP.</summary>
    Public Class Snmp
        Implements IDisposable

        Private ReadOnly _ipv6 As Boolean
        Private _disposed As Boolean

        ''' <summary>ipv6 = True prefers an IPv6 address when a host name is resolved.</summary>
        Public Sub New(ipv6 As Boolean)
            _ipv6 = ipv6
        End Sub

        ''' <summary>Sends the request and waits for its response. Throws SnmpClassException on timeout, SnmpException on an error status.</summary>
        Public Function Invoke(pdu As Pdu, target As SnmpTarget) As Pdu
            If pdu Is Nothing Then Throw New ArgumentNullException("pdu")
            If target Is Nothing Then Throw New ArgumentNullException("target")
            Dim addr As UdpAddress = TryCast(target.Address, UdpAddress)
            If addr Is Nothing Then Throw New SnmpClassException(SnmpStatusCode.SnmpGeneralError, "target has no UDP address")
            Dim endpoint As System.Net.IPEndPoint
            Try
                endpoint = SnmpEngine.SnmpClient.ResolveEndpoint(addr.Host, addr.Port, _ipv6)
            Catch ex As Exception
                Throw New SnmpClassException(SnmpStatusCode.SnmpGeneralError, "cannot resolve " & addr.Host & ": " & ex.Message, ex)
            End Try

            Dim response As SnmpEngine.SnmpPdu
            Try
                If TypeOf target Is CTarget Then
                    Dim ct As CTarget = CType(target, CTarget)
                    If ct.Version <> SnmpVersion.Ver1 AndAlso ct.Version <> SnmpVersion.Ver2 Then
                        Throw New SnmpClassException(SnmpStatusCode.SnmpUnsupportedVersion, "a community target takes SNMP version 1 or 2c, not " & CInt(ct.Version))
                    End If
                    Dim community As String = If(pdu.Type = PduType.Set, ct.WriteCommunity, ct.ReadCommunity)
                    response = SnmpEngine.SnmpClient.Request(endpoint, CInt(ct.Version), Encoding.UTF8.GetBytes(community), pdu.ToEngine, target.Timeout, target.Retries)
                ElseIf TypeOf target Is UTarget Then
                    response = InvokeV3(pdu, CType(target, UTarget), endpoint)
                Else
                    Throw New SnmpClassException(SnmpStatusCode.SnmpGeneralError, "unknown target type")
                End If
            Catch ex As SnmpEngine.SnmpTimeoutException
                Throw New SnmpClassException(SnmpStatusCode.SnmpTimeout, "SNMP request timed out: " & ex.Message, ex)
            Catch ex As SnmpEngine.SnmpDecodeException
                Throw New SnmpClassException(SnmpStatusCode.SnmpGeneralError, "SNMP response could not be read: " & ex.Message, ex)
            Catch ex As System.Net.Sockets.SocketException
                Throw New SnmpClassException(SnmpStatusCode.SnmpGeneralError, "SNMP transport failed: " & ex.Message, ex)
            End Try
            If response.ErrorStatus <> 0 Then Throw New SnmpException(response.ErrorStatus, response.ErrorIndex)
            Return Pdu.FromEngine(response)
        End Function

        ''' <summary>SNMPv3: the user named by the target, from V3MP.Instance.Usm, at the PDU's security level.</summary>
        Private Function InvokeV3(pdu As Pdu, target As UTarget, endpoint As System.Net.IPEndPoint) As SnmpEngine.SnmpPdu
            Dim entry As UsmUserEntry = V3MP.Instance.Usm.Find(target.SecurityName)
            If entry Is Nothing Then Throw New SnmpClassException(SnmpStatusCode.SnmpUnknownUser, "SNMPv3 user " & target.SecurityName & " is not in the USM database")
            Dim user As SnmpEngine.UsmUser = entry.ToEngine
            Try
                Return SnmpEngine.UsmClient.Request(endpoint, user, CInt(pdu.SecurityLevel), Encoding.UTF8.GetBytes(If(target.ContextName, "")), pdu.ToEngine, target.Timeout, target.Retries)
            Catch ex As SnmpEngine.SnmpSecurityException
                Dim status As SnmpStatusCode = SnmpStatusCode.SnmpReport
                If ex.ReportOid IsNot Nothing AndAlso ex.ReportOid.Length >= 10 Then
                    Select Case CInt(ex.ReportOid(9))
                        Case SnmpEngine.V3Message.UnknownUserNames : status = SnmpStatusCode.SnmpUnknownUser
                        Case SnmpEngine.V3Message.WrongDigests : status = SnmpStatusCode.SnmpAuthenticationFailure
                        Case SnmpEngine.V3Message.DecryptionErrors : status = SnmpStatusCode.SnmpDecryptionError
                        Case SnmpEngine.V3Message.NotInTimeWindows : status = SnmpStatusCode.SnmpNotInTimeWindow
                    End Select
                ElseIf ex.ReportOid Is Nothing Then
                    status = SnmpStatusCode.SnmpAuthenticationFailure
                End If
                Throw New SnmpClassException(status, ex.Message, ex)
            Catch ex As ArgumentException
                Throw New SnmpClassException(SnmpStatusCode.SnmpGeneralError, ex.Message, ex)
            End Try
        End Function

        ''' <summary>Safe to call more than once.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _disposed = True
        End Sub
    End Class

    ''' <summary>The SNMPv3 message processing model: one per process.</summary>
    Public Class V3MP
        Private Shared ReadOnly _instance As New V3MP
        Private ReadOnly _usm As New UsmDatabase

        Public Shared ReadOnly Property Instance As V3MP
            Get
                Return _instance
            End Get
        End Property

        Public ReadOnly Property Usm As UsmDatabase
            Get
                Return _usm
            End Get
        End Property
    End Class

    ''' <summary>The SNMPv3 users known to this process, by security name.</summary>
    Public Class UsmDatabase
        Private ReadOnly _users As New Dictionary(Of String, UsmUserEntry)

        ''' <summary>Adds the user, or replaces a user of the same name.</summary>
        Public Sub AddUsmUser(name As String, authProtocol As AuthProtocol, privProtocol As PrivProtocol, authPassword As String, privPassword As String)
            SyncLock _users
                _users(If(name, "")) = New UsmUserEntry With {.Name = If(name, ""), .Auth = authProtocol, .Priv = privProtocol,
                    .AuthPassword = If(authPassword, ""), .PrivPassword = If(privPassword, "")}
            End SyncLock
        End Sub

        Friend Function Find(name As String) As UsmUserEntry
            SyncLock _users
                Dim entry As UsmUserEntry = Nothing
                If _users.TryGetValue(If(name, ""), entry) Then Return entry
                Return Nothing
            End SyncLock
        End Function
    End Class

    Friend Class UsmUserEntry
        Public Name As String
        Public Auth As AuthProtocol
        Public Priv As PrivProtocol
        Public AuthPassword As String
        Public PrivPassword As String

        Private _engineUser As SnmpEngine.UsmUser

        ''' <summary>The engine's user, made once so its localized keys are kept.</summary>
        Public Function ToEngine() As SnmpEngine.UsmUser
            If _engineUser Is Nothing Then
                ' Only HMACSHA and DES are mapped to engine algorithms in this stub, so any other
                ' AuthProtocol value, such as HMAC-MD5, becomes AuthAlgorithm.None, and any other
                ' PrivProtocol value, such as AES, becomes PrivAlgorithm.None. SNMP++, by
                ' contrast, supports HMAC-MD5 authentication and AES privacy as well.
                Dim authAlg As SnmpEngine.AuthAlgorithm = SnmpEngine.AuthAlgorithm.None
                If Auth = AuthProtocol.HMACSHA Then authAlg = SnmpEngine.AuthAlgorithm.SHA1
                Dim privAlg As SnmpEngine.PrivAlgorithm = SnmpEngine.PrivAlgorithm.None
                If Priv = PrivProtocol.DES Then privAlg = SnmpEngine.PrivAlgorithm.DES
                _engineUser = New SnmpEngine.UsmUser(Encoding.UTF8.GetBytes(Name), authAlg, Encoding.UTF8.GetBytes(AuthPassword), privAlg, Encoding.UTF8.GetBytes(PrivPassword))
            End If
            Return _engineUser
        End Function
    End Class

End Namespace
