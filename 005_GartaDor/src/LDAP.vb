Imports System.DirectoryServices
Imports FGGeneral

''' <summary>
''' LDAP queries for the agent's LDAP job (System.DirectoryServices).
''' </summary>
Module LDAP

    ''' <summary>
    ''' Searches BaseDN (the whole directory when empty) on Hostname:Cred.Port with Query and
    ''' returns up to Limit objects with the PropertiesToLoad (all when Nothing). Timeout is in
    ''' seconds. The logon is Secure; Cred.CredentialType LDAPS adds SSL to it.
    ''' </summary>
    Public Function LDAPQuery(ByVal Hostname As String, ByVal Cred As DeviceCredential, ByVal Timeout As Integer, ByVal BaseDN As String, ByVal Query As String, ByVal PropertiesToLoad As List(Of String), ByVal Limit As Integer) As LDAPResults
        Dim res As New LDAPResults
        Dim lresults As New List(Of LDAPResult)
        Dim Username As String = ""
        Dim Path As String
        Try
            If String.IsNullOrEmpty(Cred.Domain) Then
                Username = Cred.Username
            Else
                Username = Cred.Domain & "\" & Cred.Username
            End If
            Path = "LDAP://" & Hostname
            If Cred.Port > 0 Then Path = Path & ":" & Cred.Port
            If Not String.IsNullOrEmpty(BaseDN) Then Path = Path & "/" & BaseDN

            ' When there is no user name, the entry uses the one-argument constructor, so
            ' Cred.Password and the SSL flag for LDAPS are not applied.
            Using Entry As DirectoryEntry = If(String.IsNullOrEmpty(Username), New DirectoryEntry(Path), New DirectoryEntry(Path, Username, Cred.Password, If(Cred.CredentialType = DeviceCredentialType.LDAPS, AuthenticationTypes.Secure Or AuthenticationTypes.SecureSocketsLayer, AuthenticationTypes.Secure)))
                Using Searcher As New DirectorySearcher(Entry, If(String.IsNullOrEmpty(Query), "(objectClass=*)", Query))
                    If Not IsNothing(PropertiesToLoad) Then
                        For Each prop In PropertiesToLoad
                            Searcher.PropertiesToLoad.Add(prop)
                        Next
                    End If
                    ' A SizeLimit of 0 leaves the limit to the server's default.
                    Searcher.SizeLimit = Limit
                    ' A Timeout of 0 or below keeps the searcher's default ClientTimeout.
                    If Timeout > 0 Then Searcher.ClientTimeout = New TimeSpan(0, 0, Timeout)

                    Using Result As SearchResultCollection = Searcher.FindAll
                        For Each e As SearchResult In Result
                            Dim ldapresult As New LDAPResult
                            ldapresult.Path = e.Path
                            ldapresult.LDAPProperties = New List(Of LDAPProperty)
                            For Each prop As String In e.Properties.PropertyNames
                                Dim p As New LDAPProperty
                                p.PropertyName = prop
                                p.Values = New List(Of LDAPPropertyValue)
                                For Each PropValue As Object In e.Properties.Item(prop)
                                    Dim v As New LDAPPropertyValue
                                    ' The CLR type name is kept, for example System.Byte[] for a
                                    ' binary value, so the receiver can tell binary values from
                                    ' text.
                                    v.PropertyType = PropValue.GetType.ToString
                                    v.Value = PropValue
                                    p.Values.Add(v)
                                Next
                                ldapresult.LDAPProperties.Add(p)
                            Next
                            lresults.Add(ldapresult)
                        Next
                    End Using
                End Using
            End Using
            ' Status is True even when no records match, and the StatusText then reads "Returned 0
            ' records".
            res.Status = True
            res.Results = lresults
            res.StatusText = "Returned " & lresults.Count & " records"
            Return res
        Catch ex As Exception
            ' Every failure, such as bad credentials, an unreachable host or a timeout, ends here
            ' with Results left unassigned.
            res.Status = False
            res.StatusText = ex.Message
            Return res
        End Try
    End Function

End Module
