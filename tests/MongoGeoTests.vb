Imports System.IO
Imports Xunit

''' <summary>
''' Starts the MongoDB stand-in (stubs/MongoGeo) on 127.0.0.1:27017, the port the lookup is fixed to, with the geodb
''' data file and test user that ship beside it, and points dalteVia's GeoDBServer setting at 127.0.0.1.
''' </summary>
Public Class MongoGeoFixture
    Implements IDisposable

    Private ReadOnly Server As Process

    Public Sub New()
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(bin, "MongoGeo.exe") & """ --data """ & Path.Combine(bin, "geodb.json") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Server = Process.Start(psi)
        Server.BeginOutputReadLine()
        WaitForTcpPort(27017)
        dalteVia.My.MySettings.Default.Item("GeoDBServer") = "127.0.0.1"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
        Server.Dispose()
    End Sub
End Class

''' <summary>
''' The country of a VPN peer (menu 15): IPStackLocationAPI.getIPGeoLocation against the stand-in, which keeps the blocks
''' of geodb.json in descending order, so only the query's sort picks the right one.
''' </summary>
Public Class MongoGeoTests
    Implements IClassFixture(Of MongoGeoFixture)

    <Fact>
    Public Sub PeerGetsTheCountryOfTheFirstBlockEndingAtOrAboveIt()
        Dim loc As dalteVia.IPStackLocation = dalteVia.IPStackLocationAPI.getIPGeoLocation("198.51.100.7")
        Assert.Equal("198.51.100.7", loc.ip)
        Assert.Equal("51.5085", loc.latitude)
        Assert.Equal("United Kingdom", loc.country_name)
        Assert.Equal("GB", loc.country_code)
        Assert.Equal("London", loc.city)
        Assert.Equal("EU", loc.continent_code)
        ' A block without a geoname (GeoNameID 0) gives its coordinates but no country
        Dim noCity As dalteVia.IPStackLocation = dalteVia.IPStackLocationAPI.getIPGeoLocation("203.0.114.9")
        Assert.Equal("0.0000", noCity.latitude)
        Assert.Null(noCity.country_name)
    End Sub

    <Fact>
    Public Sub PeerAboveEveryBlockOrBetweenBlocksGivesNothing()
        Assert.Null(dalteVia.IPStackLocationAPI.getIPGeoLocation("223.0.0.1"))
        ' 198.51.101.5 lies between the blocks 198.51.100.0/24 and 203.0.113.0/24
        Assert.Null(dalteVia.IPStackLocationAPI.getIPGeoLocation("198.51.101.5"))
    End Sub

    ''' <summary>The web service's answer keeps a region code of letters and a postal code with a leading zero.</summary>
    <Fact>
    Public Sub WebServiceAnswerKeepsRegionAndPostalCodeAsText()
        Dim loc As dalteVia.IPStackLocation = dalteVia.IPStackLocationAPI.ReadJsonDataIPStackLocation("{""ip"": ""192.0.2.1"", ""region_code"": ""MA"", ""zip"": ""02108""}", "")
        Assert.Equal({"MA", "02108"}, {loc.region_code, loc.zip})
    End Sub

    ''' <summary>
    ''' Nothing listens on 127.0.0.2: the driver gives up after its server selection timeout (30 s).
    ''' </summary>
    <Fact>
    Public Sub NoServerGivesNothing()
        dalteVia.My.MySettings.Default.Item("GeoDBServer") = "127.0.0.2"
        Try
            Assert.Null(dalteVia.IPStackLocationAPI.getIPGeoLocation("198.51.100.7"))
        Finally
            dalteVia.My.MySettings.Default.Item("GeoDBServer") = "127.0.0.1"
        End Try
    End Sub
End Class
