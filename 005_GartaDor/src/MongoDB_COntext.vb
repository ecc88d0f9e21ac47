' Stores incoming syslog packets in a MongoDB database. The constructor builds one client for a
' given server and database and resolves two collection handles, which are the only state the
' insert path uses. InsertSyslog writes each packet as a flat document to the syslog collection.
' For packets from one fixed source, it also passes the packet text to ParseFirepowerEent, which
' splits it into "Key: value" fields and stores the result in the second collection. The
' constructor must succeed first; otherwise the handles stay Nothing and the inserts are skipped.
Imports FGGeneral
Imports System
Imports System.Collections.Generic
Imports MongoDB.Bson
Imports MongoDB.Driver

Public Class MongoDB_COntext
    Private _Server As String
    Private _Username As String
    Private _Password As String
    Private _ServerPort As Integer
    Private _MongoClient As MongoDB.Driver.MongoClient
    ''' <summary>
    ''' InsertSyslog checks each handle on its own, so a missing handle skips only that collection's
    ''' write.
    ''' </summary>
    Private _syslogCollection As MongoDB.Driver.IMongoCollection(Of MongoDB.Bson.BsonDocument)
    Private _FirepowerCollection As MongoDB.Driver.IMongoCollection(Of MongoDB.Bson.BsonDocument)
    Private _MongoDatabase As MongoDB.Driver.IMongoDatabase
    Private _MongoDatabaseSettings As MongoDB.Driver.MongoDatabaseSettings
    Private _ConnectionString As String = "mongodb://10.1.101.223:27017"
    ''' <summary>
    ''' The client and both collections come from Server (port 27017) and Database; a Username logs
    ''' on to Database. If this fails, the collections stay Nothing and InsertSyslog writes nothing.
    ''' </summary>
    Public Sub New(Server As String, Username As String, Password As String, Database As String)
        Try
            _Server = Server
            _Username = Username
            _Password = Password
            _ServerPort = 27017
            Dim clientSettings As New MongoClientSettings With {.Server = New MongoServerAddress(_Server, _ServerPort)}
            ' An empty or Nothing user name means no credential is set; otherwise the credential
            ' authenticates against Database itself, which serves as the authentication source.
            If Not String.IsNullOrEmpty(_Username) Then clientSettings.Credential = MongoCredential.CreateCredential(Database, _Username, _Password)
            ' The driver opens connections lazily, so an unreachable server usually does not fail
            ' here but at the first InsertOne, where InsertSyslog's catch turns the error into
            ' False.
            _MongoClient = New MongoDB.Driver.MongoClient(clientSettings)
            _MongoDatabase = _MongoClient.GetDatabase(Database)
            _syslogCollection = _MongoDatabase.GetCollection(Of BsonDocument)("syslog")
            _FirepowerCollection = _MongoDatabase.GetCollection(Of BsonDocument)("Firepower")
        Catch ex As Exception

        End Try
    End Sub
    Public Function getDatabaseInfo()
        Try
            Dim Document As New BsonDocument("buildinfo", 1)
        Catch ex As Exception

        End Try
    End Function
    Public Function Query(CollectionName As String)
        Try
            If Not IsNothing(_MongoClient) Then
                If Not IsNothing(_MongoDatabase) Then
                End If
            End If
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the syslog collection exists and neither insert threw; a failure in
    ''' the second insert also yields False, even though the syslog document was already written.
    ''' </summary>
    Public Function InsertSyslog(Syslog As SyslogPacket)
        Try
            If Not IsNothing(_syslogCollection) Then
                Dim NewBsonDocument As New MongoDB.Bson.BsonDocument
                ' Event holds the packet's full ToString text, which is the same text later parsed
                ' for the second collection.
                NewBsonDocument.Add("Source", Syslog.IPAddress.ToString)
                NewBsonDocument.Add("Date", Syslog.Date)
                ' UTC comes from the current time passed through mdSyslogFunctions.DateTimeToUtc
                ' when the document is built, while Date keeps the packet's own value.
                NewBsonDocument.Add("UTC", mdSyslogFunctions.DateTimeToUtc(Now))
                NewBsonDocument.Add("Severity", Syslog.Severity)
                NewBsonDocument.Add("Facility", Syslog.Facility)
                NewBsonDocument.Add("Event", Syslog.ToString)
                _syslogCollection.InsertOne(NewBsonDocument)
            End If
            If Not IsNothing(_FirepowerCollection) Then
                ' Only packets whose IPAddress equals this one literal are parsed and stored a
                ' second time.
                If Syslog.IPAddress = "192.168.45.45" Then
                    _FirepowerCollection.InsertOne(ParseFirepowerEent(Syslog, Syslog.ToString))
                End If
            End If
            Return Not IsNothing(_syslogCollection)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a document from the identity fields plus one entry for each recognised "Key: value"
    ''' field found from the first "Protocol" onward. If inEvent is empty, or any step throws, no
    ''' Return runs and the function yields Nothing.
    ''' </summary>
    Private Function ParseFirepowerEent(Syslog As SyslogPacket, inEvent As String) As MongoDB.Bson.BsonDocument
        Dim Document As New MongoDB.Bson.BsonDocument
        Try
            If Not String.IsNullOrEmpty(inEvent) Then
                Document.Add("Source", Syslog.IPAddress.ToString)
                Document.Add("Date", Syslog.Date)
                Document.Add("UTC", mdSyslogFunctions.DateTimeToUtc(Now))
                ' Everything before the first "Protocol" is dropped; if the text has none, IndexOf
                ' gives -1, Remove throws and the catch ends with Nothing.
                Dim Start As Integer = inEvent.IndexOf("Protocol")
                inEvent = inEvent.Remove(0, Start)
                ' Fields are separated by a comma plus a space, so a comma with no following space
                ' stays inside a value.
                Dim Fields As String() = Split(inEvent, ", ")
                For Each Field As String In Fields
                    ' The trimmed field is split on single spaces, so "SrcPort: 443" gives
                    ' {"SrcPort:", "443"}, and Values(1) is "443".
                    Dim Values As String() = Split(Trim(Field), " ")
                    ' A field with no space, such as a bare key, has one element and is skipped,
                    ' which also keeps Values(1) in range.
                    If Values.Length <= 1 Then
                        Continue For
                    End If
                    Select Case Values(0)
                        Case "Protocol:"
                            ' Keys read through Values(1) keep only the first word after the
                            ' colon, and any further words are dropped.
                            Document.Add("Protocol", Values(1))
                        Case "SrcIP:"
                            Document.Add("SrcIP", Values(1))
                        Case "DstIP:"
                            Document.Add("DstIP", Values(1))
                        Case "SrcPort:"
                            Document.Add("SrcPort", Values(1))
                        Case "DstPort:"
                            Document.Add("DstPort", Values(1))
                        Case "TCPFlags:"
                            Document.Add("TCPFlags", Values(1))
                        Case "IngressInterface:"
                            Document.Add("IngressInterface", Values(1))
                        Case "EgressInterface:"
                            Document.Add("EgressInterface", Values(1))
                        Case "DE:"
                            ' Keys whose values may hold spaces strip the key prefix from the
                            ' untrimmed field instead, so "DE: Primary Detection Engine" stores
                            ' "Primary Detection Engine".
                            Document.Add("DE", Field.Replace("DE: ", ""))
                        Case "Policy:"
                            Document.Add("Policy", Field.Replace("Policy: ", ""))
                        Case "ConnectType:"
                            Document.Add("ConnectType", Values(1))
                        Case "AccessControlRuleName:"
                            Document.Add("AccessControlRulename", Values(1))
                        Case "AccessControlRuleAction:"
                            Document.Add("AccessControlRuleAction", Values(1))
                        Case "UserName:"
                            Document.Add("Username", Field.Replace("UserName: ", ""))
                        Case "InitiatorPackets:"
                            Document.Add("InitiatorPacket", Values(1))
                        Case "ResponderPackets:"
                            Document.Add("ResponderPackets", Values(1))
                        Case "InitiatorBytes:"
                            Document.Add("InitiatorBytes", Values(1))
                        Case "ResponderBytes:"
                            Document.Add("ResponderBytes", Values(1))
                        Case "NAPPolicy:"
                            ' Remove(0, 11) drops the eleven characters of "NAPPolicy: " and keeps
                            ' the rest; UserAgent uses the same count because "UserAgent: " is
                            ' also eleven characters long.
                            Document.Add("NAPPolicy", Field.Remove(0, 11))
                        Case "DNSResponseType:"
                            Document.Add("DNSResponseType", Field.Replace("DNSResponseType: ", ""))
                        Case "Sinkhole:"
                            Document.Add("Sinkhole", Field.Replace("Sinkhole: ", ""))
                        Case "URLCategory:"
                            Document.Add("URLCategory", Field.Replace("URLCategory: ", ""))
                        Case "URLReputation:"
                            Document.Add("URLReputation", Field.Replace("URLReputation: ", ""))
                        Case "ICMPType:"
                            Document.Add("ICMPType", Values(1))
                        Case "ICMPCode:"
                            Document.Add("ICMPCode", Values(1))
                        Case "Client:"
                            Document.Add("Client", Values(1))
                        Case "ApplicationProtocol:"
                            Document.Add("ApplicationProtocol", Field.Replace("ApplicationProtocol: ", ""))
                        Case "WebApplication:"
                            Document.Add("WebApplication", Field.Replace("WebApplication: ", ""))
                        Case "UserAgent:"
                            Document.Add("UserAgent", Field.Remove(0, 11))
                        Case "DNSQuery:"
                            Document.Add("DNSQuery", Values(1))
                        Case "ClientVersion:"
                            Document.Add("ClientVersion", Values(1))
                        Case "HTTPResponse:"
                            Document.Add("HTTPResponse", Values(1))
                        Case "DNSRecordType:"
                            Document.Add("DNSRecordType", Field.Replace("DNSRecordType: ", ""))
                        Case "AccessControlRuleReason:"
                            Document.Add("AccessControlRuleReason", Values(1))
                        Case "URL:"
                            Document.Add("URL", Field.Replace("URL: ", ""))
                        Case "DNS_TTL:"
                            Document.Add("DNS_TTL", Values(1))
                        Case "ReferencedHost:"
                            Document.Add("ReferencedHost", Values(1))
                        Case "HTTPReferer:"
                            Document.Add("HTTPReferer", Values(1))
                        Case "IPSCount:"
                            Document.Add("IPSCount", Values(1))
                        ' This key and any unrecognised key add nothing to the document.
                        Case "like"
                        Case Else
                    End Select
                Next
                Return Document
            End If

        Catch ex As Exception

        End Try
    End Function
End Class
