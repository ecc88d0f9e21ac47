Imports System.DirectoryServices.Protocols
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.DirectoryServices
Imports FGGeneral.mdSyslogFunctions

Module LDAP
#Region "methods"
    ''' <summary>
    ''' Runs a fixed single-account query against two configured servers through
    ''' mgr.NetworkAgent_LdapQuery, using NetworkAgentID, and prints the results with
    ''' ShowLDAPResult. Any exception is swallowed, so the sub always returns silently.
    ''' </summary>
    Public Sub LDAPTest()
        Try
            Dim Query = "(samaccountname=administrator)"
            Dim PropertiesToLoad As New List(Of String)
            PropertiesToLoad.Add("samaccountname")
            PropertiesToLoad.Add("description")
            PropertiesToLoad.Add("displayname")
            PropertiesToLoad.Add("department")
            PropertiesToLoad.Add("physicaldeliveryofficename")

            Dim Cred = New FGGeneral.DeviceCredential
            Cred.Username = "administrator"
            Cred.Password = "PASSWORD_PLACEHOLDER"
            Cred.Domain = "corp"
            Cred.CredentialType = FGGeneral.DeviceCredentialType.LDAPS
            Cred.Port = 636

            ' The first server is queried with an explicit base DN and a timeout argument of 10.
            ' Its results are printed without a null check, so a Nothing return ends up in the
            ' outer Catch.
            Dim results = mgr.NetworkAgent_LdapQuery(NetworkAgentID, My.Settings.LDAPServer, 10, Cred, Query, "dc=corp, dc=example", PropertiesToLoad)
            ShowLDAPResult(results.Results)
            Dim results2 As New FGGeneral.LDAPResults
            ShowLDAPResult(results2.Results)

            ' The second server gets an empty base DN. Its results are printed only when a
            ' response came back with Status set.
            results = mgr.NetworkAgent_LdapQuery(NetworkAgentID, My.Settings.LDAPServer2, 10, Cred, Query, "", PropertiesToLoad)
            If Not IsNothing(results) AndAlso results.Status Then
                ShowLDAPResult(results.Results)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Connects through DirectoryEntry and walks every person/user object, with every property and
    ''' value. Nothing is kept or returned, so the sub only exercises the connection and search, and
    ''' errors are swallowed.
    ''' </summary>
    Public Sub LDAPTestWithDirectoryEntry(Hostname As String, Port As Integer, Username As String, Password As String, Domain As String)
        Dim DirectoryEntry As DirectoryServices.DirectoryEntry
        Dim Query = "(&(ObjectCategory=person)(ObjectClass=user))"
        Try

            ' Binds anonymously when either the user name or the password is empty. Or evaluates
            ' both checks, but both are null-safe, so the result matches OrElse.
            If String.IsNullOrEmpty(Username) Or String.IsNullOrEmpty(Password) Then
                DirectoryEntry = New DirectoryServices.DirectoryEntry("LDAP://" & Hostname & ":" & Port)
            Else
                DirectoryEntry = New DirectoryServices.DirectoryEntry("LDAP://" & Hostname & ":" & Port, Username, Password, DirectoryServices.AuthenticationTypes.Secure)
            End If
            ' Setting Secure again after construction means the anonymous branch also uses Secure.
            DirectoryEntry.AuthenticationType = DirectoryServices.AuthenticationTypes.Secure
            Dim ds2 = New System.DirectoryServices.DirectorySearcher(DirectoryEntry, Query)
            ' A nonzero PageSize turns on paged search, so FindAll fetches all matches in pages of
            ' 500 instead of stopping at the server's size limit.
            ds2.PageSize = 500
            Dim rrc = ds2.FindAll
            Dim cnt2 = rrc.Count
            For Each r As DirectoryServices.SearchResult In rrc
                For Each prop As String In r.Properties.PropertyNames
                    Dim vc = r.Properties.Item(prop)
                    For Each val As Object In vc
                    Next
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' First opens an SSL LdapConnection with a Basic bind and walks a fixed person/user search;
    ''' those entries are not stored, and any error there is ignored. It then runs the
    ''' DirectoryEntry search that builds the returned list, always with Secure authentication.
    ''' </summary>
    Public Function LDAPQueryConnection(Hostname As String, Timeout As Integer, Cred As FGGeneral.DeviceCredential, Optional Query As String = "", Optional BaseDN As String = "", Optional PropertiesToLoad As List(Of String) = Nothing) As FGGeneral.LDAPResults
        Dim w As New Stopwatch
        Dim elapsed As New TimeSpan
        Dim DirectoryEntry As DirectoryServices.DirectoryEntry
        Dim count As Integer = 0
        Dim Searcher As DirectoryServices.DirectorySearcher
        Dim Result As DirectoryServices.SearchResultCollection
        Dim res As New FGGeneral.LDAPResults
        Dim lresults As New List(Of FGGeneral.LDAPResult)
        Dim Username As String = ""
        Dim Password As String = ""


        Try
            w.Reset()
            w.Start()


            If String.IsNullOrEmpty(Cred.Domain) Then
                Username = Cred.Username
                Password = Cred.Password
            Else
                Username = Cred.Domain & "\" & Cred.Username
                Password = Cred.Password
            End If
            Dim Port = Cred.Port
            Try
                ' The Protocols connection takes the domain separately through NetworkCredential
                ' rather than as the joined string.
                Dim cred2 = New DirectoryServices.Protocols.LdapDirectoryIdentifier(Hostname, Cred.Port)
                Dim nc As New Net.NetworkCredential(Cred.Username, Cred.Password, Cred.Domain)

                Dim ldapConn As New LdapConnection(cred2, nc)

                With ldapConn

                    .SessionOptions.SecureSocketLayer = True
                    With .SessionOptions
                        ' The delegate runs during the TLS handshake. If it returns False, the
                        ' server certificate is rejected and Bind throws.
                        .VerifyServerCertificate = AddressOf VerifiyCertificate
                    End With
                    .AuthType = DirectoryServices.Protocols.AuthType.Basic
                    ' Bind throws on bad credentials or an unreachable host. The surrounding inner
                    ' Catch absorbs that, so the DirectoryEntry search below still runs.
                    .Bind()
                    Dim query2 = ""

                    query2 = "(&(ObjectCategory=person)(ObjectClass=user))"
                    Dim lsr = New DirectoryServices.Protocols.searchRequest("dc=fabrikam,dc=example", query2, Protocols.SearchScope.Subtree, Nothing)
                    lsr.SizeLimit = 500
                    Dim sr As DirectoryServices.Protocols.searchResponse = .SendRequest(lsr)
                    Dim srec = sr.Entries
                    For Each e As SearchResultEntry In srec
                        For Each a In e.Attributes
                            Dim EE = CType(a, DictionaryEntry)
                        Next

                    Next
                End With
            Catch ex As Exception

            End Try

            Select Case Cred.CredentialType
                Case FGGeneral.DeviceCredentialType.LDAP
                Case Else

            End Select

            Dim EntryPath As String = "LDAP://" & Hostname & ":" & Port & If(String.IsNullOrEmpty(BaseDN), "", "/" & BaseDN)
            If String.IsNullOrEmpty(Username) Or String.IsNullOrEmpty(Password) Then
                DirectoryEntry = New DirectoryServices.DirectoryEntry(EntryPath)
            Else
                DirectoryEntry = New DirectoryServices.DirectoryEntry(EntryPath, Username, Password, DirectoryServices.AuthenticationTypes.Secure)
            End If
            DirectoryEntry.AuthenticationType = DirectoryServices.AuthenticationTypes.Secure
            Searcher = New DirectoryServices.DirectorySearcher(DirectoryEntry, Query)

            ' Nothing means no names are added, so the searcher returns the properties it loads by
            ' default.
            If Not IsNothing(PropertiesToLoad) Then
                For Each prop In PropertiesToLoad
                    Searcher.PropertiesToLoad.Add(prop)
                Next

            End If
            Searcher.PageSize = 1000


            Result = Searcher.FindAll
            count = Result.Count
            ' Each SearchResult becomes one LDAPResult whose Path is the entry's ADsPath.
            For Each e As SearchResult In Result

                Dim ldapresult As New FGGeneral.LDAPResult
                ldapresult.Path = e.Path
                ldapresult.LDAPProperties = New List(Of FGGeneral.LDAPProperty)
                For Each prop As String In e.Properties.PropertyNames
                    Dim vc = e.Properties.Item(prop)

                    Dim p As New FGGeneral.LDAPProperty
                    p.PropertyName = prop
                    p.Values = New List(Of FGGeneral.LDAPPropertyValue)

                    ' Each value of a multi-valued property becomes its own LDAPPropertyValue,
                    ' tagged with its CLR type name such as "System.String" or "System.Byte[]".
                    ' ShowLDAPResult switches on these names.
                    For Each val As Object In vc
                        Dim v = New FGGeneral.LDAPPropertyValue
                        v.PropertyType = val.GetType.ToString
                        v.Value = val
                        p.Values.Add(v)
                    Next
                    ldapresult.LDAPProperties.Add(p)

                Next
                lresults.Add(ldapresult)
            Next

            w.Stop()
            Result.Dispose()
            Searcher.Dispose()
            DirectoryEntry.Close()
            DirectoryEntry.Dispose()
            elapsed = w.Elapsed
            Dim elapsedtime = CType(elapsed.TotalMilliseconds, Int64)
            ' The console line uses the searcher's count and StatusText uses the converted list's
            ' count. They match because each SearchResult adds exactly one entry.
            Console.WriteLine(Date.Now.ToString & " " & "Returned " & count & " records")
            res.Status = True
            res.Results = lresults
            res.StatusText = "Returned " & lresults.Count & " records"
            Return res
        Catch EX As Exception
            Console.WriteLine("Error in LDAPTest " & EX.Message)
            Console.WriteLine("Failed to connect to " & Hostname)
            res.Status = False
            res.StatusText = EX.Message.ToString
            Return res
        Finally
            ' In VB the return value is fixed before Finally runs, so clearing these locals does
            ' not affect the object already returned.
            elapsed = Nothing
            w = Nothing
            DirectoryEntry = Nothing
            Searcher = Nothing
            Result = Nothing
            lresults = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds an LdapConnection, finds the directory's default naming context, and runs a subtree
    ''' search for Query from there. Only the attributes in PropertiesToLoad are requested, and the
    ''' server returns at most Limit entries (500 by default). Returns Nothing for a null
    ''' credential, and Status False with no StatusText on any exception.
    ''' </summary>
    Public Function LDAPQuery(Hostname As String, Cred As FGGeneral.DeviceCredential, Query As String, PropertiesToLoad As List(Of String), Optional Limit As Integer = 500) As FGGeneral.LDAPResults
        Dim lresults As New List(Of FGGeneral.LDAPResult)
        Dim res As New FGGeneral.LDAPResults
        Dim Port As Integer
        Dim Username As String = ""
        Dim Password As String = ""
        Dim Domain As String = ""
        Dim cred2 As DirectoryServices.Protocols.LdapDirectoryIdentifier
        Dim nc As Net.NetworkCredential
        Dim ldapConn As LdapConnection = Nothing

        Try
            ' Callers must check for Nothing here. Finally still runs, with ldapConn still
            ' Nothing.
            If IsNothing(Cred) Then Return Nothing

            Port = Cred.Port
            Username = Cred.Username
            Password = Cred.Password
            Domain = Cred.Domain

            cred2 = New DirectoryServices.Protocols.LdapDirectoryIdentifier(Hostname, Port)
            nc = New Net.NetworkCredential(Username, Password, Domain)
            ldapConn = New LdapConnection(cred2, nc)

            ' Versions above 1 are applied to the session. Otherwise the session keeps its
            ' default, and 2 is written back into the caller's credential object.
            If Cred.ProtocolVersion > 1 Then
                ldapConn.SessionOptions.ProtocolVersion = Cred.ProtocolVersion
            Else
                Cred.ProtocolVersion = 2
            End If
            If Cred.CredentialType = FGGeneral.DeviceCredentialType.LDAPS Then
                ldapConn.SessionOptions.SecureSocketLayer = True
                With ldapConn.SessionOptions
                    .VerifyServerCertificate = AddressOf VerifiyCertificate
                End With

            End If

            ' LDAPS binds with Basic over the SSL channel. Every other type uses Negotiate, which
            ' lets the client choose Kerberos or NTLM.
            ldapConn.AuthType = If(Cred.CredentialType = FGGeneral.DeviceCredentialType.LDAPS, DirectoryServices.Protocols.AuthType.Basic, DirectoryServices.Protocols.AuthType.Negotiate)

            ldapConn.Bind()

            Dim query2 = ""
            query2 = Query
            ' The directory's own naming context, read from its root entry.
            Dim rootDse As DirectoryServices.Protocols.SearchResponse = ldapConn.SendRequest(New DirectoryServices.Protocols.SearchRequest("", "(objectClass=*)", Protocols.SearchScope.Base, "defaultNamingContext"))
            ' A base-scope search on the empty DN reads the root DSE. If no entry or attribute
            ' comes back, the indexing throws, and the Catch returns Status False.
            Dim bdn = rootDse.Entries(0).Attributes("defaultNamingContext")(0).ToString
            ' PropertiesToLoad must not be Nothing, because ToArray is called on it. An empty list
            ' sends an empty attribute list, which in LDAP asks for all user attributes.
            Dim lsr = New DirectoryServices.Protocols.searchRequest(bdn, query2, Protocols.SearchScope.Subtree, PropertiesToLoad.ToArray)
            lsr.SizeLimit = Limit

            Dim sr As DirectoryServices.Protocols.searchResponse = ldapConn.SendRequest(lsr)
            Dim srec = sr.Entries
            For Each e As SearchResultEntry In srec
                Dim ldapresult As New FGGeneral.LDAPResult
                ldapresult.Path = e.DistinguishedName.ToString
                ldapresult.LDAPProperties = New List(Of FGGeneral.LDAPProperty)
                For Each a In e.Attributes.Values


                    Dim attrib As DirectoryServices.Protocols.DirectoryAttribute = a
                    Dim v2 = attrib.Name
                    Dim p As New FGGeneral.LDAPProperty
                    p.PropertyName = v2.ToString
                    p.Values = New List(Of FGGeneral.LDAPPropertyValue)

                    ' Values are indexed one by one, so a multi-valued attribute yields one
                    ' LDAPPropertyValue per value, tagged with the runtime type the indexer
                    ' returns.
                    For i = 0 To attrib.Count - 1
                        Dim v = New FGGeneral.LDAPPropertyValue
                        v.Value = attrib(i)
                        v.PropertyType = attrib(i).GetType.ToString
                        p.Values.Add(v)

                    Next
                    ldapresult.LDAPProperties.Add(p)

                Next
                lresults.Add(ldapresult)
            Next
            res.Status = True
            res.Results = lresults
            res.StatusText = "Returned " & lresults.Count & " records"
            Return res
        Catch ex As Exception
            res.Status = False
            Return res
        Finally
            cred2 = Nothing
            ' Dispose closes the connection on every path, including the early Nothing return and
            ' exceptions.
            If Not IsNothing(ldapConn) Then ldapConn.Dispose()
            nc = Nothing
            ' res was already evaluated by Return, so clearing it here does not null the caller's
            ' result.
            res = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Matches the VerifyServerCertificate callback shape; with no As clause it returns Object
    ''' holding a boxed Boolean. Build uses the chain's default policy, which includes an online
    ''' revocation check, so an unreachable revocation source can also lead to rejection. Any
    ''' exception, such as a certificate that cannot be wrapped, rejects the server.
    ''' </summary>
    Public Function VerifiyCertificate(ByVal Connection As LdapConnection, ByVal certificate As X509Certificate)
        Try
            ' Accept the server certificate only when its chain validates
            Using chain As New X509Chain
                Return chain.Build(New X509Certificate2(certificate))
            End Using
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the DirectoryEntry search from the credential: the domain is joined to the user name,
    ''' and LDAPS adds the SSL flag to Secure authentication. The entries are converted to
    ''' LDAPResult the same way as in LDAPQueryConnection. Success gives Status True and a count
    ''' text; any exception gives Status False with the message.
    ''' </summary>
    Public Function LDAPQuery(Hostname As String, Timeout As Integer, Cred As FGGeneral.DeviceCredential, Optional Query As String = "", Optional BaseDN As String = "", Optional PropertiesToLoad As List(Of String) = Nothing) As FGGeneral.LDAPResults
        Dim w As New Stopwatch
        Dim elapsed As New TimeSpan
        Dim DirectoryEntry As DirectoryServices.DirectoryEntry
        Dim count As Integer = 0
        Dim Searcher As DirectoryServices.DirectorySearcher
        Dim Result As DirectoryServices.SearchResultCollection
        Dim res As New FGGeneral.LDAPResults
        Dim lresults As New List(Of FGGeneral.LDAPResult)
        Dim Username As String = ""
        Dim Password As String = ""
        Dim Port As Integer
        Dim Protocol As String = "LDAP"
        Dim Authentication As DirectoryServices.AuthenticationTypes = DirectoryServices.AuthenticationTypes.Secure

        Try
            w.Reset()
            w.Start()

            If String.IsNullOrEmpty(Cred.Domain) Then
                Username = Cred.Username
                Password = Cred.Password
            Else
                Username = Cred.Domain & "\" & Cred.Username
                Password = Cred.Password
            End If
            Port = Cred.Port

            ' LDAP keeps the defaults. Any other credential type not named here also falls through
            ' to the LDAP provider with Secure only.
            Select Case Cred.CredentialType
                Case FGGeneral.DeviceCredentialType.LDAP
                    Protocol = "LDAP"
                Case FGGeneral.DeviceCredentialType.LDAPS
                    ' The provider stays LDAP: SSL is a flag of the Secure logon.
                    Authentication = Authentication Or DirectoryServices.AuthenticationTypes.SecureSocketsLayer
            End Select

            Dim EntryPath As String = Protocol & "://" & Hostname & ":" & Port & If(String.IsNullOrEmpty(BaseDN), "", "/" & BaseDN)
            ' The anonymous branch omits user and password. The next line still applies the same
            ' flags, so SSL holds for both branches.
            If String.IsNullOrEmpty(Username) Or String.IsNullOrEmpty(Password) Then
                DirectoryEntry = New DirectoryServices.DirectoryEntry(EntryPath)
            Else
                DirectoryEntry = New DirectoryServices.DirectoryEntry(EntryPath, Username, Password, Authentication)
            End If
            DirectoryEntry.AuthenticationType = Authentication
            Searcher = New DirectoryServices.DirectorySearcher(DirectoryEntry, Query)

            If Not IsNothing(PropertiesToLoad) Then
                For Each prop In PropertiesToLoad
                    Searcher.PropertiesToLoad.Add(prop)
                Next

            End If
            ' Paged search in pages of 1000, so FindAll returns every match rather than one server
            ' page.
            Searcher.PageSize = 1000

            Result = Searcher.FindAll
            count = Result.Count
            ' Every property of every entry is copied, including multiple values, each tagged with
            ' its CLR type name.
            For Each e As SearchResult In Result

                Dim ldapresult As New FGGeneral.LDAPResult
                ldapresult.Path = e.Path
                ldapresult.LDAPProperties = New List(Of FGGeneral.LDAPProperty)
                For Each prop As String In e.Properties.PropertyNames
                    Dim vc = e.Properties.Item(prop)

                    Dim p As New FGGeneral.LDAPProperty
                    p.PropertyName = prop
                    p.Values = New List(Of FGGeneral.LDAPPropertyValue)

                    For Each val As Object In vc
                        Dim v = New FGGeneral.LDAPPropertyValue
                        v.PropertyType = val.GetType.ToString
                        v.Value = val
                        p.Values.Add(v)
                    Next
                    ldapresult.LDAPProperties.Add(p)

                Next
                lresults.Add(ldapresult)
            Next

            w.Stop()
            Result.Dispose()
            Searcher.Dispose()
            DirectoryEntry.Close()
            DirectoryEntry.Dispose()
            elapsed = w.Elapsed
            Dim elapsedtime = CType(elapsed.TotalMilliseconds, Int64)
            Console.WriteLine(Date.Now.ToString & " " & "Returned " & count & " records")
            res.Status = True
            res.Results = lresults
            res.StatusText = "Returned " & lresults.Count & " records"
            Return res
        Catch EX As Exception
            Console.WriteLine("Error in LDAPTest " & EX.Message)
            Console.WriteLine("Failed to connect to " & Hostname)
            res.Status = False
            res.StatusText = EX.Message.ToString
            Return res
        Finally
            elapsed = Nothing
            w = Nothing
            DirectoryEntry = Nothing
            Searcher = Nothing
            Result = Nothing
            lresults = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prints selected properties of each entry to the console. For the named properties only the
    ''' first value is shown, and several numeric time fields are skipped when zero or negative.
    ''' Other properties print every string value and decode byte arrays with the system default
    ''' encoding; values of other types are dropped. Any exception, such as an empty Values list or
    ''' a value that cannot convert, silently ends the whole printout.
    ''' </summary>
    Public Sub ShowLDAPResult(Result As List(Of FGGeneral.LDAPResult))
        Try
            For Each r In Result
                For Each p In r.LDAPProperties
                    ' Matching is case-insensitive through ToLower, while the output keeps the
                    ' property's original spelling.
                    Select Case p.PropertyName.ToLower
                        Case "samaccountname", "displayname", "cn", "sn", "userpassword", "badpwdcount", "logoncount", "admincount"
                            ' Only Values(0) is printed, so extra values of a multi-valued
                            ' property are ignored.
                            Console.WriteLine(p.PropertyName & " : " & p.Values(0).Value.ToString)
                        Case "accountexpires"
                            Dim bli = CType(p.Values(0).Value, Int64)
                            If bli = 0 OrElse bli <> Int64.MaxValue Then
                                Continue For
                            End If
                            Console.WriteLine(p.PropertyName & " : " & bli)
                        Case "lastlogon"
                            ' CType from Object converts numeric strings as well as boxed Int64.
                            ' The raw number is printed without turning it into a date.
                            Dim dv = CType(p.Values(0).Value, Int64)
                            If dv <= 0 Then Continue For
                            Console.WriteLine(p.PropertyName & " : " & dv)
                        Case "lastlogoff"
                            Dim dv = CType(p.Values(0).Value, Int64)
                            If dv <= 0 Then Continue For
                            Console.WriteLine(p.PropertyName & " : " & dv)
                        Case "whencreated"
                            Dim u As Date
                            ' String values are parsed with ZuluTimeToDatetime; any other type is
                            ' converted with CType.
                            If p.Values(0).PropertyType = "System.String" Then
                                u = ZuluTimeToDatetime(p.Values(0).Value.ToString)
                            Else
                                u = CType(p.Values(0).Value, Date)
                            End If
                            ' Comparing with Nothing tests for the default Date (year 1), so an
                            ' unset or unparsed time is skipped.
                            If u = Nothing Then Continue For
                            Console.WriteLine(p.PropertyName & " : " & u)
                        Case "whenchanged"
                            Dim u As DateTime
                            If p.Values(0).PropertyType = "System.String" Then
                                u = ZuluTimeToDatetime(p.Values(0).Value.ToString)
                            Else
                                ' DirectCast needs a boxed DateTime exactly, unlike the CType in
                                ' whencreated, which also converts.
                                u = DirectCast(p.Values(0).Value, DateTime)
                            End If
                            If u = Nothing Then Continue For
                            Console.WriteLine(p.PropertyName & " : " & u)
                        Case "pwdlastset"
                            Dim i = CType(p.Values(0).Value, Int64)
                            If i <= 0 Then Continue For
                            Console.WriteLine(p.PropertyName & " : " & i)
                        Case "lockouttime"
                            Dim i = CType(p.Values(0).Value, Int64)
                            If i <= 0 Then Continue For
                            Console.WriteLine(p.PropertyName & " : " & i)
                        Case "badpasswordtime"
                            ' Unlike the other time fields, this value is printed even when zero.
                            Dim i = CType(p.Values(0).Value, Int64)
                            Console.WriteLine(p.PropertyName & " : " & i)
                        Case Else
                            For Each v In p.Values
                                Select Case v.PropertyType
                                    Case "System.String"
                                        Console.WriteLine(p.PropertyName & " : " & v.Value.ToString)
                                    Case "System.Byte[]"
                                        Dim current_code_page = Console.OutputEncoding.CodePage
                                        Dim default_encoding = System.Text.Encoding.Default
                                        ' Byte arrays are decoded with the system default code
                                        ' page, so binary values print as whatever characters
                                        ' their bytes map to.
                                        Console.WriteLine(p.PropertyName & " : " & default_encoding.GetString(CType(v.Value, Byte())))
                                End Select

                            Next
                    End Select
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Module
