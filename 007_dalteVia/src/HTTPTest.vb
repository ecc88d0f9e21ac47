Imports System.IO
Imports System.Net

Partial Module Module1

    ''' <summary>
    ''' Sends Command as a GET to Protocol://HostPort (for example an ASA's /admin/exec/ command
    ''' path) with the given login and returns the body of the answer. Domain goes into the
    ''' credentials when not empty. Any failure returns Nothing.
    ''' </summary>
    Public Function HTTPTest(ByVal Protocol As WebProtocols, ByVal HostPort As String, ByVal Command As String, ByVal Timeout As Integer, ByVal Username As String, ByVal Password As String, ByVal Domain As String) As String
        Try
            Dim webRequestURI As Uri
            Select Case Protocol
                Case WebProtocols.HTTPS
                    webRequestURI = New Uri("https://" + HostPort + Command)
                Case Else
                    webRequestURI = New Uri("http://" + HostPort + Command)
            End Select

            Dim webRequest As HttpWebRequest = CType(System.Net.HttpWebRequest.Create(webRequestURI), System.Net.HttpWebRequest)
            If Not String.IsNullOrEmpty(Username) Then
                webRequest.Credentials = New NetworkCredential(Username, Password, Domain)
                webRequest.PreAuthenticate = True
            End If
            webRequest.Timeout = Timeout
            webRequest.Method = "GET"

            Using webResponse As HttpWebResponse = CType(webRequest.GetResponse(), HttpWebResponse)
                Using responseReader As New StreamReader(webResponse.GetResponseStream())
                    Dim webDataResponse As String = responseReader.ReadToEnd()
                    Console.WriteLine(webResponse.StatusCode.ToString + " " + webDataResponse)
                    Return webDataResponse
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine("HTTPTest " + ex.Message)
            Return Nothing
        End Try
    End Function

End Module
