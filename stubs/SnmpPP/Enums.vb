' Stand-in for the Org.Snmp.Snmp_pp SNMP client library, written from its callers in 008_LanroZo: the enums.
Namespace Org.Snmp.Snmp_pp

    ''' <summary>SNMP version: 0 = v1, 1 = v2c, 3 = v3 (callers also assign the integers 0 and 1).</summary>
    Public Enum SnmpVersion
        Ver1 = 0
        One = 0
        SNMPv1 = 0
        VERSION1 = 0
        Ver2 = 1
        Two = 1
        SNMPv2c = 1
        Ver3 = 3
    End Enum

    ''' <summary>PDU types, valued by their BER tags.</summary>
    Public Enum PduType
        [Get] = &HA0
        pGetRequest = &HA0
        GetNext = &HA1
        Response = &HA2
        [Set] = &HA3
        GetBulk = &HA5
        Report = &HA8
    End Enum

    ''' <summary>Status of an SnmpClassException.</summary>
    Public Enum SnmpStatusCode
        SnmpSuccess = 0
        SnmpGeneralError = -1
        SnmpTimeout = -5
        SnmpUnsupportedVersion = -6
        SnmpUnknownUser = -7
        SnmpAuthenticationFailure = -8
        SnmpDecryptionError = -9
        SnmpNotInTimeWindow = -10
        SnmpReport = -11
    End Enum

    ''' <summary>SNMPv3 authentication protocols.</summary>
    Public Enum AuthProtocol
        HMACSHA = 2
    End Enum

    ''' <summary>SNMPv3 privacy protocols.</summary>
    Public Enum PrivProtocol
        DES = 1
    End Enum

    Public Enum SecurityModel
        Version3 = 3
    End Enum

    ''' <summary>USM security levels, valued as the engine takes them.</summary>
    Public Enum SecurityLevel
        NoAuthNoPriv = 1
        AuthPriv = 3
    End Enum

End Namespace
