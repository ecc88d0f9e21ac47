' Provisions guest accounts on a wireless controller over SNMP and mails out the resulting
' credentials. Main loads settings.xml from the program folder into the shared Conf and validates
' it. It then does one of two things. With the argument "list" it prints the controller's local
' user table. Otherwise it creates any missing accounts, rotates their passwords and session
' timeouts through UserAdministration, and mails a report built from the shared Users list. Rows
' of the controller's user table are addressed by an index made of the username length followed by
' its ASCII codes, and every member reads Conf, so LoadSettings has to run first.
Imports System.IO
Imports System.Xml
Imports LanroZo
Imports FGGeneral.mdSyslogFunctions


Module Module1
    Public Report As String
    Public TableReport As String
    ''' <summary>
    ''' Folder of the executable, set first thing in Main; settings.xml is both checked for and
    ''' written in this folder.
    ''' </summary>
    Public AgentPath As String
    Public snmpinfo As New SNMP_Info
    ''' <summary>
    ''' WirelessUser objects gathered during one run. UserAdministration fills it in shared-name
    ''' mode; in unique mode Main fills it before UserAdministration runs. Its count decides whether
    ''' the overview mail or the error mail is sent.
    ''' </summary>
    Public Users As New ArrayList
    ''' <summary>
    ''' Starts as an empty instance. LoadSettings replaces it with the deserialized file, and the
    ''' template path fills it in and saves it.
    ''' </summary>
    Public Conf As New Wirelessconf
    ''' <summary>
    ''' Main calls InitSMTPAlerter with Conf.Mailserver before every SendMail on this shared sender.
    ''' </summary>
    Public smpts As New SMTPSender


    Sub Main()
        Try
            AgentPath = My.Application.Info.DirectoryPath
            ' Only the branch where settings.xml exists contacts the controller or sends mail; the
            ' Else branch only writes a template file.
            If System.IO.File.Exists(AgentPath & "\settings.xml") = True Then
                If LoadSettings() = True Then
                    ' A failed check has already printed every missing field, so the run stops
                    ' before any SNMP traffic.
                    If CheckConfiguration() = False Then
                        Exit Sub
                    End If

                    ' "list" as the first argument prints the controller's user table and ends the
                    ' run without changing accounts or sending mail.
                    If My.Application.CommandLineArgs.Count > 0 Then
                        If My.Application.CommandLineArgs(0) = "list" Then
                            ShowLocalNetUsers()
                            Exit Sub
                        End If
                    End If

                    Console.WriteLine("Evtelin Wireless WLC Password Manager 1.2")
                    Console.WriteLine("")
                    Console.WriteLine("Generating/Updating Users on WLC " & Conf.WirelesscontrollerIP)
                    Console.WriteLine("")

                    ' Shared-name mode derives usernames from UsernameTag and reuses existing
                    ' rows. Unique mode invents new random names on every run.
                    If (Conf.UniqueUsers = False) Then
                        Console.WriteLine("Create New Users Start")
                        If Conf.WirelessUserCount > 1 Then
                            ' Names are the tag plus a counter padded to two digits. A count of 12
                            ' gives Tag01 to Tag09 and then Tag10 to Tag12; from 100 on the
                            ' counter has three digits.
                            For i = 1 To Conf.WirelessUserCount
                                If i < 10 Then
                                    If CheckWirelessUserExist(Conf.UsernameTag & "0" & CStr(i)) = False Then
                                        Console.WriteLine("Adding user to Wireless controller : " & Conf.UsernameTag & "0" & CStr(i))
                                        ' New rows get 80000 in the session-timeout column and a
                                        ' throwaway random password. UserAdministration then
                                        ' overwrites both for every row it matches. The Boolean
                                        ' result of AddWirelessUser is ignored, so a failed add
                                        ' only shows up as a row missing from the later walk.
                                        AddWirelessUser(Conf.UsernameTag & "0" & CStr(i), 80000, RandomPassword.Generate(8, 8), Conf.WLanID, Conf.WirelessUserDescription)
                                    End If
                                Else
                                    If CheckWirelessUserExist(Conf.UsernameTag & CStr(i)) = False Then
                                        Console.WriteLine("Adding user to Wireless controller : " & Conf.UsernameTag & CStr(i))
                                        AddWirelessUser(Conf.UsernameTag & CStr(i), 80000, RandomPassword.Generate(8, 8), Conf.WLanID, Conf.WirelessUserDescription)
                                    End If
                                End If
                            Next
                        Else
                            ' A count of 0 or 1 creates a single account named exactly the tag,
                            ' which matches the exact-name branch in UserAdministration.
                            If CheckWirelessUserExist(Conf.UsernameTag) = False Then
                                Console.WriteLine("Adding user to Wireless controller : " & Conf.UsernameTag)
                                AddWirelessUser(Conf.UsernameTag, 80000, RandomPassword.Generate(8, 8), Conf.WLanID, Conf.WirelessUserDescription)
                            End If
                        End If
                        Console.WriteLine("Create New Users Finish")
                        ' Must run after the adds so the walk sees the newly created rows.
                        UserAdministration()
                    Else
                        ' Each of the configured number of accounts gets a fresh random name. A
                        ' count of 0 creates nothing and leaves Users empty, which leads to the
                        ' error mail.
                        If Conf.WirelessUserCount > 0 Then
                            For i = 1 To Conf.WirelessUserCount
                                Dim Username = RandomPassword.GenerateUserName()
                                Console.WriteLine("Username " & Username)
                                AddWirelessUser(Username, 80000, RandomPassword.Generate(8, 8), Conf.WLanID, Conf.WirelessUserDescription)
                                Dim wirelessuser As New WirelessUser
                                wirelessuser.UserName = Username
                                wirelessuser.SessionTime = Conf.SessionTimeout
                                ' The entry is recorded whether or not the add succeeded.
                                ' UserAdministration sets the password and start time only for
                                ' names it finds in the walk.
                                Users.Add(wirelessuser)
                            Next
                        End If
                        Console.WriteLine("Change Password and timelimit")
                        UserAdministration()
                    End If

                    ' An empty Users list, for example when the walk found no matching rows, sends
                    ' the configured user error message instead of the overview.
                    If Users.Count > 0 Then
                        Report = Mailrapport.CreateWirelessBrugeroversigt()
                        ' A Nothing overview also falls back to the error message mail in the Else
                        ' branch.
                        If Not IsNothing(Report) Then

                            Dim attachments As New ArrayList
                            ' A failing or empty attachment only drops the attachment; the
                            ' overview mail is still sent.
                            Try
                                Dim attachment As String = Mailrapport.CreateWirelessBrugerTabeller()
                                If attachment.Length > 0 Then
                                    attachments.Add(attachment)
                                End If
                            Catch ex As Exception
                                Console.WriteLine("Fejl ved oprettelse af PDF Dokument " & ex.Message)
                            End Try

                            ' Mail errors are caught here so the run ends normally after printing
                            ' them.
                            Try
                                smpts.InitSMTPAlerter(Conf.Mailserver)
                                smpts.SendMail(Conf.senderEmail, Conf.receptionsEmail, "Wireless Bruger oversigt " & Conf.UsernameTag & " " & Date.Now.ToShortDateString, Report, attachments, True)
                            Catch ex As Exception
                                Console.WriteLine("Fejl ved afsendelse af mail " & ex.Message)
                            End Try
                        Else
                            ' This fallback send is not wrapped in its own Try, so a mail failure
                            ' here ends up in the outer handler of Main.
                            Report = Mailrapport.CreateFejlBesked(Conf.userErrormessage)
                            smpts.InitSMTPAlerter(Conf.Mailserver)
                            smpts.SendMail(Conf.senderEmail, Conf.receptionsEmail, "Wireless Bruger oversigt " & Conf.UsernameTag & " " & Date.Now.ToShortDateString, Report, Nothing, True)
                        End If
                    Else
                        Report = Mailrapport.CreateFejlBesked(Conf.userErrormessage)
                        smpts.InitSMTPAlerter(Conf.Mailserver)
                        smpts.SendMail(Conf.senderEmail, Conf.receptionsEmail, "Wireless Bruger oversigt " & Conf.UsernameTag & " " & Date.Now.ToShortDateString, Report, Nothing, True)
                    End If

                Else
                    Console.WriteLine("Fejlede ved indlæsning af konfigurations fil")
                End If
            Else
                Console.WriteLine("Evtelin Wireless WLC Password Manager 1.2")
                Console.WriteLine("")
                Console.WriteLine("Configuration file not found, creating new configuiration file.")
                Console.WriteLine("")
                ' CheckConfiguration trims values, so these single-space placeholders are reported
                ' as missing on the next run. This run only writes the file and contacts
                ' no controller.
                Conf.Mailserver = " "
                Conf.senderEmail = " "
                Conf.receptionsEmail = " "
                Conf.UsernameTag = " "
                Conf.WirelesscontrollerIP = " "
                Conf.WRCommunity = " "
                Conf.SSID = " "
                Conf.wirelessInfo = " "
                Conf.usertablefilename = " "
                Conf.systemErrormessage = " "
                Conf.userErrormessage = " "
                Conf.WirelessUserCount = 0
                ' 1500 is not the value sent to the controller; SetWirelessUserSessionLifeTime
                ' multiplies it by 6000 into 9,000,000.
                Conf.SessionTimeout = 1500
                Conf.WirelessUserDescription = "Wireless Guest User"
                Conf.WLanID = 1
                Conf.UniqueUsers = False
                Conf.ExcludeUsers = " "
                Conf.NetworkSecurityKey = "Dette er en sikker nøgle"
                Conf.HeaderLabel = "Trådløs Internet Adgang"
                Conf.SSIDLabel = "Trådløst ID/SSID"
                Conf.UsernameLabel = "Username"
                Conf.PasswordLabel = "Password"
                Conf.NetworkSecurityKeyLabel = "Sikkerhedsnøgle"
                Conf.TimeSpanLabel = "Kan kun benyttes : fra "
                Conf.AutoPassword = " "
                SaveSettings()
            End If

        Catch ex As Exception
            ' Any exception not handled by the called methods ends the run here, printing the
            ' message and the inner exception if there is one.
            Console.WriteLine("Fejl i Main " & ex.Message)
            If Not IsNothing(ex.InnerException) Then
                Console.WriteLine("InnerExeception " & ex.InnerException.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when every required field has non-blank text. It returns False when a
    ''' field is blank and also when the check itself throws, because the function's default value
    ''' is False.
    ''' </summary>
    Private Function CheckConfiguration() As Boolean
        Try
            ' Every check runs even after one fails, so all missing fields are reported in a
            ' single run.
            Dim allok As Boolean = False
            allok = True

            If IsNothing(Conf) = False Then
                ' A field that is Nothing, for example an element missing from the XML, makes Trim
                ' throw. The handler below prints the error and the function returns False.
                If Conf.Mailserver.Trim.Length <= 0 Then
                    Console.WriteLine("Kan ikke finde konfiguration fil. Opretter ny fil.")
                    allok = False
                End If
                If Conf.receptionsEmail.Trim.Length <= 0 Then
                    Console.WriteLine("Der mangler en email adresse i konfigurations filen.")
                    allok = False
                End If
                If Conf.UsernameTag.Trim.Length <= 0 Then
                    Console.WriteLine("Der mangler et UsernameTag i konfigurations filen.")
                    allok = False
                End If
                If Conf.WirelesscontrollerIP.Trim.Length <= 0 Then
                    Console.WriteLine("Der mangler at angives en WirlessControler IP Adresse i konfigurations filen.")
                    allok = False
                End If
                If Conf.WRCommunity.Trim.Length <= 0 Then
                    Console.WriteLine("Der mangler at angives en WRcommunity konfigurations filen.")
                    allok = False
                End If
                If Conf.usertablefilename.Trim.Length <= 0 Then
                    Console.WriteLine("Der mangler at blive angivet et filnavn for usertablefilename i  konfigurations filen.")
                    allok = False
                End If
                If Conf.senderEmail.Trim.Length <= 0 Then
                    Console.WriteLine("Der mangler at blive angivet en Email adresse for afsendelse af mail i  konfigurations filen.")
                    allok = False
                End If

                ' AutoPassword is optional and not validated. Nothing becomes an empty string,
                ' which makes SetWirelessUserPassword fall back to random passwords.
                If String.IsNullOrEmpty(Conf.AutoPassword) Then
                    Conf.AutoPassword = ""
                End If

            End If
            CheckConfiguration = allok
        Catch ex As Exception
            Console.WriteLine("Error in CheckConfiguration " & ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Walks the username column of the controller's user table. For each row that belongs to this
    ''' run it sets a new password and then the session timeout, recording the outcome on a
    ''' WirelessUser. Errors are printed and swallowed, leaving Users with whatever was gathered up
    ''' to that point.
    ''' </summary>
    Private Sub UserAdministration()
        Dim snmpwalk As New FGGeneral.SNMPWalkCollection

        Try
            Console.WriteLine("Start Walking Users")
            ' Each returned OID is the username column prefix followed by the row index. The
            ' setters cut the prefix off by length and reuse the index on other columns.
            snmpwalk = snmpinfo.WalkSubTree(Conf.WirelesscontrollerIP, Conf.WRCommunity, 2, "1.3.6.1.4.1.14179.2.5.10.1.1")
            Console.WriteLine("Stop Walking Users")

            If IsNothing(snmpwalk) = False Then
                If snmpwalk.Count > 0 Then

                    If Conf.UniqueUsers = False Then
                        For Each data As FGGeneral.SNMP_Walk_Data In snmpwalk
                            ' With more than one configured user this is a prefix match. Any row
                            ' whose name starts with the tag is updated and reported, including
                            ' rows not created this run, such as Tag13 left over after the count
                            ' was lowered from 13 to 12.
                            If Conf.WirelessUserCount > 1 Then
                                If data.Value.ToString.Trim.StartsWith(Conf.UsernameTag) Then
                                    Dim wirelessuser As New WirelessUser
                                    wirelessuser.UserName = data.Value
                                    Console.WriteLine("Updating User " & wirelessuser.UserName)
                                    ' An empty string means the password set failed. StartTime and
                                    ' SessionTime then stay unset, but the user is still added to
                                    ' Users and therefore appears in the report.
                                    wirelessuser.Password = SetWirelessUserPassword(data.OID)
                                    If wirelessuser.Password.Length > 0 Then
                                        wirelessuser.StartTime = Date.Now
                                        ' Both calls write the same value, computed from
                                        ' Conf.SessionTimeout alone. The first call's result only
                                        ' gates the second, whose return value is stored as
                                        ' SessionTime.
                                        If SetWirelessUserSessionLifeTime(data.OID, 15) <> -1 Then
                                            wirelessuser.SessionTime = SetWirelessUserSessionLifeTime(data.OID, 0)
                                        End If
                                    End If
                                    Users.Add(wirelessuser)
                                End If
                            Else
                                ' With a single configured user, only a row whose trimmed name
                                ' equals the tag exactly is updated.
                                If data.Value.ToString.Trim = Conf.UsernameTag Then
                                    Dim wirelessuser As New WirelessUser
                                    wirelessuser.UserName = data.Value
                                    Console.WriteLine("Updating User " & wirelessuser.UserName)
                                    wirelessuser.Password = SetWirelessUserPassword(data.OID)
                                    If wirelessuser.Password.Length > 0 Then
                                        wirelessuser.StartTime = Date.Now
                                        If SetWirelessUserSessionLifeTime(data.OID, 15) <> -1 Then
                                            wirelessuser.SessionTime = SetWirelessUserSessionLifeTime(data.OID, 0)
                                        End If
                                    End If
                                    Users.Add(wirelessuser)
                                End If
                            End If
                        Next
                    Else
                        ' Unique mode only touches rows whose trimmed name matches an entry
                        ' already in Users. Other rows on the controller are left alone, and list
                        ' entries not found in the walk keep no password.
                        For Each data As FGGeneral.SNMP_Walk_Data In snmpwalk
                            Dim wirelessuser As WirelessUser = getWirelessUserFromList(data.Value.ToString.Trim, Users)
                            If IsNothing(wirelessuser) = False Then
                                Console.WriteLine("Updating User " & wirelessuser.UserName)
                                wirelessuser.Password = SetWirelessUserPassword(data.OID)
                                If wirelessuser.Password.Length > 0 Then
                                    wirelessuser.StartTime = Date.Now
                                    If SetWirelessUserSessionLifeTime(data.OID, 15) <> -1 Then
                                        wirelessuser.SessionTime = SetWirelessUserSessionLifeTime(data.OID, 0)
                                    End If
                                End If
                            End If
                        Next
                    End If

                End If
            End If

        Catch ex As Exception
            Console.WriteLine("Error in UserAdministration " & ex.Message)
            If Not IsNothing(ex.InnerException) Then
                Console.WriteLine("InnerExeception " & ex.InnerException.ToString)
            End If
        Finally
            snmpwalk = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Linear scan that returns the first entry with an equal UserName. It returns Nothing when
    ''' none matches, and also when the list holds something that is not a WirelessUser.
    ''' </summary>
    Private Function getWirelessUserFromList(ByVal Username As String, ByVal Users As ArrayList) As WirelessUser
        Try
            For Each wifiuser As WirelessUser In Users
                If wifiuser.UserName = Username Then
                    Return wifiuser
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function SetWirelessUserPassword(ByVal OID As String) As String
        Dim baseoid As String = "1.3.6.1.4.1.14179.2.5.10.1.3" 'wlc5PersonaPreSharedKey
        ' The base OID has the same length (28 characters) as the username column prefix, so
        ' Remove leaves the row index of the walked OID. For example "…10.1.1.2.97.98" becomes
        ' ".2.97.98", which is then appended to the pre-shared key column.
        Dim userOid As String = OID.Remove(0, baseoid.Length)
        Dim password As String = ""
        Try
            ' A non-empty AutoPassword acts as a template, so every updated user gets the same
            ' password. Otherwise each user gets its own 8-character random one.
            If Not String.IsNullOrEmpty(Conf.AutoPassword) Then
                password = SetPasswordWithParameters(Conf.AutoPassword)
            Else
                password = RandomPassword.Generate(8, 8)
            End If
            ' Any failure, whether a Nothing result, a false status or an exception, returns an
            ' empty string, which is what callers test with Length.
            Dim result As FGGeneral.SNMP_Data = snmpinfo.SNMPSet(Conf.WirelesscontrollerIP, Conf.WRCommunity, 2, "1.3.6.1.4.1.14179.2.5.10.1.3" & userOid, password, FGGeneral.SNMP_DataType.STRING)
            If IsNothing(result) = False Then
                If result.Status = True Then
                    ' The new password is printed to the console in plain text, as well as being
                    ' returned for the report.
                    Console.WriteLine("Password set : " & password)
                    Return password
                Else
                    Console.WriteLine("Failed to set Password : " & password)
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Console.WriteLine("Error in SetWirelessUserPassword " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes the session-timeout column for the row identified by OID and returns the value
    ''' written, or -1 on any failure.
    ''' </summary>
    Private Function SetWirelessUserSessionLifeTime(ByVal OID As String, Optional ByVal SessionTimeout As Integer = 0) As Integer
        Try
            Dim baseoid As String = "1.3.6.1.4.1.14179.2.5.10.1.5"  'wlc5PersonaSessionTimeout
            Dim userOid As String = OID.Remove(0, baseoid.Length)
            Dim sessiontime As Integer
            ' A positive setting is multiplied by 6000, so 1500 becomes 9,000,000; zero or
            ' negative values are written unchanged. Settings above 357913 would push the product
            ' past the Integer range.
            If Conf.SessionTimeout > 0 Then
                sessiontime = 6000 * Conf.SessionTimeout
            Else
                sessiontime = Conf.SessionTimeout
            End If
            Dim result As FGGeneral.SNMP_Data = snmpinfo.SNMPSet(Conf.WirelesscontrollerIP, Conf.WRCommunity, 2, "1.3.6.1.4.1.14179.2.5.10.1.5" & userOid, sessiontime, FGGeneral.SNMP_DataType.INTEGER)
            If IsNothing(result) = False Then
                If result.Status = True Then
                    ' -1 is the failure sentinel, so a configured timeout of -1, written as is,
                    ' cannot be told apart from a failed set.
                    Return sessiontime
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        Catch ex As Exception
            Console.WriteLine("Error in SetWirelessUserSessionLifeTime " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Creates one row in the controller's user table. The row index is the name length followed by
    ''' the ASCII codes of the name; for "ab" that is "2.97.98".
    ''' </summary>
    Private Function AddWirelessUser(ByVal USerName As String, ByVal LifeTime As Integer, ByVal password As String, ByVal WLanID As Integer, ByVal UserDescription As String) As Boolean
        Dim snmpdatavalues As New ArrayList
        Try
            Dim str As String = StrToDecStr(USerName)
            Dim userlength As Integer = USerName.Length
            Dim result As FGGeneral.SNMP_Data
            Dim snmpdatavalue As FGGeneral.SNMP_Data_Value

            'oid : 1.3.6.1.4.1.14179.2.5.10.1.24.kantsubid.dec-userid
            'value : 0 Delete(6), 1 active(4), 2 notInService(2) or 3 notReady(3)
            snmpdatavalue = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.14179.2.5.10.1.24." & userlength & "." & str, FGGeneral.SNMP_DataType.INTEGER, 4)
            snmpdatavalues.Add(snmpdatavalue)

            '1.3.6.1.4.1.14179.2.5.10.1.2 wlc5PersonaWLanId
            snmpdatavalue = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.14179.2.5.10.1.2." & userlength & "." & str, FGGeneral.SNMP_DataType.INTEGER, WLanID)
            snmpdatavalues.Add(snmpdatavalue)

            '1.3.6.1.4.1.14179.2.5.10.1.5 wlc5PersonaSessionTimeout
            snmpdatavalue = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.14179.2.5.10.1.5." & userlength & "." & str, FGGeneral.SNMP_DataType.INTEGER, LifeTime)
            snmpdatavalues.Add(snmpdatavalue)

            '1.3.6.1.4.1.14179.2.5.10.1.4 wlc5PersonaDescription
            snmpdatavalue = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.14179.2.5.10.1.4." & userlength & "." & str, FGGeneral.SNMP_DataType.STRING, UserDescription)
            snmpdatavalues.Add(snmpdatavalue)

            '1.3.6.1.4.1.14179.2.5.10.1.3 wlc5PersonaPreSharedKey
            snmpdatavalue = New FGGeneral.SNMP_Data_Value("1.3.6.1.4.1.14179.2.5.10.1.3." & userlength & "." & str, FGGeneral.SNMP_DataType.STRING, password)
            snmpdatavalues.Add(snmpdatavalue)

            ' All five values go out in a single set request, so the controller receives the row
            ' status together with every column of the new row. In the SNMPv2 RowStatus
            ' convention, 4 is createAndGo, which creates and activates the row in one step.
            result = snmpinfo.SNMPSetArray(Conf.WirelesscontrollerIP, Conf.WRCommunity, 2, snmpdatavalues)

            ' A Nothing result makes this line throw, and the handler turns that into False.
            Return result.Status

        Catch ex As Exception
            Console.WriteLine("Error in AddWirelessUser " & ex.Message)
            Return False
        End Try
    End Function
    Private Function CheckWirelessUserExist(ByVal UserName As String) As Boolean
        Dim snmpdatavalues As New ArrayList

        Try
            ' Builds the same index as AddWirelessUser, so the lookup reads exactly the row an add
            ' would create.
            Dim str As String = StrToDecStr(UserName)
            Dim userlength As Integer = UserName.Length

            ' A user counts as existing only when its WLAN ID column reads the configured WLanID.
            ' Any other value, or an error, counts as absent, and the caller then tries to add the user.
            If snmpinfo.SNMPGet(Conf.WirelesscontrollerIP, Conf.WRCommunity, 2, "1.3.6.1.4.1.14179.2.5.10.1.2." & (userlength) & "." & str, 5000) = CStr(Conf.WLanID) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Console.WriteLine("Error in CheckWirelessUserExist - UserName " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Joins the ASCII code of each character with dots, so "Tag01" becomes "84.97.103.48.49" and
    ''' an empty name gives "". Encoding.ASCII turns characters outside ASCII into 63, so names that
    ''' differ only in such characters map to the same row index.
    ''' </summary>
    Public Function StrToDecStr(ByVal Username As String) As String
        Try
            Dim StrDec As String = ""
            Dim ascbytes() As Byte

            ascbytes = System.Text.Encoding.ASCII.GetBytes(Username)
            For i As Integer = 0 To ascbytes.Length - 1
                StrDec += CStr(ascbytes(i))
                ' No dot after the last code, so callers can put their own dot in front of the
                ' result.
                If i <> ascbytes.Length - 1 Then
                    StrDec += "."
                End If
            Next
            Return StrDec
        Catch ex As Exception
            Console.WriteLine("Error in strDecStr " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Replaces $yyyy with the four-digit year, $yy with the two-digit year and $q with the quarter
    ''' number; the matching is case-sensitive. For example "Net$yy-Q$q" in the second quarter
    ''' becomes "Net", the two-digit year, then "-Q2".
    ''' </summary>
    Public Function SetPasswordWithParameters(ByVal Password As String) As String
        Try
            ' $yyyy must be handled before $yy; otherwise the two-digit replacement would consume
            ' half of the four-digit placeholder and leave "yy" behind.
            If Password.Contains("$yyyy") Then
                Password = Password.Replace("$yyyy", Format(Date.Now, "yyyy"))
            End If
            If Password.Contains("$yy") Then
                Password = Password.Replace("$yy", Format(Date.Now, "yy"))
            End If
            If Password.Contains("$q") Then
                ' The Integer quarter is converted to text implicitly by Replace.
                Password = Password.Replace("$q", FindQuarterByDate(Date.Now()))

            End If
            Return Password
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Maps the month of the given date to quarters 1 to 4; May (month 5) gives 2.
    ''' </summary>
    Public Function FindQuarterByDate(ByVal QuarterDate As Date) As Integer
        Try
            Dim month As Integer
            month = QuarterDate.Month

            If month >= 1 And month <= 3 Then
                Return 1
            End If
            If month >= 4 And month <= 6 Then
                Return 2
            End If
            If month >= 7 And month <= 9 Then
                Return 3
            End If
            If month >= 10 And month <= 12 Then
                Return 4
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Walks the whole user table, all columns at once, converts it into LocalNetUser rows and
    ''' prints one line per user. The line holds the padded name, the start time and the formatted
    ''' remaining time.
    ''' </summary>
    Public Sub ShowLocalNetUsers()
        Dim snmpdata As New List(Of FGGeneral.SNMP_Walk_Data)
        Try
            snmpdata = snmpinfo.WalkSubTree2(Conf.WirelesscontrollerIP, Conf.WRCommunity, 2, "1.3.6.1.4.1.14179.2.5.10", 5000)
            If IsNothing(snmpdata) = False Then
                Dim sluser As List(Of LocalNetUser) = WalkToLocalNetUser(snmpdata)
                Dim longestusernamelen As Integer = getLongestUsernameLength(sluser)

                Console.WriteLine("Evtelin Wireless WLC Password Manager 1.2")
                Console.WriteLine("")
                Console.WriteLine("Showing LocalNetUsers from WLC " & Conf.WirelesscontrollerIP)
                Console.WriteLine("")

                For Each u As LocalNetUser In sluser
                    Console.Write(getUsername(u.Username, longestusernamelen))
                    Console.Write(" " & u.StartTime)
                    ' RemainingTime is divided by 100 before formatting. Because "/" yields a
                    ' Double, 12345 becomes 123.45.
                    Console.WriteLine(" " & getPrettyTimeFromSeconds(u.RemainingTime / 100))
                Next
                Console.WriteLine("")
                Console.WriteLine("Found " & sluser.Count & " Users.")
            End If

        Catch ex As Exception
            Console.WriteLine("Error in ShowLocalNetUsers " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pads the name on the right with spaces to the given width, so "ab" at width 5 becomes "ab
    ''' ". A name longer than the width makes the space count negative, which throws, and the name
    ''' is then returned unpadded.
    ''' </summary>
    Private Function getUsername(ByVal Username As String, ByVal UsernameLength As Integer)
        Try
            Return Username.Insert(Username.Length, New String(" "c, UsernameLength - Username.Length))
        Catch ex As Exception
            Return Username
        End Try
    End Function

    ''' <summary>
    ''' Gives the padding width for ShowLocalNetUsers. An empty list gives 0, and any exception,
    ''' such as a Nothing username, falls back to 32.
    ''' </summary>
    Private Function getLongestUsernameLength(ByVal LocalUsers As List(Of LocalNetUser)) As Integer
        Dim longestLen As Integer = 0
        Try
            For Each d As LocalNetUser In LocalUsers
                If d.Username.Length > longestLen Then
                    longestLen = d.Username.Length
                End If
            Next
            Return longestLen
        Catch ex As Exception
            Return 32
        End Try
    End Function

    ''' <summary>
    ''' Serializes the shared Conf to settings.xml, indented and in code page 1252, which matches
    ''' the encoding LoadSettings reads. FileMode.Create replaces any existing file.
    ''' </summary>
    Public Function SaveSettings() As Boolean
        Try
            Dim serializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(Wirelessconf))
            ' "/" here and "\" in Main's existence check both resolve to the same file on Windows.
            Dim stream As FileStream = New FileStream(AgentPath & "/settings.xml", FileMode.Create)
            Dim writer As XmlWriter = Nothing
            Try
                Dim writersettings As XmlWriterSettings = New XmlWriterSettings()
                writersettings.Encoding = System.Text.Encoding.GetEncoding(1252)
                writersettings.Indent = True
                writer = XmlWriter.Create(stream, writersettings)
                ' The Finally block closes the writer before the stream, so the writer's buffered
                ' XML is flushed into the file before it is closed.
                serializer.Serialize(writer, Conf)
            Finally
                If Not IsNothing(writer) Then
                    writer.Close()
                End If
                stream.Close()
            End Try
            serializer = Nothing
            Return True
        Catch ex As Exception
            Console.WriteLine("Error in SaveSettings " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deserializes settings.xml into a new Wirelessconf and replaces the shared Conf with it. On
    ''' any exception it prints the error and returns False, leaving Conf as it was.
    ''' </summary>
    Public Function LoadSettings() As Boolean
        Try
            Dim deserializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(GetType(Wirelessconf))
            Dim stream As FileStream = New FileStream(AgentPath & "/settings.xml", FileMode.Open)
            ' Reads with the same code page SaveSettings writes. The True flag lets a byte order
            ' mark override that code page.
            Dim reader As StreamReader = New StreamReader(stream, System.Text.Encoding.GetEncoding(1252), True)
            Conf = CType(deserializer.Deserialize(reader), Wirelessconf)
            stream.Close()
            stream = Nothing
            Return True
        Catch ex As Exception
            Console.WriteLine("Error in LoadSettings " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds LocalNetUser rows from a walk of the whole table by matching each column entry to
    ''' its row through the index after the column prefix.
    ''' </summary>
    Public Function WalkToLocalNetUser(ByVal WalkData As List(Of FGGeneral.SNMP_Walk_Data)) As List(Of LocalNetUser)
        Dim LocalUsers As New List(Of LocalNetUser)
        Dim currentuser As LocalNetUser
        Try
            ' Rows are created only from username column entries, so an entry in any other column
            ' is used only if its row's username came earlier in the list. A walk in OID order
            ' delivers the whole username column first.
            For Each snmp As FGGeneral.SNMP_Walk_Data In WalkData
                Dim tempsnmp As String() = Split(snmp.OID, ".")
                Dim str As String
                Select Case True
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.1.")
                        currentuser = New LocalNetUser
                        ' 29 characters is the column prefix including its trailing dot, so
                        ' UserEntry holds just the row index, for example "2.97.98".
                        currentuser.UserEntry = snmp.OID.Remove(0, 29)
                        currentuser.Username = snmp.Value.ToString()
                        LocalUsers.Add(currentuser)
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.2.")
                        str = snmp.OID.Remove(0, 29)
                        currentuser = LocalUsers.Find(Function(p As LocalNetUser) p.UserEntry = str)
                        If Not IsNothing(currentuser) Then
                            currentuser.UserWlanID = CInt(snmp.Value)
                        End If
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.3.")
                        str = snmp.OID.Remove(0, 29)
                        currentuser = LocalUsers.Find(Function(p As LocalNetUser) p.UserEntry = str)
                        If Not IsNothing(currentuser) Then
                            If Not String.IsNullOrEmpty(snmp.Value) Then
                                currentuser.Password = snmp.Value.ToString()
                            End If
                        End If
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.4.")
                        str = snmp.OID.Remove(0, 29)
                        currentuser = LocalUsers.Find(Function(p As LocalNetUser) p.UserEntry = str)
                        If Not IsNothing(currentuser) Then
                            If Not String.IsNullOrEmpty(snmp.Value) Then
                                currentuser.Description = snmp.Value.ToString()
                            End If
                        End If
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.5.")
                        str = snmp.OID.Remove(0, 29)
                        currentuser = LocalUsers.Find(Function(p As LocalNetUser) p.UserEntry = str)
                        If Not IsNothing(currentuser) Then
                            currentuser.LifeTime = CLng(snmp.Value)
                        End If
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.6.")
                        str = snmp.OID.Remove(0, 29)
                        currentuser = LocalUsers.Find(Function(p As LocalNetUser) p.UserEntry = str)
                        If Not IsNothing(currentuser) Then
                            Dim localZone As TimeZoneInfo = TimeZoneInfo.Local
                            ' The value is converted by UTCtoDateTime and then shifted into the
                            ' machine's local time zone.
                            currentuser.StartTime = TimeZoneInfo.ConvertTimeFromUtc(UTCtoDateTime(CLng(snmp.Value)), localZone)
                        End If
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.7.")
                        str = snmp.OID.Remove(0, 29)
                        currentuser = LocalUsers.Find(Function(p As LocalNetUser) p.UserEntry = str)
                        If Not IsNothing(currentuser) Then
                            currentuser.RemainingTime = CLng(snmp.Value)
                        End If
                    Case snmp.OID.StartsWith("1.3.6.1.4.1.14179.2.5.10.1.24.")
                        ' 30 instead of 29 because column 24 has a two-digit number.
                        str = snmp.OID.Remove(0, 30)
                        currentuser = LocalUsers.Find(Function(p As LocalNetUser) p.UserEntry = str)
                        If Not IsNothing(currentuser) Then
                            currentuser.RowStatus = CInt(snmp.Value)
                        End If
                End Select


            Next
            Return LocalUsers
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
