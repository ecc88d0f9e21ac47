' Keeps the program's shared state in module fields: the MAC vendor list, SNMP and WMI credential
' collections, the device credential list and the application folder. It converts IPv4 addresses
' between dotted text and a number, pings hosts, and saves and loads device lists and credential
' collections as XML. It also writes a CSV report, looks up MAC vendors, and adds or replaces
' device credentials. LoadCredentials sets Apppath to the current directory, and LoadMacAdresses
' builds its file path from Apppath, so LoadCredentials must run first. The Credentials list is
' filled by LoadCredentials, changed by UpdateDeviceCredential and written by
' SaveCredentialsCollection.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net.NetworkInformation
Imports FGGeneral
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography

Module Module1

    ''' <summary>
    ''' Stays Nothing until LoadMacAdresses assigns it; GetMacPrefix then reports every address as
    ''' an unknown vendor.
    ''' </summary>
    Public Mac_Address_LookupList As List(Of MACVendors)
    Public SNMPCommunityArray As SNMPCommunityCollection = New SNMPCommunityCollection
    Public WMICredArray As WMICredentialsCollection = New WMICredentialsCollection
    ''' <summary>
    ''' Starts empty. LoadCredentials replaces it, UpdateDeviceCredential changes it in place, and
    ''' SaveCredentialsCollection writes it to disk.
    ''' </summary>
    Public Credentials As List(Of DeviceCredential) = New List(Of DeviceCredential)

    ''' <summary>
    ''' Set only by LoadCredentials. The save methods take a parameter with the same name that hides
    ''' this field and holds a full file path.
    ''' </summary>
    Public Apppath As String

    ''' <summary>
    ''' Reads the four dotted parts as base-256 digits. Text without exactly four parts gives 0, and
    ''' a part that is not numeric makes CDbl throw, which gives -1.
    ''' </summary>
    Public Function INET_ATON(ByVal ipaddress As String) As Long
        Try
            Dim Num As Integer = 256
            Dim res() As String
            res = Split(ipaddress, ".")

            If UBound(res) = 3 Then
                INET_ATON = CDbl(res(0)) * Num ^ 3 + CDbl(res(1)) * Num ^ 2 + CDbl(res(2)) * Num ^ 1 + CDbl(res(3))
                Exit Function
            Else
                INET_ATON = 0
                Exit Function
            End If
        Catch ex As Exception
            INET_ATON = -1
        End Try

    End Function

    ''' <summary>
    ''' Reverses INET_ATON by peeling off base-256 digits from the highest down. It returns "-1"
    ''' instead of throwing.
    ''' </summary>
    Public Function INET_NTOA(ByVal Longip As Long) As String
        Try
            Dim IP As String = ""
            Dim i As Integer

            For i = 1 To 4
                Dim Result As Long

                Result = Int(Longip / (256 ^ (4 - i)))
                Longip = Longip - Result * (256 ^ (4 - i))

                ' An input of 4294967296 or more makes the first octet exceed 255. The raised
                ' error reaches the Catch, so the result is "-1".
                If Result > &HFF Then Err.Raise(&H80042001, , , , )
                If i = 1 Then
                    IP = Result
                Else
                    IP = IP & "." & Result
                End If
            Next

            INET_NTOA = IP
        Catch ex As Exception
            INET_NTOA = "-1"
        End Try
    End Function

    ''' <summary>
    ''' Returns Status True with RTT only when the echo succeeds. Timeouts, other reply statuses and
    ''' exceptions such as an unresolvable name all give Status False with RTT left unset.
    ''' </summary>
    Public Function PingDevice(ByVal device As String, ByVal timeout As Integer) As PingReplyStatus
        Dim thisStatus As New PingReplyStatus
        Try
            Using pingTarget As Ping = New Ping
            Dim pingResults As PingReply

            pingResults = pingTarget.Send(device, timeout)

            If pingResults.Status = IPStatus.Success Then
                thisStatus.RTT = pingResults.RoundtripTime()
                thisStatus.Status = True
                Return thisStatus
            ElseIf pingResults.Status = IPStatus.TimedOut Then
                thisStatus.Status = False
                Return thisStatus
            Else
                thisStatus.Status = False
                Return thisStatus
            End If
            End Using


        Catch ex As Exception
            thisStatus.Status = False
            Return thisStatus
        End Try

    End Function

    ''' <summary>
    ''' FileMode.Create overwrites any existing file. An error goes on to the caller.
    ''' </summary>
    Public Sub SaveDeviceCollection(ByVal Apppath As String, ByVal DeviceCollection As List(Of DiscoveredDevice))

        Try
            Dim serializer As XmlSerializer
            Dim strmWriter As FileStream

            ' This serializer type matches the one in LoadDiscoveredDeviceList, so the file can be
            ' read back.
            serializer = New XmlSerializer(GetType(List(Of DiscoveredDevice)))
            strmWriter = New FileStream(Apppath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
            Try
                serializer.Serialize(strmWriter, DeviceCollection)
            Finally
                ' Closing in Finally releases the file even when Serialize throws. The exception
                ' then goes on to the caller.
                strmWriter.Close()
            End Try
            strmWriter = Nothing
            serializer = Nothing

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing or the XML does not deserialize, because the empty
    ''' Catch falls through to the end of the function with no Return.
    ''' </summary>
    Public Function LoadDiscoveredDeviceList(ByVal Path As String) As List(Of DiscoveredDevice)
        Try
            Dim serializer As XmlSerializer
            Dim strmReader As IO.StreamReader
            serializer = New XmlSerializer(GetType(List(Of DiscoveredDevice))) 'Tell it what to expect
            Using fs As New IO.FileStream(Path, IO.FileMode.Open)
                Dim thisCollection As List(Of DiscoveredDevice) = serializer.Deserialize(fs)
                Return thisCollection
            End Using
        Catch ex As Exception


        End Try

    End Function

    ''' <summary>
    ''' Unlike SaveDeviceCollection, any error here is discarded, so the caller cannot tell whether
    ''' the file was written. LoadWMICredential reads this format back.
    ''' </summary>
    Public Sub SaveWMICredentialCollection(ByVal Apppath As String, ByVal WMICred As WMICredentialsCollection)

        Try
            Dim serializer As XmlSerializer
            Dim strmWriter As FileStream

            serializer = New XmlSerializer(GetType(WMICredentialsCollection))
            strmWriter = New FileStream(Apppath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
            Try
                serializer.Serialize(strmWriter, WMICred)
            Finally
                strmWriter.Close()
            End Try
            strmWriter = Nothing
            serializer = Nothing
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Errors are discarded in the same way as SaveWMICredentialCollection. LoadSNMPCredentials
    ''' reads this format back.
    ''' </summary>
    Public Sub SaveSNMPCredentialCollection(ByVal Apppath As String, ByVal SNMPCred As SNMPCommunityCollection)

        Try
            Dim serializer As XmlSerializer
            Dim strmWriter As FileStream

            serializer = New XmlSerializer(GetType(SNMPCommunityCollection))
            strmWriter = New FileStream(Apppath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
            Try
                serializer.Serialize(strmWriter, SNMPCred)
            Finally
                strmWriter.Close()
            End Try
            strmWriter = Nothing
            serializer = Nothing
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes the shared Credentials list, not a parameter, in the format LoadDeviceCredentials
    ''' expects. Errors are discarded.
    ''' </summary>
    Public Sub SaveCredentialsCollection(ByVal Apppath As String)

        Try
            Dim serializer As XmlSerializer
            Dim strmWriter As FileStream

            serializer = New XmlSerializer(GetType(List(Of DeviceCredential)))
            strmWriter = New FileStream(Apppath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
            Try
                serializer.Serialize(strmWriter, Credentials)
            Finally
                strmWriter.Close()
            End Try
            strmWriter = Nothing
            serializer = Nothing
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' When credentials.xml does not exist, Credentials keeps whatever it already held. Apppath is
    ''' set either way.
    ''' </summary>
    Public Sub LoadCredentials()
        Try
            ' LoadMacAdresses depends on this assignment, so calling it before LoadCredentials
            ' builds a path from an unset folder.
            Apppath = My.Computer.FileSystem.CurrentDirectory

            If IO.File.Exists(Apppath & "\credentials.xml") Then                ' Load up Device Credentials
                If Credentials IsNot Nothing Then
                    Credentials.Clear()
                End If
                ' LoadDeviceCredentials returns Nothing on a parse error, in which case Credentials
                ' is reset to an empty list.
                Credentials = LoadDeviceCredentials(Apppath & "\credentials.xml")
                If Credentials Is Nothing Then
                    Credentials = New List(Of DeviceCredential)
                End If
            Else
            End If

        Catch ex As Exception
            MsgBox("Could not load Credentials " & ex.Message.ToString, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, "Credentials")
        End Try
    End Sub

    Public Sub LoadMacAdresses()

        'MacVendors.xml
        Try
            ' The catch reports any failure of the load as a missing file, whatever the real
            ' cause.
            Mac_Address_LookupList = LoadMacVendors(Apppath & "\MacVendors.xml")
        Catch ex As Exception
            MsgBox("Could not find " & Apppath & "\MacVendors.xml", MsgBoxStyle.ApplicationModal + MsgBoxStyle.Critical, "Mac Address Vendors")
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing both when the file is absent and when reading or deserializing fails. The
    ''' path is passed ByRef but is never changed.
    ''' </summary>
    Public Function LoadDeviceCredentials(ByRef mypath As String) As List(Of DeviceCredential)
        Try
            Dim serializer As XmlSerializer
            Dim strmReader As FileStream

            If IO.File.Exists(mypath) Then

                serializer = New XmlSerializer(GetType(List(Of DeviceCredential))) 'Tell it what to expect
                strmReader = New FileStream(mypath, FileMode.Open)

                Dim thisCollection As List(Of DeviceCredential)
                Try
                    thisCollection = serializer.Deserialize(strmReader)
                Finally
                    strmReader.Close()
                End Try
                strmReader = Nothing
                serializer = Nothing

                Return thisCollection
            Else

            End If

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Follows the same pattern as LoadDeviceCredentials: Nothing on a missing file or any failure.
    ''' </summary>
    Public Function LoadWMICredential(ByRef mypath As String) As WMICredentialsCollection
        Try
            Dim serializer As XmlSerializer
            Dim strmReader As FileStream

            If IO.File.Exists(mypath) Then

                serializer = New XmlSerializer(GetType(WMICredentialsCollection)) 'Tell it what to expect
                strmReader = New FileStream(mypath, FileMode.Open)

                Dim thisCollection As WMICredentialsCollection
                Try
                    thisCollection = serializer.Deserialize(strmReader)
                Finally
                    strmReader.Close()
                End Try
                strmReader = Nothing
                serializer = Nothing

                Return thisCollection
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Follows the same pattern for the SNMP community collection: Nothing on a missing file or any
    ''' failure.
    ''' </summary>
    Public Function LoadSNMPCredentials(ByRef mypath As String) As SNMPCommunityCollection
        Try
            Dim serializer As XmlSerializer
            Dim strmReader As FileStream

            If IO.File.Exists(mypath) Then

                serializer = New XmlSerializer(GetType(SNMPCommunityCollection)) 'Tell it what to expect
                strmReader = New FileStream(mypath, FileMode.Open)

                Dim thisCollection As SNMPCommunityCollection
                Try
                    thisCollection = serializer.Deserialize(strmReader)
                Finally
                    strmReader.Close()
                End Try
                strmReader = Nothing
                serializer = Nothing

                Return thisCollection
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Writes one semicolon-separated line per device, with no header row, replacing any existing
    ''' file. Errors are rethrown to the caller.
    ''' </summary>
    Public Sub SaveCSVReport(ByVal Apppath As String, ByVal DeviceCollection As List(Of DiscoveredDevice))
        Try
            Dim myCollection As List(Of DiscoveredDevice)

            myCollection = DeviceCollection.OrderBy(Function(d) d.IPAddress).ToList

            If File.Exists(Apppath) Then
                File.Delete(Apppath)
            End If

            Using write As StreamWriter = New StreamWriter(Apppath)

            For Each device As DiscoveredDevice In myCollection
                write.WriteLine(INET_NTOA(device.IPAddress) & ";" & device.DNSName & ";" & device.DeviceType & ";" _
                                & device.SNMP_SystemDescription & ";" & device.WMIOperatingSystem)
            Next
            write.Close()
            End Using

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Matches on the first six hex characters of the address, with colons removed, by exact string
    ''' equality. The first matching entry wins. With no match or no vendor list, it returns an
    ''' empty prefix and "Unknown Vendor"; it returns Nothing only if an exception occurs.
    ''' </summary>
    Public Function GetMacPrefix(ByVal MacAddress As String) As MacAddressLookup
        Dim thisaddress As MacAddressLookup
        Try
            If Not IsNothing(Mac_Address_LookupList) Then
                ' perform lookup on MacAddress
                For Each Macentry As MACVendors In Mac_Address_LookupList
                    ' For example, "00:1A:2B:3C:4D:5E" becomes "001A2B3C4D5E", and "001A2B" is
                    ' compared with each MACPrefix.
                    MacAddress = MacAddress.Replace(":", "")
                    If Macentry.MACPrefix = Left(MacAddress, 6) Then
                        ' found it 
                        thisaddress = New MacAddressLookup
                        thisaddress.MacPrefix = Macentry.MACPrefix
                        thisaddress.Vendor = Macentry.MacVendor
                        Return thisaddress
                    End If
                Next
                thisaddress = New MacAddressLookup
                thisaddress.MacPrefix = ""
                thisaddress.Vendor = "Unknown Vendor"
                Return thisaddress
            Else
                thisaddress = New MacAddressLookup
                thisaddress.MacPrefix = ""
                thisaddress.Vendor = "Unknown Vendor"
                Return thisaddress

            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works as an upsert keyed on ID: the first credential with the same ID is removed and the new
    ''' one is appended. The change is held in memory only until SaveCredentialsCollection runs.
    ''' </summary>
    Public Function UpdateDeviceCredential(ByVal Credential As DeviceCredential) As ActionResult
        Dim thisResult As New ActionResult
        Try
            If Credential IsNot Nothing Then
                Dim thisCred As DeviceCredential = Credentials.Where(Function(c) c.ID = Credential.ID).FirstOrDefault
                If thisCred IsNot Nothing Then
                    Credentials.Remove(thisCred)
                End If

                ' The credential is appended, so a replaced entry moves to the end of the list.
                Credentials.Add(Credential)
                thisResult.Status = True
                thisResult.StatusText = "Updated " & Credential.Name & " successfully"
                Return thisResult
            Else
                thisResult.Status = False
                thisResult.StatusText = "Failed to Update Device Credential"
                Return thisResult
            End If

        Catch ex As Exception
            thisResult.Status = False
            thisResult.StatusText = "Error in UpdateDeviceCredential " & ex.Message.ToString
            Return thisResult
        End Try
    End Function

End Module
