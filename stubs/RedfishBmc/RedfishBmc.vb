' Stand-in for a Redfish BMC (the management controller that RedFishApiStandard talks to): a small HttpListener
' server that serves a Redfish mockup tree (one index.json per resource path) over HTTP and HTTPS, answers 401
' without valid Basic credentials except on the service root, and creates/deletes sessions.
'
' RedfishBmc.exe [--root DIR] [--address 127.0.0.1] [--http PORT] [--https PORT --cert FILE.cer --key FILE.pvk]
'                [--user NAME] [--password PASS]
' Under Mono, HttpListener takes its HTTPS certificate from <ApplicationData>/.mono/httplistener/<port>.cer and
' <port>.pvk (what httpcfg -add writes), so --cert/--key are copied there before the listener starts.
Imports System.IO
Imports System.Net
Imports System.Text

Module RedfishBmc

    Private RootDir As String
    Private UserName As String = "admin"
    Private UserPassword As String = "redfish"
    Private Sessions As New Dictionary(Of String, String)   ' session Location -> token
    Private SessionCount As Integer = 0
    Private ReadOnly SessionsUri As String = "/redfish/v1/SessionService/Sessions"

    Function Main(args As String()) As Integer
        Dim address As String = "127.0.0.1"
        Dim httpPort As String = ""
        Dim httpsPort As String = ""
        Dim certFile As String = ""
        Dim keyFile As String = ""
        RootDir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "mockup")
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--root" : RootDir = args(i + 1)
                Case "--address" : address = args(i + 1)
                Case "--http" : httpPort = args(i + 1)
                Case "--https" : httpsPort = args(i + 1)
                Case "--cert" : certFile = args(i + 1)
                Case "--key" : keyFile = args(i + 1)
                Case "--user" : UserName = args(i + 1)
                Case "--password" : UserPassword = args(i + 1)
            End Select
        Next
        If httpPort = "" And httpsPort = "" Then httpPort = "8000"

        Dim listener As New HttpListener
        Try
            If httpPort <> "" Then listener.Prefixes.Add("http://" & address & ":" & httpPort & "/")
            If httpsPort <> "" Then
                If certFile <> "" Then
                    Dim certDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "httplistener")
                    Directory.CreateDirectory(certDir)
                    File.Copy(certFile, Path.Combine(certDir, httpsPort & ".cer"), True)
                    File.Copy(keyFile, Path.Combine(certDir, httpsPort & ".pvk"), True)
                End If
                listener.Prefixes.Add("https://" & address & ":" & httpsPort & "/")
            End If
            listener.Start()
        Catch ex As Exception
            Console.WriteLine("RedfishBmc: cannot listen: " & ex.Message)
            Return 1
        End Try
        For Each prefix As String In listener.Prefixes
            Console.WriteLine("RedfishBmc listening on " & prefix & " (mockup " & RootDir & ")")
        Next
        Console.Out.Flush()

        ' Runs until the process is stopped.
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Serve(ctx)
            Catch ex As Exception
                Console.WriteLine("RedfishBmc: " & ex.Message)
            End Try
        Loop
    End Function

    Private Sub Serve(ctx As HttpListenerContext)
        Dim req As HttpListenerRequest = ctx.Request
        Dim resPath As String = Uri.UnescapeDataString(req.Url.AbsolutePath).TrimEnd("/"c)
        Console.WriteLine(req.HttpMethod & " " & req.Url.AbsolutePath)

        If Not (req.HttpMethod = "GET" And resPath = "/redfish/v1") Then
            If Not Authorized(req) Then
                ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=""RedfishBmc""")
                Reply(ctx, 401, RedfishError("Base.1.8.NoValidSession", "There is no valid session established with the implementation."))
                Return
            End If
        End If

        Select Case req.HttpMethod
            Case "GET"
                Dim file As String = Path.Combine(RootDir, resPath.TrimStart("/"c), "index.json")
                ' GET /redfish gives 404 here, though Redfish services answer it with a document
                ' that points to /redfish/v1/.
                If resPath.StartsWith("/redfish/v1") And IO.File.Exists(file) Then
                    Reply(ctx, 200, IO.File.ReadAllText(file))
                Else
                    Reply(ctx, 404, RedfishError("Base.1.8.ResourceMissingAtURI", "The resource at the URI " & resPath & " was not found."))
                End If
            Case "POST"
                ' A POST here opens a session once Basic credentials or a token pass, and the body
                ' is never read. Redfish services instead take UserName and Password from the body
                ' and accept this POST without prior authentication.
                If resPath = SessionsUri Then
                    SyncLock Sessions
                        SessionCount += 1
                        Dim location As String = SessionsUri & "/" & SessionCount
                        Dim token As String = Guid.NewGuid().ToString("N")
                        Sessions(location) = token
                        ctx.Response.AddHeader("X-Auth-Token", token)
                        ctx.Response.AddHeader("Location", location)
                        Reply(ctx, 201, "{""@odata.id"": """ & location & """, ""Id"": """ & SessionCount & """, ""Name"": ""User Session""}")
                    End SyncLock
                Else
                    Reply(ctx, 405, RedfishError("Base.1.8.ActionNotSupported", "POST is not supported on " & resPath & "."))
                End If
            Case "DELETE"
                Dim removed As Boolean
                SyncLock Sessions
                    removed = Sessions.Remove(resPath)
                End SyncLock
                If removed Then
                    Reply(ctx, 204, "")
                Else
                    Reply(ctx, 404, RedfishError("Base.1.8.ResourceMissingAtURI", "The resource at the URI " & resPath & " was not found."))
                End If
            Case Else
                ' PATCH and PUT get 405 on every resource, so nothing a client sends changes the
                ' mockup.
                Reply(ctx, 405, RedfishError("Base.1.8.ActionNotSupported", req.HttpMethod & " is not supported."))
        End Select
    End Sub

    ''' <summary>
    ''' Basic credentials, or the token (X-Auth-Token) of a session not yet deleted.
    ''' </summary>
    Private Function Authorized(req As HttpListenerRequest) As Boolean
        Dim auth As String = req.Headers("Authorization")
        If auth IsNot Nothing AndAlso auth.StartsWith("Basic ") Then
            Try
                Dim pair As String = Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6).Trim()))
                If pair = UserName & ":" & UserPassword Then Return True
            Catch ex As FormatException
            End Try
        End If
        Dim token As String = req.Headers("X-Auth-Token")
        If Not String.IsNullOrEmpty(token) Then
            SyncLock Sessions
                Return Sessions.ContainsValue(token)
            End SyncLock
        End If
        Return False
    End Function

    Private Function RedfishError(code As String, message As String) As String
        Return "{""error"": {""code"": """ & code & """, ""message"": """ & message & """}}"
    End Function

    Private Sub Reply(ctx As HttpListenerContext, status As Integer, body As String)
        Dim data As Byte() = Encoding.UTF8.GetBytes(body)
        ctx.Response.StatusCode = status
        If data.Length > 0 Then ctx.Response.ContentType = "application/json"
        ctx.Response.Headers("OData-Version") = "4.0"
        ' Each connection is closed after its response: Mono's HttpListener slows down with many kept-open TLS ones.
        ctx.Response.KeepAlive = False
        ctx.Response.ContentLength64 = data.Length
        ctx.Response.OutputStream.Write(data, 0, data.Length)
        ctx.Response.Close()
    End Sub

End Module
