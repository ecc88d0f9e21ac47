Imports System.IO
Imports System.Net
Imports RedFishApiStandard
Imports RedfishApiStandardClasses
Imports Xunit

''' <summary>
''' Starts the Redfish BMC stand-in on 127.0.0.1 twice: over http and over https with a server certificate from a
''' throw-away CA that Mono is made to trust (cert-sync --user into a temporary XDG_CONFIG_HOME), and once more over
''' https with a self-signed certificate nobody trusts.
''' </summary>
Public Class RedfishBmcFixture
    Implements IDisposable

    ''' <summary>
    ''' Unique temporary folder for this fixture. Every openssl, cert-sync and BMC process runs with
    ''' it as working directory, so bare names such as ca.key and mockup resolve here; Dispose
    ''' deletes it with everything inside.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "redfishtests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly HttpHost, HttpsHost, UntrustedHost As String
    ''' <summary>
    ''' The field initializer runs before the constructor body changes the variable, so this holds
    ''' the caller's value for Dispose to put back. If it was unset, restoring Nothing removes the
    ''' variable again.
    ''' </summary>
    Private ReadOnly OldXdg As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
    Private ReadOnly Bmcs As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' Must come before cert-sync --user so the user trust store it writes lands under Dir
        ' rather than the real user's configuration. Child processes started afterwards inherit
        ' the setting.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "xdg"))
        ' Throw-away CA valid for one day; basicConstraints CA:TRUE and keyCertSign let it sign
        ' the server certificate below.
        Run("openssl", "req -x509 -newkey rsa:2048 -nodes -keyout ca.key -out ca.crt -days 1 -subj /CN=RedfishTestCA -addext basicConstraints=critical,CA:TRUE -addext keyUsage=critical,keyCertSign")
        MakeKey("server")
        ' CSR for the filtered server key; its CN alone would not satisfy the host name check,
        ' hence the IP SAN added when signing.
        Run("openssl", "req -new -key server.key -out server.csr -subj /CN=127.0.0.1")
        File.WriteAllText(Path.Combine(Dir, "ext.cnf"), "subjectAltName=IP:127.0.0.1" & vbLf)
        ' CA-signed server certificate written as DER server.cer, the file passed to the first BMC
        ' with server.pvk.
        Run("openssl", "x509 -req -in server.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 1 -extfile ext.cnf -outform DER -out server.cer")
        MakeKey("self")
        ' Self-signed certificate with the same SAN, so the only thing that can fail against it is
        ' trust in its issuer, not the name.
        Run("openssl", "req -x509 -key self.key -outform DER -out self.cer -days 1 -subj /CN=127.0.0.1 -addext subjectAltName=IP:127.0.0.1")
        ' Adds only the throw-away CA to the user store under the redirected XDG_CONFIG_HOME.
        Run("cert-sync", "--user ca.crt")

        ' The stand-in's mockup, plus the test's own resources
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        CopyTree(Path.Combine(bin, "mockup"), Path.Combine(Dir, "mockup"))
        ' Copied second with overwrite, so a test resource replaces a mockup file of the same
        ' relative path.
        CopyTree(Path.Combine(bin, "data", "redfish"), Path.Combine(Dir, "mockup"))

        ' One port per listener: http and https of the trusted BMC, and https of the untrusted
        ' one.
        Dim p1 = FreeTcpPort(), p2 = FreeTcpPort(), p3 = FreeTcpPort()
        ' The first BMC serves both protocols with the CA-signed pair; StartBmc returns only after
        ' both ports accept connections.
        StartBmc("--http " & p1 & " --https " & p2 & " --cert server.cer --key server.pvk", p1, p2)
        ' The second BMC serves only https with the self-signed pair, behind UntrustedHost.
        StartBmc("--https " & p3 & " --cert self.cer --key self.pvk", p3)
        HttpHost = "127.0.0.1:" & p1
        HttpsHost = "127.0.0.1:" & p2
        UntrustedHost = "127.0.0.1:" & p3
    End Sub

    ''' <summary>
    ''' Runs a tool in Dir and returns its standard output. A non-zero exit code throws, with the
    ''' command line and standard error text, which aborts the fixture.
    ''' </summary>
    Private Function Run(exe As String, args As String) As String
        Dim psi As New ProcessStartInfo(exe, args) With {.WorkingDirectory = Dir, .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' Assigning to the function name sets the value returned when the Using block ends.
            Run = p.StandardOutput.ReadToEnd()
            Dim err As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(exe & " " & args & ": " & err)
        End Using
    End Function

    ''' <summary>
    ''' NAME.key and NAME.pvk of an RSA key whose d, dP, dQ and qInv start with no zero byte: Mono's HttpListener
    ''' resets the TLS connections of some other keys (one in twenty).
    ''' </summary>
    Private Sub MakeKey(name As String)
        ' Maps each field name in openssl's text dump to the count of significant hex digits of
        ' its value.
        Dim digits As Dictionary(Of String, Integer)
        Do
            ' A fresh key each pass; the loop repeats until the key passes the digit checks.
            Run("openssl", "genrsa -out " & name & ".key 2048")
            ' The pattern takes a "name:" line followed by indented lines of hex pairs. Spaces,
            ' newlines and colons are removed, then leading zeros are trimmed, so "00:c3:1a"
            ' counts 4 digits and "00:0c:1a" counts 3.
            digits = Text.RegularExpressions.Regex.Matches(Run("openssl", "rsa -in " & name & ".key -noout -text"), "(\w+):\s*\n((?:\s+[0-9a-f:]+\n)+)").Cast(Of Text.RegularExpressions.Match)().ToDictionary(
                Function(m) m.Groups(1).Value, Function(m) Text.RegularExpressions.Regex.Replace(m.Groups(2).Value, "[\s:]", "").TrimStart("0"c).Length)
        Loop Until digits("privateExponent") > 510 AndAlso {"exponent1", "exponent2", "coefficient"}.All(Function(n) digits(n) > 254)
        ' Converts the accepted key to an unencrypted PVK, the form the BMC's --key option is
        ' given.
        Run("openssl", "rsa -in " & name & ".key -outform PVK -pvk-none -out " & name & ".pvk")
    End Sub

    Private Shared Sub CopyTree(src As String, dst As String)
        For Each f As String In Directory.GetFiles(src, "*", SearchOption.AllDirectories)
            ' Strips the source prefix and its separator to get the relative path. For example,
            ' src/a/b.json becomes dst/a/b.json, creating dst/a first.
            Dim target As String = Path.Combine(dst, f.Substring(src.Length).TrimStart(Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target, True)
        Next
    End Sub

    ''' <summary>
    ''' The cert and key names in args are relative and resolve in Dir. The admin/redfish
    ''' credentials here are the ones Client and the session tests use.
    ''' </summary>
    Private Sub StartBmc(args As String, ParamArray ports As Integer())
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RedfishBmc.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ --root mockup --user admin --password redfish " & args) With {.WorkingDirectory = Dir, .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim p As Process = Process.Start(psi)
        Bmcs.Add(p)
        p.BeginOutputReadLine()
        ' The constructor continues only once every listed port listens, so no test meets a BMC
        ' that is still starting.
        For Each port As Integer In ports
            WaitForTcpPort(port)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In Bmcs
            p.Kill()
            p.WaitForExit()
        Next
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", OldXdg)
        Directory.Delete(Dir, True)
    End Sub
End Class

' One BMC stand-in and one trusted CA for every class that needs them: Mono keeps the first trust store it reads.
<CollectionDefinition("redfish")>
Public Class RedfishCollection
    Implements ICollectionFixture(Of RedfishBmcFixture)
End Class

''' <summary>
''' Joins the shared collection, so this class gets the one RedfishBmcFixture instance and its trust
''' store instead of building its own.
''' </summary>
<Collection("redfish")>
Public Class RedfishTests

    Private ReadOnly Bmc As RedfishBmcFixture

    Public Sub New(fixture As RedfishBmcFixture)
        Bmc = fixture
    End Sub

    ''' <summary>
    ''' Picks HttpsHost for https and HttpHost otherwise; http is the default.
    ''' </summary>
    Private Function Client(Optional prot As RedfishApiClass.HTTPProtocol = RedfishApiClass.HTTPProtocol.http) As RedfishApiClass
        Return New RedfishApiClass(If(prot = RedfishApiClass.HTTPProtocol.http, Bmc.HttpHost, Bmc.HttpsHost), "admin", "redfish", prot)
    End Function

    ''' <summary>
    ''' Discovers the service root anew on each call, so every test starts from the live BMC rather
    ''' than cached state.
    ''' </summary>
    Private Function Root(rf As RedfishApiClass) As ServiceRoot
        Return rf.redfishDiscoverServiceRoot().Root
    End Function

    <Theory>
    <InlineData(RedfishApiClass.HTTPProtocol.http)>
    <InlineData(RedfishApiClass.HTTPProtocol.https)>
    Public Sub R1_ServiceRoot(prot As RedfishApiClass.HTTPProtocol)
        ' With https this connects to the CA-signed listener, so passing depends on cert-sync
        ' having made the CA trusted.
        Dim res = Client(prot).redfishDiscoverServiceRoot()
        Assert.True(res.Status, res.StatusText)
        Assert.Equal("Contoso BMC Mockup", res.Root.Product)
        Assert.Equal("Contoso", res.Root.Vendor)
        Assert.Equal("1.15.0", res.Root.RedfishVersion)
        Assert.Equal("/redfish/v1/Chassis", res.Root.Chassis.odataid)
    End Sub

    <Fact>
    Public Sub R2_ChassisList()
        Dim rf = Client()
        Dim res = rf.redfishDiscoverChassisList(Root(rf))
        Assert.True(res.Status, res.StatusText)
        Assert.Equal("1U", res.ChassisList.Single().Id)
        ' redfishDiscoverChassis returns full chassis documents, whose Thermal link the list of
        ' ids above does not hold.
        Assert.Equal("/redfish/v1/Chassis/1U/Thermal", rf.redfishDiscoverChassis(Root(rf)).Single().Thermal.odataid)
    End Sub

    <Fact>
    Public Sub R3_ComputerSystems()
        Dim rf = Client()
        Dim res = rf.redfishDiscoverSystems(Root(rf))
        Assert.True(res.Status, res.StatusText)
        Assert.Equal("WebFrontEnd483", res.ComputerSystem.Single().Name)
    End Sub

    <Fact>
    Public Sub R4_SystemStorage()
        Dim rf = Client()
        Dim sys = rf.redfishDiscoverSystems(Root(rf)).ComputerSystem.Single()
        Assert.Equal("Local Storage Controller", rf.redfishDiscoverStorage(sys).Single().Name)
    End Sub

    <Fact>
    Public Sub R5_ChassisThermalPowerSensors()
        Dim rf = Client()
        Dim cha = rf.redfishDiscoverChassis(Root(rf)).Single()
        Assert.Equal("Thermal", rf.DiscoverThermal(cha).Id)
        Assert.Equal("Power", rf.DiscoverPower(cha).Id)
        Assert.Equal("Chassis Sensors", rf.DiscoverSensors(cha).Name)
        ' Fetching the Power link by hand and parsing it with getPowerFromJson must give the same
        ' document as DiscoverPower.
        Assert.Equal("Power", rf.getPowerFromJson(rf.getRedfishJsonData(cha.Power.odataid).JsonData).Id)
    End Sub

    <Theory>
    <InlineData("redfishGetChassisByChassisURI", "Chassis", "/redfish/v1/Chassis/1U", "1U")>
    <InlineData("redfishGetComputerSystemByComputerSystemURI", "ComputerSystem", "/redfish/v1/Systems/437XR1138R2", "437XR1138R2")>
    <InlineData("redfishGetChassisThermalByURI", "Thermal", "/redfish/v1/Chassis/1U/Thermal", "Thermal")>
    <InlineData("redfishGetChassisThermalSubsystemByURI", "ThermalSubsystem", "/redfish/v1/Chassis/1U/ThermalSubsystem", "ThermalSubsystem")>
    <InlineData("redfishGetChassisPowerByURI", "Power", "/redfish/v1/Chassis/1U/Power", "Power")>
    <InlineData("redfishGetPDUPowerSensorByURI", "PDUPowerSensor", "/redfish/v1/PowerEquipment/RackPDUs/1/Sensors/PDUPower", "PDUPower")>
    <InlineData("redfishGetChassisSensorsByURI", "Sensors", "/redfish/v1/Chassis/1U/Sensors", Nothing)>
    <InlineData("redfishGetFanByURI", "Fan", "/redfish/v1/Chassis/1U/ThermalSubsystem/Fans/Bay1", "Bay1")>
    <InlineData("redfishGetThermalSubsystemFanByURI", "Fan", "/redfish/v1/Chassis/1U/ThermalSubsystem/Fans/Bay1", "Bay1")>
    <InlineData("redfishGetThermalSubsystemMetricsByURI", "Metrics", "/redfish/v1/Chassis/1U/ThermalSubsystem/ThermalMetrics", "ThermalMetrics")>
    <InlineData("redfishGetTempByURI", "Temperature", "/redfish/v1/Chassis/1U/Sensors/CPU1Temp", "CPU1Temp")>
    <InlineData("redfishGetChassisSensorByDataSourceURI", "Sensor", "/redfish/v1/Chassis/1U/Sensors/CPU1Temp", "CPU1Temp")>
    <InlineData("redfishGetThermalSubsystemTempByURI", "Temperature", "/redfish/v1/Chassis/1U/Sensors/CPU1Temp", "CPU1Temp")>
    <InlineData("redfishGetChassisPowerSubsystemByURI", "PowerSubsystem", "/redfish/v1/Chassis/1U/PowerSubsystem", "PowerSubsystem")>
    <InlineData("redfishGetChassisPowerSupplyByURI", "PowerSupply", "/redfish/v1/Chassis/1U/PowerSubsystem/PowerSupplies/Bay1", "Bay1")>
    <InlineData("redfishGetChassisSubsystemPowerSupplyByURI", "SubsystemPowerSupply", "/redfish/v1/Chassis/1U/PowerSubsystem/PowerSupplies/Bay1", "Bay1")>
    <InlineData("redfishGetSystemsStorageByURI", "Storage", "/redfish/v1/Systems/437XR1138R2/Storage/1", "1")>
    <InlineData("redfishGetSystemsStorageDriveByURI", "Drive", "/redfish/v1/Systems/437XR1138R2/Storage/1/Drives/Disk0", "Disk0")>
    <InlineData("redfishGetSystemsMemoryInstanceByURI", "MemoryInstance", "/redfish/v1/Systems/437XR1138R2/Memory/DIMM1", "DIMM1")>
    <InlineData("redfishGetCollectionByURI", "RedfishCollection", "/redfish/v1/PowerEquipment/RackPDUs", Nothing)>
    <InlineData("redfishGetPowerDistributionByURI", "PowerDistribution", "/redfish/v1/PowerEquipment/RackPDUs/1", "1")>
    Public Sub R6_GetByURI(method As String, member As String, uri As String, id As String)
        ' Calls the method named in the row late-bound, with the URI as its only argument. The
        ' result must expose Status, StatusText, URI and a property named by member.
        Dim res = CallByName(Client(), method, CallType.Method, uri)
        Assert.True(res.Status, res.StatusText)
        Assert.Equal(uri, res.URI)
        Dim doc = CallByName(res, member, CallType.Get)
        ' Collections and the Sensors document carry no Id to compare, so those rows only check
        ' that a document came back.
        If id Is Nothing Then
            Assert.NotNull(doc)
        Else
            Assert.Equal(id, doc.Id)
        End If
    End Sub

    <Fact>
    Public Sub R7_Collections()
        Dim rf = Client()
        Dim r = Root(rf)
        Assert.Equal("/redfish/v1/Managers/BMC", rf.getManagersRedfishCollection(r).Members.Single().odataid)
        Assert.Equal("/redfish/v1/Chassis/1U", rf.getChassisRedfishCollection(r).Members.Single().odataid)
        Assert.Equal("/redfish/v1/Systems/437XR1138R2", rf.getSystemsRedfishCollection(r).Members.Single().odataid)
        Dim sys = rf.getSystemFromJson(rf.getRedfishJsonData("/redfish/v1/Systems/437XR1138R2").JsonData)
        Assert.Equal("/redfish/v1/Systems/437XR1138R2/Storage/1", rf.getStorageRedfishCollection(sys).Members.Single().odataid)
    End Sub

    <Theory>
    <InlineData(RedfishApiClass.HTTPProtocol.http)>
    <InlineData(RedfishApiClass.HTTPProtocol.https)>
    Public Sub R8_SessionLoginLogout(prot As RedfishApiClass.HTTPProtocol)
        Dim rf = Client(prot)
        ' Besides returning the session, this stores it on the client, as the Assert.Same below
        ' checks.
        Dim session = rf.getRedfishSession(Root(rf))
        Assert.False(String.IsNullOrEmpty(session.XAuthToken))
        Assert.StartsWith("/redfish/v1/SessionService/Sessions/", session.Location)
        Assert.Same(session, rf._RedfishSession)
        ' the token alone (no Basic credentials) is accepted until the session is deleted
        Assert.True(rf.getRedfishJsonData("/redfish/v1/Chassis", False, session.XAuthToken).Status)
        ' After deletion the same token must be refused with 401, proving the session really ended
        ' on the BMC.
        Assert.True(rf.deleteRedfishSession(session))
        Assert.Equal(HttpStatusCode.Unauthorized, rf.getRedfishJsonData("/redfish/v1/Chassis", False, session.XAuthToken).ResponseCode)
    End Sub

    <Fact>
    Public Sub WithoutCredentialsOnlyTheServiceRootAnswers()
        ' Constructor without user name or password; only the service root is expected to answer
        ' anonymously.
        Dim rf As New RedfishApiClass(Bmc.HttpHost, RedfishApiClass.HTTPProtocol.http)
        Assert.True(rf.redfishDiscoverServiceRoot().Status)
        Dim res = rf.redfishGetChassisByChassisURI("/redfish/v1/Chassis/1U")
        Assert.False(res.Status)
        Assert.Contains("Unauthorized", res.StatusText)
        Assert.Equal(HttpStatusCode.Unauthorized, rf.getRedfishJsonData("/redfish/v1/Chassis/1U").ResponseCode)
    End Sub

    <Fact>
    Public Sub UntrustedCertificateFails()
        ' Credentials are valid, so a failure here comes from the certificate alone.
        Dim rf As New RedfishApiClass(Bmc.UntrustedHost, "admin", "redfish", RedfishApiClass.HTTPProtocol.https)
        Dim res = rf.redfishDiscoverServiceRoot()
        Assert.False(res.Status)
        ' Mono's TLS reports the refused certificate either itself or as the server's side of the aborted handshake.
        Assert.Matches("CERTIFICATE_VERIFY_FAILED|Authentication failed", res.StatusText)
    End Sub

    <Fact>
    Public Sub MissingResourceFails()
        Dim rf = Client()
        Dim res = rf.redfishGetChassisByChassisURI("/redfish/v1/Chassis/9Z")
        Assert.False(res.Status)
        ' Failures report the method name, then the server's status text.
        Assert.Equal("redfishGetChassisByChassisURI Failed - Error Message: Completed Not Found", res.StatusText)
        Assert.Equal(HttpStatusCode.NotFound, rf.getRedfishJsonData("/redfish/v1/Chassis/9Z").ResponseCode)
    End Sub

    <Fact>
    Public Sub BodyThatIsNoJsonFails()
        ' DIMM2 exists but its body is no JSON, so parsing yields Nothing and the method reports
        ' that rather than an HTTP error.
        Dim res = Client().redfishGetSystemsMemoryInstanceByURI("/redfish/v1/Systems/437XR1138R2/Memory/DIMM2")
        Assert.False(res.Status)
        Assert.Equal("redfishGetSystemsMemoryInstanceByURI - returned Nothing", res.StatusText)
    End Sub
End Class
