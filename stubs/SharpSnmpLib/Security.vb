' Stand-in for the Lextm.SharpSnmpLib SNMP library, written from its callers in 005_GartaDor: the SNMPv3 authentication and privacy providers.
Imports SnmpEngine

Namespace Lextm.SharpSnmpLib.Security

    ''' <summary>An SNMPv3 authentication protocol with its password.</summary>
    Public Interface IAuthenticationProvider
    End Interface

    ''' <summary>An SNMPv3 privacy protocol with its password and the authentication it is keyed through.</summary>
    Public Interface IPrivacyProvider
        ReadOnly Property AuthenticationProvider As IAuthenticationProvider
    End Interface

    ''' <summary>Base of the providers here: the protocol and password handed to the engine.</summary>
    Public MustInherit Class AuthenticationProviderBase
        Implements IAuthenticationProvider
        ''' <summary>
        ''' Providers in this stub only carry the algorithm and the raw password bytes for the
        ''' engine's UsmUser to key from. In SharpSnmpLib the provider classes themselves derive
        ''' localized keys, compute digests and encrypt, and the interfaces declare those members;
        ''' here IAuthenticationProvider declares none.
        ''' </summary>
        Friend ReadOnly Algorithm As AuthAlgorithm
        Friend ReadOnly Password As Byte()

        Friend Sub New(algorithm As AuthAlgorithm, password As OctetString)
            Me.Algorithm = algorithm
            If algorithm <> AuthAlgorithm.None Then
                If password Is Nothing Then Throw New ArgumentNullException("password")
                Me.Password = password.GetRaw
            End If
        End Sub
    End Class

    ''' <summary>No authentication.</summary>
    Public NotInheritable Class DefaultAuthenticationProvider
        Inherits AuthenticationProviderBase
        Private Shared ReadOnly _instance As New DefaultAuthenticationProvider

        Private Sub New()
            MyBase.New(AuthAlgorithm.None, Nothing)
        End Sub

        Public Shared ReadOnly Property Instance As IAuthenticationProvider
            Get
                Return _instance
            End Get
        End Property
    End Class

    Public NotInheritable Class MD5AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New(AuthAlgorithm.MD5, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA1AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New(AuthAlgorithm.SHA1, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA256AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New(AuthAlgorithm.SHA256, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA384AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New(AuthAlgorithm.SHA384, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA512AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New(AuthAlgorithm.SHA512, phrase)
        End Sub
    End Class

    ''' <summary>Base of the privacy providers here.</summary>
    Public MustInherit Class PrivacyProviderBase
        Implements IPrivacyProvider
        Friend ReadOnly Algorithm As PrivAlgorithm
        Friend ReadOnly Password As Byte()
        Private ReadOnly _auth As IAuthenticationProvider
        Private _user As UsmUser

        Friend Sub New(algorithm As PrivAlgorithm, password As OctetString, auth As IAuthenticationProvider)
            If auth Is Nothing Then Throw New ArgumentNullException("auth")
            ' This stub refuses any IAuthenticationProvider other than its own classes, whereas
            ' SharpSnmpLib's privacy providers accept any implementation of the interface and work
            ' through its members.
            If Not TypeOf auth Is AuthenticationProviderBase Then Throw New ArgumentException("unknown authentication provider", "auth")
            Me.Algorithm = algorithm
            _auth = auth
            If algorithm <> PrivAlgorithm.None Then
                If password Is Nothing Then Throw New ArgumentNullException("password")
                If CType(auth, AuthenticationProviderBase).Algorithm = AuthAlgorithm.None Then Throw New ArgumentException("privacy needs authentication", "auth")
                Me.Password = password.GetRaw
            End If
        End Sub

        Public ReadOnly Property AuthenticationProvider As IAuthenticationProvider Implements IPrivacyProvider.AuthenticationProvider
            Get
                Return _auth
            End Get
        End Property

        ''' <summary>The SNMPv3 level these providers give: 1 noAuthNoPriv, 2 authNoPriv, 3 authPriv.</summary>
        Friend ReadOnly Property Level As Integer
            Get
                If Algorithm <> PrivAlgorithm.None Then Return 3
                If CType(_auth, AuthenticationProviderBase).Algorithm <> AuthAlgorithm.None Then Return 2
                Return 1
            End Get
        End Property

        ''' <summary>The engine's user for this name, kept so its localized keys are made once.</summary>
        Friend Function EngineUser(name As OctetString) As UsmUser
            Dim raw As Byte() = If(name Is Nothing, New Byte() {}, name.GetRaw)
            If _user Is Nothing OrElse Not UsmClient.SameBytes(_user.Name, raw) Then
                Dim a As AuthenticationProviderBase = CType(_auth, AuthenticationProviderBase)
                _user = New UsmUser(raw, a.Algorithm, a.Password, Algorithm, Password)
            End If
            Return _user
        End Function
    End Class

    ''' <summary>No privacy; DefaultPair is no authentication and no privacy.</summary>
    Public NotInheritable Class DefaultPrivacyProvider
        Inherits PrivacyProviderBase
        Private Shared ReadOnly _pair As New DefaultPrivacyProvider

        Private Sub New()
            MyBase.New(PrivAlgorithm.None, Nothing, DefaultAuthenticationProvider.Instance)
        End Sub

        Public Sub New(authentication As IAuthenticationProvider)
            MyBase.New(PrivAlgorithm.None, Nothing, authentication)
        End Sub

        Public Shared ReadOnly Property DefaultPair As IPrivacyProvider
            Get
                Return _pair
            End Get
        End Property
    End Class

    Public NotInheritable Class DESPrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(PrivAlgorithm.DES, phrase, auth)
        End Sub
    End Class

    ''' <summary>3DES-EDE (Reeder draft key extension).</summary>
    Public NotInheritable Class TripleDESPrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(PrivAlgorithm.TripleDES, phrase, auth)
        End Sub
    End Class

    ''' <summary>AES-128 (RFC 3826).</summary>
    Public NotInheritable Class AESPrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(PrivAlgorithm.AES128, phrase, auth)
        End Sub
    End Class

    ''' <summary>AES-192, key extended as net-snmp does.</summary>
    Public NotInheritable Class AES192PrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(PrivAlgorithm.AES192, phrase, auth)
        End Sub
    End Class

    ''' <summary>AES-256, key extended as net-snmp does.</summary>
    Public NotInheritable Class AES256PrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(PrivAlgorithm.AES256, phrase, auth)
        End Sub
    End Class

End Namespace
