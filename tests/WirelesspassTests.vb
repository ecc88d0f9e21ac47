Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml.Serialization
Imports Xunit

''' <summary>
''' Debian's python3-aiosmtpd as the mail server: a sink on 127.0.0.1 (a free port) that keeps every
''' mail it receives in a Maildir.
''' </summary>
Public Class MailSinkFixture
    Implements IDisposable

    Public ReadOnly Port As Integer
    ''' <summary>
    ''' A new GUID per fixture keeps runs apart; MailWith reads only the "new" subfolder of this
    ''' directory.
    ''' </summary>
    Public ReadOnly MailDir As String = Path.Combine(Path.GetTempPath(), "wirelesspass-mail-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Sink As Process

    Public Sub New()
        Port = FreeTcpPort()
        Sink = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & Port & " -c aiosmtpd.handlers.Mailbox " & MailDir) With {.UseShellExecute = False})
        ' WaitForTcpPort returns without error after its hundred tries, so a sink that never came
        ' up shows only later, when MailWith finds no mail and returns Nothing.
        WaitForTcpPort(Port)
    End Sub

    ''' <summary>The decoded parts (headers, content) of the kept mail whose text parts contain marker.</summary>
    Public Function MailWith(marker As String) As List(Of KeyValuePair(Of String, Byte()))
        ' Files are searched in the order the file system gives, and the first match wins, so each
        ' test's marker carries its own tag plus a trailing space, which keeps a tag from matching
        ' a longer tag that begins with it.
        For Each f As String In Directory.GetFiles(Path.Combine(MailDir, "new"))
            Dim parts As List(Of KeyValuePair(Of String, Byte())) = MimeParts(File.ReadAllText(f))
            ' Only part contents are searched, not headers; PDF bytes are decoded as UTF-8 as
            ' well, where invalid bytes become replacement characters rather than an error.
            If parts.Any(Function(p) Encoding.UTF8.GetString(p.Value).Contains(marker)) Then Return parts
        Next
        ' Callers chain First or Single onto the result, which then throws when no mail matched.
        Return Nothing
    End Function

    ''' <summary>
    ''' Recursive: a multipart body yields the parts of each child, so the result is the flat list
    ''' of leaf parts, each as head text and decoded bytes; the input needs a blank line, or
    ''' headBody(1) does not exist.
    ''' </summary>
    Private Shared Function MimeParts(raw As String) As List(Of KeyValuePair(Of String, Byte()))
        ' A count of 2 splits only at the first blank line, so blank lines inside the body stay in
        ' it.
        Dim headBody() As String = raw.Replace(vbCrLf, vbLf).Split(New String() {vbLf & vbLf}, 2, StringSplitOptions.None)
        Dim result As New List(Of KeyValuePair(Of String, Byte()))
        ' The boundary may be quoted or bare and ends at a quote, semicolon or line break.
        Dim boundary As Match = Regex.Match(headBody(0), "boundary=""?([^"";\n]+)", RegexOptions.IgnoreCase)
        If boundary.Success Then
            ' Skip(1) drops the preamble. For body "pre\n--b\nA\n\nx\n--b--", the split gives
            ' "pre\n", "\nA\n\nx\n" and "--"; only the middle chunk is parsed.
            For Each chunk As String In headBody(1).Split(New String() {"--" & boundary.Groups(1).Value}, StringSplitOptions.None).Skip(1)
                ' A chunk that starts with "--" follows the closing delimiter; TrimStart removes
                ' the line break after the delimiter so the nested head starts at its first
                ' header.
                If Not chunk.StartsWith("--") Then result.AddRange(MimeParts(chunk.TrimStart(ChrW(10))))
            Next
        ElseIf headBody(0).ToLowerInvariant().Contains("base64") Then
            ' Any head that mentions base64, in any case, is decoded; whitespace is removed first
            ' because the encoded body is wrapped over lines.
            result.Add(New KeyValuePair(Of String, Byte())(headBody(0), Convert.FromBase64String(Regex.Replace(headBody(1), "\s", ""))))
        Else
            ' Other parts keep their text with no transfer decoding.
            result.Add(New KeyValuePair(Of String, Byte())(headBody(0), Encoding.UTF8.GetBytes(headBody(1))))
        End If
        Return result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The class fixture is disposed after the last test of the class, so the sink and its
        ' mails live that long.
        Sink.Kill()
        Sink.WaitForExit()
        If Directory.Exists(MailDir) Then Directory.Delete(MailDir, True)
    End Sub
End Class

''' <summary>
''' 001 wirelesspass, started as its README says (mono wirelesspass.exe [list], MONO_IOMAP=all, settings.xml
''' beside the exe) against the WLC stand-in (the snmpd fixture, "host/port" in WirelesscontrollerIP, with stubs/SnmpDevice serving data/wlc.txt) and
''' the mail sink. Each test uses its own user tag, as the controller's rows outlive a test.
''' </summary>
<Collection("snmpd")>
Public Class WirelesspassTests
    Implements IClassFixture(Of MailSinkFixture), IDisposable

    ''' <summary>
    ''' Column appends the column number and the user's index to this prefix.
    ''' </summary>
    Private Const UserTable As String = ".1.3.6.1.4.1.14179.2.5.10.1."
    Private ReadOnly Mail As MailSinkFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own directory, executable
    ''' copy and settings.xml.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "wirelesspass-" & Guid.NewGuid().ToString("N"))

    Public Sub New(mail As MailSinkFixture)
        Me.Mail = mail
        Directory.CreateDirectory(Dir)
        ' The program reads settings.xml beside the executable and writes its PDF there, so it
        ' runs from this copy.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "wirelesspass.exe"), Path.Combine(Dir, "wirelesspass.exe"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>A settings.xml for this machine: the stand-in controller and the mail sink.</summary>
    Private Function Settings(tag As String, count As Integer, Optional unique As Boolean = False) As Global.wirelesspass.Wirelessconf
        ' Only the tag, count and uniqueness vary; the error message includes the tag so each
        ' test's error mail can be told apart.
        Return New Global.wirelesspass.Wirelessconf With {
            .WirelesscontrollerIP = SnmpdFixture.Address, .WRCommunity = "private", .UsernameTag = tag, .UniqueUsers = unique,
            .Mailserver = "127.0.0.1:" & Mail.Port, .receptionsEmail = "reception@localhost", .senderEmail = "wlc@localhost",
            .SSID = "Guests", .usertablefilename = "Adgang", .userErrormessage = "Ingen brugere " & tag, .SessionTimeout = 60,
            .WirelessUserCount = count, .WLanID = 1, .WirelessUserDescription = "Wireless Guest User", .NetworkSecurityKey = "",
            .HeaderLabel = "Adgang", .SSIDLabel = "SSID", .UsernameLabel = "Username", .PasswordLabel = "Password",
            .NetworkSecurityKeyLabel = "Key", .TimeSpanLabel = "Fra", .AutoPassword = ""}
    End Function

    Private Function Run(conf As Global.wirelesspass.Wirelessconf, Optional args As String = "") As String
        If conf IsNot Nothing Then
            ' Code page 1252 matches how W0 reads the template the program writes.
            Using w As New StreamWriter(Path.Combine(Dir, "settings.xml"), False, Encoding.GetEncoding(1252))
                Call New XmlSerializer(GetType(Global.wirelesspass.Wirelessconf)).Serialize(w, conf)
            End Using
        End If
        ' Only standard output is captured; MONO_PATH lets mono load assemblies from the test
        ' output folder.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Dir, "wirelesspass.exe") & """ " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
        Using p As Process = Process.Start(psi)
            ' The output is read to the end before WaitForExit, so a full pipe cannot block the
            ' child while the test waits for it to exit.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>One column of a user's row on the controller, read with snmpget ("" when absent).</summary>
    Private Function Column(col As Integer, user As String) As String
        ' The index is the name's length, then its ASCII codes: "wpa01" gives
        ' "5.119.112.97.48.49".
        Dim index As String = user.Length & "." & String.Join(".", Encoding.ASCII.GetBytes(user))
        ' -Oqv prints only the value; reads use community public.
        Dim psi As New ProcessStartInfo("snmpget", "-v2c -c public -Oqv " & SnmpdFixture.Host & ":" & SnmpdFixture.Port & " " & UserTable & col & "." & index) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            Dim v As String = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            ' A "No Such Object" or "No Such Instance" reply maps to ""; string values come back
            ' quoted, so the quotes are trimmed.
            Return If(v.StartsWith("No Such"), "", v.Trim(""""c))
        End Using
    End Function

    Private Shared Function PdfText(pdf As Byte()) As String
        Dim f As String = Path.GetTempFileName()
        File.WriteAllBytes(f, pdf)
        Using p As Process = Process.Start(New ProcessStartInfo("pdftotext", """" & f & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' The temporary file is deleted only after pdftotext has read it and exited.
            File.Delete(f)
            Return text
        End Using
    End Function

    <Fact>
    Public Sub W0_FirstRunWritesTemplateAndStops()
        ' With Nothing, no settings.xml exists, so the program writes its default template and
        ' stops before generating users.
        Dim output As String = Run(Nothing)
        Assert.Contains("Configuration file not found, creating new configuiration file.", output)
        Assert.DoesNotContain("Generating", output)
        Assert.Contains("<WirelesscontrollerIP> </WirelesscontrollerIP>", File.ReadAllText(Path.Combine(Dir, "settings.xml"), Encoding.GetEncoding(1252)))
        Using r As New StreamReader(Path.Combine(Dir, "settings.xml"), Encoding.GetEncoding(1252))
            Dim conf = CType(New XmlSerializer(GetType(Global.wirelesspass.Wirelessconf)).Deserialize(r), Global.wirelesspass.Wirelessconf)
            Assert.Equal(1500, conf.SessionTimeout)
            Assert.Equal("Trådløs Internet Adgang", conf.HeaderLabel)
        End Using
    End Sub

    ''' <summary>Names tag01…tag09 then tag10…: created, given a new password and lifetime, mailed with the PDF.</summary>
    <Fact>
    Public Sub W1_TagUsersAreCreatedRotatedAndMailed()
        Dim output As String = Run(Settings("wpa", 11))
        ' A count of 11 gives two-digit numbers, wpa01 to wpa11; SessionTimeout 60 shows as 360000
        ' in column 5.
        For Each user As String In {"wpa01", "wpa09", "wpa10", "wpa11"}
            Assert.Contains("Adding user to Wireless controller : " & user & vbLf, output.Replace(vbCrLf, vbLf))
            Assert.Equal(user, Column(1, user))
            Assert.Equal("360000", Column(5, user))
            Assert.NotEqual("test1234", Column(3, user))
            Assert.Equal(8, Column(3, user).Length)
        Next
        ' No unpadded name such as wpa1 is created.
        Assert.Equal("", Column(1, "wpa1"))
        Dim parts = Mail.MailWith("Wireles bruger oversigt wpa ")
        ' The HTML and PDF parts are found by their part headers.
        Dim html As String = Encoding.UTF8.GetString(parts.First(Function(p) p.Key.Contains("text/html")).Value)
        Assert.Contains(">wpa11</FONT></td>", html)
        Assert.Contains(">" & Column(3, "wpa11") & "</FONT></td>", html)
        Dim pdf As String = PdfText(parts.First(Function(p) p.Key.Contains(".pdf")).Value)
        Assert.Contains("Username : wpa01", pdf)
        Assert.Contains("Password : " & Column(3, "wpa10"), pdf)
        ' Day and month have no leading zero: day 5 of month 3 gives "Adgang 5-3-" then the year.
        Assert.True(File.Exists(Path.Combine(Dir, "Adgang " & Date.Now.Day & "-" & Date.Now.Month & "-" & Date.Now.Year & ".pdf")))
    End Sub

    <Fact>
    Public Sub W1_UniqueUsersGetGeneratedNames()
        Dim output As String = Run(Settings("wpu", 2, True))
        ' Generated names are taken from the program's "Username" lines, one per user.
        Dim names As List(Of String) = Regex.Matches(output, "^Username (\S+)", RegexOptions.Multiline).Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Assert.Equal(2, names.Distinct().Count())
        Dim pdf As String = PdfText(Mail.MailWith("Wireles bruger oversigt wpu ").First(Function(p) p.Key.Contains(".pdf")).Value)
        For Each user As String In names
            ' A lowercase letter, then seven of a to z and 2 to 9.
            Assert.Matches("^[a-z][a-z2-9]{7}$", user)
            Assert.Equal(user, Column(1, user))
            Assert.NotEqual("test1234", Column(3, user))
            Assert.Contains("Username : " & user, pdf)
            Assert.Contains("Password : " & Column(3, user), pdf)
        Next
    End Sub

    <Fact>
    Public Sub CountOfOneUsesTheBareTag()
        ' With a count of 1 the tag itself is the user name, with no number.
        Dim output As String = Run(Settings("wpone", 1))
        Assert.Contains("Adding user to Wireless controller : wpone" & vbLf, output.Replace(vbCrLf, vbLf))
        Assert.Equal("wpone", Column(1, "wpone"))
        Assert.Equal("", Column(1, "wpone01"))
    End Sub

    <Fact>
    Public Sub AutoPasswordTemplateGivesEveryUserTheDatePassword()
        Dim conf = Settings("wpt", 2)
        conf.AutoPassword = "Wifi$yyyy$yy-$q"
        Run(conf)
        ' $yyyy gives four year digits, $yy two, and $q the quarter (Month + 2) \ 3: month 5 gives
        ' 7 \ 3 = 2.
        Dim expected As String = "Wifi" & Date.Now.ToString("yyyy") & Date.Now.ToString("yy") & "-" & ((Date.Now.Month + 2) \ 3)
        Assert.Equal(expected, Column(3, "wpt01"))
        Assert.Equal(expected, Column(3, "wpt02"))
    End Sub

    ''' <summary>guest01 is in wlc.txt: it is updated, not created again; lobby does not carry the tag and is left alone.</summary>
    <Fact>
    Public Sub ExistingUsersAreNotCreatedAgain()
        ' guest01 and lobby are rows already on the controller.
        Dim output As String = Run(Settings("guest", 2))
        Assert.Contains("Adding user to Wireless controller : guest02", output)
        Assert.DoesNotContain("Adding user to Wireless controller : guest01", output)
        Assert.Contains("Updating User guest01", output)
        Assert.Equal("Reception desk", Column(4, "guest01"))
        Assert.NotEqual("Welcome2026", Column(3, "guest01"))
        Assert.Equal("Lobby2026", Column(3, "lobby"))
    End Sub

    ''' <summary>On WLAN 2 the users that the first run created count as existing on the second.</summary>
    <Fact>
    Public Sub UsersOfTheConfiguredWlanAreNotCreatedAgain()
        Dim conf = Settings("wpw", 1)
        conf.WLanID = 2
        Assert.Contains("Adding user to Wireless controller : wpw", Run(conf))
        ' The second Run rewrites the same settings and finds wpw on WLAN 2.
        Assert.DoesNotContain("Adding user", Run(conf))
    End Sub

    ''' <summary>With a read-only community nothing can be created or set, so the error mail goes out.</summary>
    <Fact>
    Public Sub NoUserHandledSendsTheErrorMail()
        Dim conf = Settings("wpnone", 1)
        ' Community public is read-only, so every create and set fails.
        conf.WRCommunity = "public"
        Run(conf)
        Dim parts = Mail.MailWith("Fejl ved Wireles bruger Oprettelse wpnone ")
        ' The error mail is a single part carrying userErrormessage.
        Assert.Contains("Ingen brugere wpnone", Encoding.UTF8.GetString(parts.Single().Value))
    End Sub

    <Fact>
    Public Sub W2_ListPrintsEachUserAndTheCount()
        Dim output As String = Run(Settings("wplist", 1), "list")
        ' A fixed UTC instant, shown in local time with the current culture, as the program prints
        ' it.
        Dim start As String = CStr(TimeZoneInfo.ConvertTimeFromUtc(New Date(2026, 12, 15, 8, 0, 0), TimeZoneInfo.Local))
        Assert.Matches("lobby +" & Regex.Escape(start) & " 1d 0h 0m 0s", output)
        Assert.Matches("guest01 +" & Regex.Escape(start) & " 1h 0m 0s", output)
        Assert.Matches("Found [0-9]+ Users.", output)
        Assert.DoesNotContain("Generating", output)
    End Sub

    <Fact>
    Public Sub W3_EmptyMailServerStopsWithItsMessage()
        Dim conf = Settings("wpbad", 1)
        conf.Mailserver = ""
        Dim output As String = Run(conf)
        ' The program stops with only this message, and the controller gains no user.
        Assert.Equal("Kan ikke finde konfiguration fil. Opretter ny fil.", output.Trim())
        Assert.Equal("", Column(1, "wpbad"))
    End Sub
End Class
