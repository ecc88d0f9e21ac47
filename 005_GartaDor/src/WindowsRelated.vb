Imports System.Security.Principal
Imports Microsoft.Win32

''' <summary>
''' Facts about the Windows host the agent runs on.
''' </summary>
Module WindowsRelated

    ''' <summary>
    ''' The machine SID (S-1-5-21-x-y-z), taken from the SID of a local account without its last
    ''' part; "" where there is none (not on Windows).
    ''' </summary>
    Public Function getComputerSID() As String
        Try
            Dim Account As New NTAccount(Environment.MachineName, "Administrator")
            Dim Sid As SecurityIdentifier = Account.Translate(GetType(SecurityIdentifier))
            Return Sid.AccountDomainSid.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The installed .NET Framework versions, read from the NDP keys of the registry; on a runtime
    ''' without them the running CLR version.
    ''' </summary>
    Public Function getDotNetFrameWorkVersions() As List(Of String)
        Dim Versions As New List(Of String)
        Try
            Using NDPKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")
                If Not IsNothing(NDPKey) Then
                    For Each KeyName As String In NDPKey.GetSubKeyNames
                        If KeyName.StartsWith("v") Then
                            Using VersionKey As RegistryKey = NDPKey.OpenSubKey(KeyName)
                                Dim Version As Object = VersionKey.GetValue("Version")
                                If IsNothing(Version) AndAlso Not IsNothing(VersionKey.OpenSubKey("Full")) Then Version = VersionKey.OpenSubKey("Full").GetValue("Version")
                                Versions.Add(If(IsNothing(Version), KeyName, Version.ToString))
                            End Using
                        End If
                    Next
                End If
            End Using
        Catch ex As Exception

        End Try
        If Versions.Count = 0 Then Versions.Add(Environment.Version.ToString)
        Return Versions
    End Function

End Module
