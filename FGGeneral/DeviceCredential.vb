''' <summary>
''' One login of a device: SNMP communities, a user with password and domain, or a web/Redfish
''' user with protocol and port. Kept in credentials.xml as a List(Of DeviceCredential).
''' </summary>
<Serializable>
Public Class DeviceCredential
    ''' <summary>GUID text.</summary>
    Public Property ID As String
    Public Property Name As String
    Public Property Description As String
    Public Property CredentialType As DeviceCredentialType
    Public Property Username As String
    Public Property Password As String
    Public Property Domain As String
    Public Property CommunityRead As String
    Public Property CommunityWrite As String
    ''' <summary>SNMP version: 1, 2 or 3.</summary>
    Public Property ProtocolVersion As Integer
    Public Property Port As Integer
    ''' <summary>Milliseconds.</summary>
    Public Property Timeout As Integer
    ''' <summary>"HTTP"/"HTTPS" for Redfish, the hash name for SNMP v3.</summary>
    Public Property AuthProtocol As String
    Public Property AuthPassword As String
    Public Property PrivProtocol As String
    Public Property PrivPassword As String

    Public Sub New()
    End Sub
End Class
