''' <summary>
''' Plain data holders with public fields and no methods or checks, so every field keeps its type
''' default (Nothing, zero, False or Date.MinValue) until other code assigns it.
''' </summary>
Public Class WirelessUser

    Public UserName As String
    Public Password As String
    Public StartTime As Date
    Public SessionTime As Integer
End Class

''' <summary>
''' Nothing here validates values, so an unset UniqueUsers reads False and an unset WLanID or
''' SessionTimeout reads zero.
''' </summary>
Public Class Wirelessconf
    Public WirelesscontrollerIP As String
    Public WRCommunity As String
    Public UsernameTag As String
    Public UniqueUsers As Boolean
    Public Mailserver As String
    Public receptionsEmail As String
    Public senderEmail As String
    Public SSID As String
    Public wirelessInfo As String
    Public usertablefilename As String
    Public userErrormessage As String
    Public systemErrormessage As String
    Public SessionTimeout As Long
    Public WirelessUserCount As Integer
    Public WLanID As Integer
    Public WirelessUserDescription As String
    Public ExcludeUsers As String
    Public NetworkSecurityKey As String
    Public HeaderLabel As String
    Public SSIDLabel As String
    Public UsernameLabel As String
    Public PasswordLabel As String
    Public NetworkSecurityKeyLabel As String
    Public TimeSpanLabel As String
    Public AutoPassword As String


End Class

''' <summary>
''' Unlike WirelessUser, StartTime and RemainingTime are strings here, so callers must parse them
''' before any time arithmetic; only LifeTime is numeric.
''' </summary>
Public Class LocalNetUser

    Public UserEntry As String
    Public Username As String
    Public UserWlanID As String
    Public RowStatus As String
    Public Password As String
    Public Description As String
    Public LifeTime As Long
    Public StartTime As String
    Public RemainingTime As String

End Class
