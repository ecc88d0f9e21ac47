' Builds a PuTTY argument string from a host, a protocol and optional credentials, then runs
' putty.exe from the application folder with that string. PuttyCommandLine picks the protocol
' switch and joins user and host as user@host. It appends -pw when a password is given, and passes
' each part through QuoteArgument so a value with spaces stays one argument. StartPuttyCommand
' uses the string as is. An empty string, which PuttyCommandLine returns for a missing host or on
' any exception, makes StartPuttyCommand return False without starting anything.
Imports FGGeneral
Module ManagementPutty
    ''' <summary>
    ''' return commandline for putty method to launch Putty for SSH 
    ''' </summary>
    Public Function PuttyCommandLine(Hostname As String, ManagementProtocol As RemoteManagementProtocol, Optional Username As String = "", Optional Password As String = "") As String

        Dim strcommand As String = ""
        Dim strMngProt As String = ""

        Try

            ' An empty or Nothing host ends early with "", which StartPuttyCommand then refuses.
            If String.IsNullOrEmpty(Hostname) = True Then
                Return ""
            End If

            Select Case ManagementProtocol
                Case RemoteManagementProtocol.SSH
                    strMngProt = "-ssh"
                Case RemoteManagementProtocol.Telnet
                    strMngProt = "-telnet"
                ' Other protocol values leave the switch out, so the command begins with a single
                ' space.
                Case Else
                    strMngProt = ""
            End Select

            If String.IsNullOrEmpty(Username) = False Then
                If String.IsNullOrEmpty(Password) = False Then
                    strcommand = strMngProt & " " & QuoteArgument(Username & "@" & Hostname) & " -pw " & QuoteArgument(Password)
                Else
                    strcommand = strMngProt & " " & QuoteArgument(Username & "@" & Hostname)
                End If
            Else
                If String.IsNullOrEmpty(Password) = False Then
                    ' With no username the host still gets a leading @, giving an argument such as
                    ' @10.0.0.1.
                    strcommand = strMngProt & " " & QuoteArgument("@" & Hostname) & " -pw " & QuoteArgument(Password)
                Else
                    strcommand = strMngProt & " " & QuoteArgument("@" & Hostname)
                End If
            End If


            Return strcommand
        Catch ex As Exception
            ' Any exception yields "" rather than a partly built command.
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Wraps a value in quotes when it holds spaces or quotes, so it stays one argument
    ''' </summary>
    Private Function QuoteArgument(value As String) As String
        ' Values with no space, tab or double quote are passed through unchanged.
        If value.IndexOfAny(New Char() {" "c, ControlChars.Tab, """"c}) < 0 Then
            Return value
        End If
        ' Embedded quotes are escaped as \" inside the outer quotes, so pa"ss w becomes "pa\"ss
        ' w".
        Return """" & value.Replace("""", "\""") & """"
    End Function

    ''' <summary>
    ''' Start the puttycommand by calling the putty.exe and applying the command to it!
    ''' </summary>
    Public Function StartPuttyCommand(CommandLine As String) As Boolean

        Try
            If String.IsNullOrEmpty(CommandLine) = False Then

                ' Only putty.exe in Apppath is run; the check and the start both use that full
                ' path.
                If System.IO.File.Exists(Apppath & "\putty.exe") Then
                    Dim p As New System.Diagnostics.ProcessStartInfo
                    p.FileName = Apppath & "\putty.exe"
                    p.Arguments = CommandLine
                    p.WindowStyle = ProcessWindowStyle.Normal
                    ' The process is not waited on, so True means the start was requested, not
                    ' that a session connected.
                    Process.Start(p)
                Else
                    ' If the executable is missing, the user sees a message box and the function
                    ' returns False.
                    MsgBox("Could not find Putty.exe in the Application path, please copy putty.exe to the installation path." & vbCrLf & vbCrLf & "Path : " & Apppath, MsgBoxStyle.Exclamation, "Putty")
                    Return False
                End If

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any failure while starting the process returns False without a message.
            Return False
        End Try

    End Function
End Module
