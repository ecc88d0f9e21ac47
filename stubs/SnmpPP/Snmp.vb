' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: Snmp (the session) and the SNMPv3 user database.
Imports System.Collections.Generic
Imports System.Text

Namespace Org.Snmp.Snmp_pp

    ''' <summary>A session that sends requests synchronously over UDP.</summary>
    Public Class Snmp
        Implements IDisposable

        Private ReadOnly _ipv6 As Boolean
        Private _disposed As Boolean

        ''' <summary>ipv6 = True prefers IPv6 when a host name is resolved.</summary>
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
                endpoint = SnmpEngine.SnmpClient.ResolveEndpoint(addr.Host, addr.Port)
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

        Private Function InvokeV3(pdu As Pdu, target As UTarget, endpoint As System.Net.IPEndPoint) As SnmpEngine.SnmpPdu
            Throw New SnmpClassException(SnmpStatusCode.SnmpUnsupportedVersion, "SNMPv3 is not available yet")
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
    End Class

End Namespace
