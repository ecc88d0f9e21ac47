' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: addresses and targets.
Namespace Org.Snmp.Snmp_pp

    ''' <summary>Base of the transport addresses.</summary>
    Public MustInherit Class Address
        Public MustOverride Overrides Function ToString() As String
    End Class

    ''' <summary>Host (name or address) and UDP port; port 161 when none is given.</summary>
    Public Class UdpAddress
        Inherits Address
        Private ReadOnly _host As String
        Private ReadOnly _port As Integer

        ''' <summary>"host", or "host/port" as ToString writes it.</summary>
        Public Sub New(host As String)
            Me.New(host, 161)
        End Sub

        ''' <summary>A port written in host ("host/port") wins over the port argument.</summary>
        Public Sub New(host As String, port As Integer)
            _host = If(host, "").Trim
            _port = port
            If _host.Contains("/") Then
                _port = CInt(_host.Split("/"c)(1))
                _host = _host.Split("/"c)(0)
            End If
        End Sub

        Public ReadOnly Property Host As String
            Get
                Return _host
            End Get
        End Property

        Public ReadOnly Property Port As Integer
            Get
                Return _port
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _host & "/" & _port
        End Function
    End Class

    ''' <summary>Where and how a request goes. DefaultTimeout (ms per attempt) and DefaultRetries are copied at construction.</summary>
    Public MustInherit Class SnmpTarget
        Public Shared DefaultTimeout As Integer = 1000
        Public Shared DefaultRetries As Integer = 1

        Private ReadOnly _address As Address
        Private _timeout As Integer = DefaultTimeout
        Private _retries As Integer = DefaultRetries
        Private _version As SnmpVersion

        Protected Sub New(address As Address, version As SnmpVersion)
            _address = address
            _version = version
        End Sub

        Public ReadOnly Property Address As Address
            Get
                Return _address
            End Get
        End Property

        Public Property Timeout As Integer
            Get
                Return _timeout
            End Get
            Set(value As Integer)
                _timeout = value
            End Set
        End Property

        Public Property Retries As Integer
            Get
                Return _retries
            End Get
            Set(value As Integer)
                _retries = value
            End Set
        End Property

        Public Property Version As SnmpVersion
            Get
                Return _version
            End Get
            Set(value As SnmpVersion)
                _version = value
            End Set
        End Property
    End Class

    ''' <summary>A community target (SNMPv1/v2c): Get and GetNext use the read community, Set the write community.</summary>
    Public Class CTarget
        Inherits SnmpTarget
        Private _readCommunity As String
        Private _writeCommunity As String

        Public Sub New(address As Address, version As SnmpVersion, readCommunity As String, writeCommunity As String)
            MyBase.New(address, version)
            _readCommunity = If(readCommunity, "")
            _writeCommunity = If(writeCommunity, "")
        End Sub

        Public Sub New(address As Address, version As SnmpVersion, readCommunity As String, writeCommunity As String, retries As Integer, timeout As Integer)
            Me.New(address, version, readCommunity, writeCommunity)
            Me.Retries = retries
            Me.Timeout = timeout
        End Sub

        Public Property ReadCommunity As String
            Get
                Return _readCommunity
            End Get
            Set(value As String)
                _readCommunity = value
            End Set
        End Property

        Public Property WriteCommunity As String
            Get
                Return _writeCommunity
            End Get
            Set(value As String)
                _writeCommunity = value
            End Set
        End Property
    End Class

    ''' <summary>A user target (SNMPv3 USM): the user is looked up in V3MP.Instance.Usm by its security name.</summary>
    Public Class UTarget
        Inherits SnmpTarget
        Private _securityName As String
        Private _securityModel As SecurityModel
        Private _contextName As String = ""

        Public Sub New(address As UdpAddress, securityName As String, securityModel As SecurityModel)
            MyBase.New(address, SnmpVersion.Ver3)
            _securityName = If(securityName, "")
            _securityModel = securityModel
        End Sub

        Public Property SecurityName As String
            Get
                Return _securityName
            End Get
            Set(value As String)
                _securityName = value
            End Set
        End Property

        Public Property SecurityModel As SecurityModel
            Get
                Return _securityModel
            End Get
            Set(value As SecurityModel)
                _securityModel = value
            End Set
        End Property

        Public Property ContextName As String
            Get
                Return _contextName
            End Get
            Set(value As String)
                _contextName = value
            End Set
        End Property
    End Class

End Namespace
