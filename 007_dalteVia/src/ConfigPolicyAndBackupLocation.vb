' Declares an empty Config_Policy class and a fields-only NetworkBackupLocation holding a backup
' target's addresses, transfer protocol and credentials.
Imports FGGeneral

Public Class Config_Policy
End Class

Public Class NetworkBackupLocation
  Public ID As String
  Public TransferType As TransferProtocol
  Public IP As String
  Public FQDN As String
  Public Description As String
  Public NetworkAgentID As String
  Public InternIP As String
  Public ExternIP As String
  Public BackupCredentials As DeviceCredential
End Class
