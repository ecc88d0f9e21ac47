' Resolves an IP address to an IPStackLocation by one of two routes. The first sends a GET to the
' ipstack web service and maps the JSON reply field by field: QueryIPStackLocation builds the URL,
' HTTPQueryJsonIPStackLocation fetches the body, and ReadJsonDataIPStackLocation parses it. The
' second, getIPGeoLocation, queries a MongoDB geodb database in two steps. It finds the address
' block that holds the address with findGeoLocationByIP, then the city record named by that
' block's GeoNameID with findGeoCityLocationByCityID, and each of these opens its own client.
' Failures caught inside their Try blocks come back as Nothing, so callers must check for Nothing.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Security.Cryptography

Imports MongoDB.Driver
Imports MongoDB.Bson.Serialization

Imports FGGeneral

Module IPStackLocationAPI
    Public Function QueryIPStackLocation(ByVal IP As String) As IPStackLocation
        Try
            If Not String.IsNullOrEmpty(IP) Then
                Dim URL As String = "api.ipstack.com/" & IP & "?access_key=YOUR_IPSTACK_ACCESS_KEY"
                ' Uses plain HTTP with a 10000 ms (ten second) timeout, no credentials and no JSON
                ' path. The empty strings match the optional defaults.
                Dim IPs = HTTPQueryJsonIPStackLocation(WebProtocols.HTTP, URL, 10000, "", "", "", "")
                Return IPs
            Else
                ' Null or empty input skips the network call entirely.
                Return Nothing
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Sends a GET for the scheme-less URL, reads the whole body as text and maps it with
    ''' ReadJsonDataIPStackLocation. A timeout, an HTTP error status (which GetResponse raises as
    ''' WebException), a non-200 status or an empty body all yield Nothing.
    ''' </summary>
    Public Function HTTPQueryJsonIPStackLocation(ByVal Protocol As WebProtocols, ByVal URL As String, ByVal Timeout As Integer, Optional ByVal Username As String = "", Optional ByVal Password As String = "", Optional ByVal Domain As String = "", Optional ByVal JsonPath As String = "") As IPStackLocation
        Dim webRequest As HttpWebRequest
        Dim stopwatch As New Stopwatch()
        Dim webStream As Stream
        Dim webDataResponse As String
        Dim webResponse As HttpWebResponse = Nothing
        Try
            Dim webRequestURI As Uri
            ' Only HTTPS installs the certificate check. That callback is process-wide on
            ' ServicePointManager, so it stays in force for later requests from anywhere in the
            ' process.
            Select Case Protocol
                Case WebProtocols.HTTP
                    webRequestURI = New Uri("http://" + URL)
                Case WebProtocols.HTTPS
                    webRequestURI = New Uri("https://" + URL)
                    ServicePointManager.ServerCertificateValidationCallback = AddressOf CheckRemoteserverCertificate      ' This need to go before creating HttpWebRequest
            End Select

            webRequest = CType(System.Net.HttpWebRequest.Create(webRequestURI), System.Net.HttpWebRequest)

            ' 接続アカウントがある場合は設定
            If (Not String.IsNullOrEmpty(Username)) Then
                Dim networkCredentials As New NetworkCredential(Username, Password, Domain)
                webRequest.Credentials = networkCredentials
            End If

            webRequest.UserAgent = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.0; Trident/4.0)"
            webRequest.KeepAlive = True
            Dim cookies As New CookieContainer()
            webRequest.CookieContainer = cookies
            webRequest.Headers.Set("Pragma", "no-cache")
            ' Timeout is in milliseconds and limits the wait for the response.
            webRequest.Timeout = Timeout


            ' setting up the request of a web service for request.
            webRequest.Method = "GET"

            ' start the request and the response
            stopwatch.Reset()
            stopwatch.Start()
            webResponse = CType(webRequest.GetResponse(), HttpWebResponse)
            webStream = webResponse.GetResponseStream()
            Dim responseReader As StreamReader = New StreamReader(webStream)
            webDataResponse = responseReader.ReadToEnd()
            ' stop the stopwatch for time measuring
            stopwatch.Stop()
            Dim x As TimeSpan = New TimeSpan()
            x = stopwatch.Elapsed
            Dim milliseconds As Long = CLng(x.TotalMilliseconds)
            stopwatch = Nothing

            webResponse.Close()
            Dim Headers = webResponse.Headers
            ' Anything other than 200 OK is treated as no result, including other 2xx codes.
            If webResponse.StatusCode = HttpStatusCode.OK Then
                If Not String.IsNullOrEmpty(webDataResponse) Then
                    Dim IPs = ReadJsonDataIPStackLocation(webDataResponse, JsonPath)
                    Return IPs
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch exWeb As WebException
            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            ' Runs on every exit path, so the response is closed even when reading or parsing
            ' throws.
            If webResponse IsNot Nothing Then webResponse.Close()
            webStream = Nothing
            webDataResponse = Nothing
            webRequest = Nothing
            stopwatch = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Parses the text into a JObject and copies twelve named top-level properties into a new
    ''' IPStackLocation. A property absent from the JSON reads as Nothing from the indexer.
    ''' Malformed JSON makes Parse throw, and the Catch returns Nothing.
    ''' </summary>
    Public Function ReadJsonDataIPStackLocation(ByVal JsonData As String, ByVal JsonPath As String) As IPStackLocation
        Dim TempSNMP_Data As SNMP_Data = New SNMP_Data()
        Try
            Dim o As JObject = JObject.Parse(JsonData)
            Dim IpLocation = New IPStackLocation With {
                .ip = o("ip"),
                .type = o("type"),
                .continent_code = o("continent_code"),
                .continent_name = o("continent_name"),
                .country_name = o("country_name"),
                .country_code = o("country_code"),
                .region_code = o("region_code"),
                .region_name = o("region_name"),
                .city = o("city"),
                .longitude = o("longitude"),
                .latitude = o("latitude"),
                .zip = o("zip")
            }
            Return IpLocation
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Accepts the server certificate only when the platform's own chain and name checks reported
    ''' no policy errors.
    ''' </summary>
    Private Function CheckRemoteserverCertificate(ByVal ender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        Try

            Return sslPolicyErrors = SslPolicyErrors.None

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Builds a location from the local MaxMind data. Coordinates come from the matching address
    ''' block, while city, country and continent fields are filled only when the block's GeoNameID
    ''' is above zero and its city record is found. For example, a block with GeoNameID 0 yields a
    ''' result holding just latitude, longitude and ip, and no matching block yields Nothing.
    ''' Region, zip and type are not set here.
    ''' </summary>
    Public Function getIPGeoLocation(IPAddress As String) As IPStackLocation
        Dim IPLoc = New IPStackLocation()
        Try
            Dim MaxmindIPBlocks As MaxmindIPBlockLocations = findGeoLocationByIP(IPAddress)
            If Not IsNothing(MaxmindIPBlocks) Then
                IPLoc.latitude = MaxmindIPBlocks.latitude
                IPLoc.longitude = MaxmindIPBlocks.longitude

                If MaxmindIPBlocks.GeoNameID > 0 Then
                    Dim MaxmindIPCountry As MaxmindIPCity = findGeoCityLocationByCityID(MaxmindIPBlocks.GeoNameID)
                    If Not IsNothing(MaxmindIPCountry) Then
                        IPLoc.city = MaxmindIPCountry.city_name
                        IPLoc.country_code = MaxmindIPCountry.country_iso_code
                        IPLoc.country_name = MaxmindIPCountry.country_name
                        IPLoc.continent_name = MaxmindIPCountry.continent_name
                        IPLoc.continent_code = MaxmindIPCountry.continent_code
                    End If
                End If
                IPLoc.ip = IPAddress

                Return IPLoc
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Picks the block with the smallest IPStop at or above the address, and gives Nothing when that
    ''' block starts above the address. For example, with blocks 1-100 and 151-200, address 160 gets
    ''' the block 151-200, and address 150 gets Nothing.
    ''' </summary>
    Public Function findGeoLocationByIP(IPAddress As String)
        ' The converted address is compared numerically with each block's IPStart and IPStop
        ' bounds.
        Dim ipAsUint32 = INET_ATON(IPAddress)
        Dim clientSettings As MongoClientSettings
        Dim serverAddress As MongoServerAddress
        Dim IPMaxmindCollection As IMongoCollection(Of MaxmindIPBlockLocations)
        Dim mongoDB As IMongoDatabase
        Try
            clientSettings = New MongoClientSettings()
            ' The server name comes from application settings and 27017 is MongoDB's default port.
            ' Settings, credential and client are rebuilt on every call.
            serverAddress = New MongoServerAddress(My.Settings.GeoDBServer, 27017)
            clientSettings.Server = serverAddress
            clientSettings.Credential = MongoCredential.CreateCredential("geodb",
                                                                         "YOUR_DB_USER",
                                                                         "YOUR_DB_PASSWORD")

            Dim client = New MongoClient(clientSettings)

            mongoDB = client.GetDatabase("geodb")

            If Not IsNothing(mongoDB) Then
                IPMaxmindCollection = mongoDB.GetCollection(Of MaxmindIPBlockLocations)("MaxmindIPBlockLocations")

                If Not IsNothing(IPMaxmindCollection) Then
                    ' First throws when no block ends at or above the address, for example an
                    ' address above every IPStop, and the Catch turns that into Nothing.
                    Dim bsonDoc = IPMaxmindCollection.AsQueryable.Where(Function(x) x.IPStop >= ipAsUint32).OrderBy(Function(x) x.IPStop).First()
                    ' The nearest block by IPStop may still start past the address, which means
                    ' the address lies in a gap between blocks.
                    If bsonDoc.IPStart > ipAsUint32 Then Return Nothing
                    Return bsonDoc
                End If
            End If

            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            clientSettings = Nothing
            mongoDB = Nothing
            IPMaxmindCollection = Nothing
            serverAddress = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the first MaxmindIPCity record whose geoname_id equals CityID, using the same
    ''' server, database and credential setup as findGeoLocationByIP. No match makes First throw,
    ''' which returns Nothing.
    ''' </summary>
    Public Function findGeoCityLocationByCityID(CityID As String) As MaxmindIPCity
        Dim clientSettings As MongoClientSettings
        Dim serverAddress As MongoServerAddress
        Dim IPMaxmindCitiesCollection As IMongoCollection(Of MaxmindIPCity)
        Dim mongoDB As IMongoDatabase
        Try
            clientSettings = New MongoClientSettings()

            serverAddress = New MongoServerAddress(My.Settings.GeoDBServer, 27017)
            clientSettings.Server = serverAddress

            clientSettings.Credential = MongoCredential.CreateCredential("geodb",
                                                                         "YOUR_DB_USER",
                                                                         "YOUR_DB_PASSWORD")

            Dim client = New MongoClient(clientSettings)

            mongoDB = client.GetDatabase("geodb")

            If Not IsNothing(mongoDB) Then
                IPMaxmindCitiesCollection = mongoDB.GetCollection(Of MaxmindIPCity)("MaxmindIPCity")

                If Not IsNothing(IPMaxmindCitiesCollection) Then
                    Dim bsonDoc = IPMaxmindCitiesCollection.AsQueryable.Where(Function(x) x.geoname_id = CityID).First()
                    Return bsonDoc
                End If
            End If

            Return Nothing
        Catch ex As Exception
            Return Nothing
        Finally
            clientSettings = Nothing
            mongoDB = Nothing
            IPMaxmindCitiesCollection = Nothing
            serverAddress = Nothing
        End Try
    End Function
End Module
