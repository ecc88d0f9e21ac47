' Stand-in for the MongoDB server of the geo lookup (the "geodb" database that dalteVia's IPStackLocationAPI queries):
' a TcpListener that speaks the MongoDB wire protocol (OP_QUERY/OP_REPLY for the first handshake, OP_MSG after it),
' authenticates with SCRAM-SHA-256 against the users of its data file, and answers aggregate ($match with equality
' and $gte; $sort, $limit), what the lookup's driver sends, from the collections of that file, read once at start.
' Nothing is written back.
'
' MongoGeo.exe [--data FILE] [--address 127.0.0.1] [--port 27017]
' The data file (geodb.json beside the exe by default) is one JSON object (MongoDB extended JSON):
' {"database": "geodb", "users": [{"user": "...", "pwd": "..."}], "collections": {"Name": [documents], ...}}
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization

Module MongoGeo

    Private DatabaseName As String
    Private Users As New Dictionary(Of String, String)                          ' user -> password
    Private Collections As New Dictionary(Of String, List(Of BsonDocument))
    Private ConnectionCount As Integer = 0
    Private MessageCount As Integer = 0

    ''' <summary>
    ''' What one client connection has said so far: the SCRAM conversation and whether it ended authenticated.
    ''' </summary>
    Private Class Connection
        Public Id As Integer
        Public Authenticated As Boolean
        Public UserName As String
        Public ClientFirstBare As String
        Public ServerFirst As String
        Public Nonce As String
        Public SaltedPassword As Byte()
    End Class

    Function Main(args As String()) As Integer
        Dim address As String = "127.0.0.1"
        Dim port As Integer = 27017
        Dim dataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "geodb.json")
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--data" : dataFile = args(i + 1)
                Case "--address" : address = args(i + 1)
                Case "--port" : port = CInt(args(i + 1))
            End Select
        Next

        Dim listener As New TcpListener(IPAddress.Parse(address), port)
        Try
            LoadData(dataFile)
            listener.Start()
        Catch ex As Exception
            Console.WriteLine("MongoGeo: " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("MongoGeo listening on " & address & ":" & port & " (database " & DatabaseName & " from " & dataFile & ")")
        Console.Out.Flush()

        ' Runs until the process is stopped; one thread per connection (the driver keeps a monitor connection open).
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    Private Sub LoadData(file As String)
        Dim data As BsonDocument = BsonDocument.Parse(System.IO.File.ReadAllText(file))
        DatabaseName = data("database").AsString
        For Each u As BsonValue In data("users").AsBsonArray
            Users(u("user").AsString) = u("pwd").AsString
        Next
        For Each c As BsonElement In data("collections").AsBsonDocument
            Dim docs As New List(Of BsonDocument)
            For Each d As BsonValue In c.Value.AsBsonArray
                ' As an insert would, give each document an ObjectId _id if it has none
                If Not d.AsBsonDocument.Contains("_id") Then d.AsBsonDocument.InsertAt(0, New BsonElement("_id", ObjectId.GenerateNewId()))
                docs.Add(d.AsBsonDocument)
            Next
            Collections(c.Name) = docs
        Next
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim conn As New Connection With {.Id = Interlocked.Increment(ConnectionCount)}
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                Do
                    Dim header As Byte() = ReadExactly(stream, 16)
                    If header Is Nothing Then Exit Do
                    Dim requestId As Integer = BitConverter.ToInt32(header, 4)
                    Dim opCode As Integer = BitConverter.ToInt32(header, 12)
                    Dim body As Byte() = ReadExactly(stream, BitConverter.ToInt32(header, 0) - 16)
                    If body Is Nothing Then Exit Do
                    Select Case opCode
                        Case 2013   ' OP_MSG: flagBits, then sections
                            Dim flags As UInteger = BitConverter.ToUInt32(body, 0)
                            Dim reply As BsonDocument = RunCommand(conn, ReadMsgSections(body, flags))
                            ' moreToCome (bit 1) from the client: it wants no reply
                            If (flags And 2UI) = 0 Then WriteMessage(stream, requestId, 2013, New Byte() {0, 0, 0, 0, 0}, reply)
                        Case 2004   ' OP_QUERY, which drivers use only for the first hello on a connection
                            Dim pos As Integer = 4
                            Dim ns As String = ReadCString(body, pos)
                            pos += 8
                            Dim query As BsonDocument = ReadDocument(body, pos)
                            If query.Contains("$query") Then query = query("$query").AsBsonDocument
                            If Not query.Contains("$db") Then query("$db") = ns.Split("."c)(0)
                            ' OP_REPLY: responseFlags, cursorID, startingFrom, numberReturned = 1
                            Dim prefix As Byte() = New Byte(19) {}
                            BitConverter.GetBytes(1).CopyTo(prefix, 16)
                            WriteMessage(stream, requestId, 1, prefix, RunCommand(conn, query))
                        Case Else
                            Console.WriteLine("MongoGeo: [" & conn.Id & "] opCode " & opCode & " is not supported")
                            Exit Do
                    End Select
                Loop
            End Using
        Catch ex As IOException
        Catch ex As Exception
            Console.WriteLine("MongoGeo: [" & conn.Id & "] " & ex.Message)
        End Try
    End Sub

    Private Function ReadExactly(stream As Stream, count As Integer) As Byte()
        Dim buffer As Byte() = New Byte(count - 1) {}
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n <= 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    Private Function ReadCString(data As Byte(), ByRef pos As Integer) As String
        Dim start As Integer = pos
        While data(pos) <> 0
            pos += 1
        End While
        pos += 1
        Return Encoding.UTF8.GetString(data, start, pos - start - 1)
    End Function

    Private Function ReadDocument(data As Byte(), ByRef pos As Integer) As BsonDocument
        Dim size As Integer = BitConverter.ToInt32(data, pos)
        Dim doc As BsonDocument = BsonSerializer.Deserialize(Of BsonDocument)(New MemoryStream(data, pos, size))
        pos += size
        Return doc
    End Function

    ''' <summary>
    ''' The body section (kind 0) is the command; each document sequence (kind 1) becomes an array field of it
    ''' named by its identifier. A checksum (flag bit 0) closes the message and is not read.
    ''' </summary>
    Private Function ReadMsgSections(body As Byte(), flags As UInteger) As BsonDocument
        Dim command As New BsonDocument
        Dim sequences As New List(Of BsonElement)
        Dim pos As Integer = 4
        Dim last As Integer = body.Length - If((flags And 1UI) <> 0, 4, 0)
        While pos < last
            Dim kind As Byte = body(pos)
            pos += 1
            If kind = 0 Then
                command = ReadDocument(body, pos)
            Else
                Dim sectionEnd As Integer = pos + BitConverter.ToInt32(body, pos)
                pos += 4
                Dim identifier As String = ReadCString(body, pos)
                Dim docs As New BsonArray
                While pos < sectionEnd
                    docs.Add(ReadDocument(body, pos))
                End While
                sequences.Add(New BsonElement(identifier, docs))
            End If
        End While
        For Each el As BsonElement In sequences
            command(el.Name) = el.Value
        Next
        Return command
    End Function

    Private Sub WriteMessage(stream As Stream, responseTo As Integer, opCode As Integer, prefix As Byte(), reply As BsonDocument)
        Dim doc As Byte() = reply.ToBson()
        Using ms As New MemoryStream
            ms.Write(BitConverter.GetBytes(16 + prefix.Length + doc.Length), 0, 4)
            ms.Write(BitConverter.GetBytes(Interlocked.Increment(MessageCount)), 0, 4)
            ms.Write(BitConverter.GetBytes(responseTo), 0, 4)
            ms.Write(BitConverter.GetBytes(opCode), 0, 4)
            ms.Write(prefix, 0, prefix.Length)
            ms.Write(doc, 0, doc.Length)
            stream.Write(ms.ToArray(), 0, CInt(ms.Length))
        End Using
    End Sub

    Private Function RunCommand(conn As Connection, cmd As BsonDocument) As BsonDocument
        Dim name As String = cmd.GetElement(0).Name
        Console.WriteLine("[" & conn.Id & "] " & name & If(cmd(0).IsString, " " & cmd(0).AsString, ""))
        Try
            Select Case name
                Case "hello", "isMaster"
                    Return Hello(conn, cmd, name = "hello")
                Case "saslStart"
                    Return SaslStart(conn, cmd)
                Case "saslContinue"
                    Return SaslContinue(conn, cmd)
                Case "aggregate"
                    If Not conn.Authenticated Then Return CommandError(13, "Unauthorized", "command " & name & " requires authentication")
                    Dim ns As String = cmd("$db").AsString & "." & cmd(0).AsString
                    Dim docs As IEnumerable(Of BsonDocument) = New List(Of BsonDocument)
                    If cmd("$db").AsString = DatabaseName AndAlso Collections.ContainsKey(cmd(0).AsString) Then docs = Collections(cmd(0).AsString)
                    docs = Aggregate(docs, cmd("pipeline").AsBsonArray)
                    ' Every result goes into firstBatch under cursor id 0, whatever batchSize the
                    ' command asks for. MongoDB stops the first batch at batchSize (101 by
                    ' default) and leaves the rest to getMore, which this stub answers with
                    ' CommandNotFound.
                    Dim cursor As New BsonDocument From {{"firstBatch", New BsonArray(docs)}, {"id", 0L}, {"ns", ns}}
                    Return New BsonDocument From {{"cursor", cursor}, {"ok", 1.0}}
                Case Else
                    ' Any command not named above fails here with CommandNotFound, including find,
                    ' count, insert and getMore, all of which MongoDB supports.
                    Return CommandError(59, "CommandNotFound", "no such command: '" & name & "'")
            End Select
        Catch ex As Exception
            ' Any failure inside a command comes back here as code 2 BadValue, including an
            ' unknown pipeline stage, for which MongoDB gives its own code.
            Return CommandError(2, "BadValue", ex.Message)
        End Try
    End Function

    Private Function CommandError(code As Integer, codeName As String, message As String) As BsonDocument
        Console.WriteLine("  error " & code & ": " & message)
        Return New BsonDocument From {{"ok", 0.0}, {"errmsg", message}, {"code", code}, {"codeName", codeName}}
    End Function

    ''' <summary>
    ''' A standalone primary. No topologyVersion is sent, so the driver polls instead of streaming hello.
    ''' </summary>
    Private Function Hello(conn As Connection, cmd As BsonDocument, isHello As Boolean) As BsonDocument
        Dim reply As New BsonDocument
        If cmd.Contains("helloOk") Then reply("helloOk") = True
        reply(If(isHello, "isWritablePrimary", "ismaster")) = True
        reply("maxBsonObjectSize") = 16777216
        reply("maxMessageSizeBytes") = 48000000
        reply("maxWriteBatchSize") = 100000
        reply("localTime") = New BsonDateTime(DateTime.UtcNow)
        reply("logicalSessionTimeoutMinutes") = 30
        reply("connectionId") = conn.Id
        reply("minWireVersion") = 0
        reply("maxWireVersion") = 17
        reply("readOnly") = False
        ' "db.user": the mechanisms that user can authenticate with
        If cmd.Contains("saslSupportedMechs") AndAlso cmd("saslSupportedMechs").AsString = DatabaseName & "." & UserOf(cmd("saslSupportedMechs").AsString) AndAlso Users.ContainsKey(UserOf(cmd("saslSupportedMechs").AsString)) Then
            reply("saslSupportedMechs") = New BsonArray From {"SCRAM-SHA-256"}
        End If
        reply("ok") = 1.0
        Return reply
    End Function

    Private Function UserOf(dbUser As String) As String
        Return dbUser.Substring(dbUser.IndexOf("."c) + 1)
    End Function

    ''' <summary>
    ''' SCRAM client-first "n,,n=user,r=nonce": answers server-first "r=nonce+own,s=salt,i=iterations".
    ''' </summary>
    Private Function SaslStart(conn As Connection, cmd As BsonDocument) As BsonDocument
        conn.Authenticated = False
        If cmd("mechanism").AsString <> "SCRAM-SHA-256" Then
            Return CommandError(334, "MechanismUnavailable", "Received authentication for mechanism " & cmd("mechanism").AsString & " which is unknown or not enabled")
        End If
        Dim clientFirst As String = Encoding.UTF8.GetString(cmd("payload").AsByteArray)
        conn.ClientFirstBare = clientFirst.Substring(clientFirst.IndexOf(","c, clientFirst.IndexOf(","c) + 1) + 1)
        Dim attrs As Dictionary(Of String, String) = ScramAttributes(conn.ClientFirstBare)
        conn.UserName = attrs("n").Replace("=2C", ",").Replace("=3D", "=")
        If cmd("$db").AsString <> DatabaseName OrElse Not Users.ContainsKey(conn.UserName) Then
            Return CommandError(18, "AuthenticationFailed", "Authentication failed.")
        End If

        ' A fresh salt is drawn for every conversation and the password is salted from plain text
        ' each time, whereas MongoDB stores one salt and its salted keys per user. The password
        ' goes in as raw UTF-8 without the SASLprep that MongoDB applies for SCRAM-SHA-256, so
        ' only passwords that SASLprep leaves unchanged behave alike.
        Dim salt As Byte() = RandomBytes(16)
        conn.SaltedPassword = Hi(Encoding.UTF8.GetBytes(Users(conn.UserName)), salt, 15000)
        conn.Nonce = attrs("r") & Convert.ToBase64String(RandomBytes(24))
        conn.ServerFirst = "r=" & conn.Nonce & ",s=" & Convert.ToBase64String(salt) & ",i=15000"
        Return SaslReply(False, conn.ServerFirst)
    End Function

    ''' <summary>
    ''' SCRAM client-final "c=biws,r=nonce,p=proof": checks the proof against the stored key and answers
    ''' "v=server signature", which ends the conversation (the driver asks for skipEmptyExchange).
    ''' </summary>
    Private Function SaslContinue(conn As Connection, cmd As BsonDocument) As BsonDocument
        Dim payload As String = Encoding.UTF8.GetString(cmd("payload").AsByteArray)
        If conn.ServerFirst Is Nothing Then Return CommandError(17, "ProtocolError", "No SASL session state found")
        Dim attrs As Dictionary(Of String, String) = ScramAttributes(payload)
        Dim withoutProof As String = payload.Substring(0, payload.LastIndexOf(",p="))
        Dim authMessage As Byte() = Encoding.UTF8.GetBytes(conn.ClientFirstBare & "," & conn.ServerFirst & "," & withoutProof)
        Dim clientKey As Byte() = Hmac(conn.SaltedPassword, Encoding.UTF8.GetBytes("Client Key"))
        Dim storedKey As Byte() = Hash(clientKey)
        Dim clientSignature As Byte() = Hmac(storedKey, authMessage)
        Dim proof As Byte() = Convert.FromBase64String(attrs("p"))
        For i As Integer = 0 To proof.Length - 1
            proof(i) = proof(i) Xor clientSignature(i Mod clientSignature.Length)
        Next
        conn.ServerFirst = Nothing
        If attrs("r") <> conn.Nonce OrElse Convert.ToBase64String(Hash(proof)) <> Convert.ToBase64String(storedKey) Then
            Return CommandError(18, "AuthenticationFailed", "Authentication failed.")
        End If
        conn.Authenticated = True
        Dim serverKey As Byte() = Hmac(conn.SaltedPassword, Encoding.UTF8.GetBytes("Server Key"))
        Return SaslReply(True, "v=" & Convert.ToBase64String(Hmac(serverKey, authMessage)))
    End Function

    Private Function SaslReply(done As Boolean, payload As String) As BsonDocument
        Return New BsonDocument From {{"conversationId", 1}, {"done", done}, {"payload", New BsonBinaryData(Encoding.UTF8.GetBytes(payload))}, {"ok", 1.0}}
    End Function

    Private Function ScramAttributes(message As String) As Dictionary(Of String, String)
        Dim attrs As New Dictionary(Of String, String)
        For Each part As String In message.Split(","c)
            If part.Length > 1 AndAlso part(1) = "="c Then attrs(part.Substring(0, 1)) = part.Substring(2)
        Next
        Return attrs
    End Function

    Private Function RandomBytes(count As Integer) As Byte()
        Dim bytes As Byte() = New Byte(count - 1) {}
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        Return bytes
    End Function

    Private Function Hmac(key As Byte(), data As Byte()) As Byte()
        Using h As New HMACSHA256(key)
            Return h.ComputeHash(data)
        End Using
    End Function

    Private Function Hash(data As Byte()) As Byte()
        Using h As SHA256 = SHA256.Create()
            Return h.ComputeHash(data)
        End Using
    End Function

    ''' <summary>
    ''' PBKDF2 with HMAC-SHA-256: U1 = HMAC(password, salt + INT(1)), Ui = HMAC(password, Ui-1), all XORed.
    ''' </summary>
    Private Function Hi(password As Byte(), salt As Byte(), iterations As Integer) As Byte()
        Dim u As Byte() = Hmac(password, salt.Concat(New Byte() {0, 0, 0, 1}).ToArray())
        Dim result As Byte() = CType(u.Clone(), Byte())
        For i As Integer = 2 To iterations
            u = Hmac(password, u)
            For j As Integer = 0 To result.Length - 1
                result(j) = result(j) Xor u(j)
            Next
        Next
        Return result
    End Function

    Private Function Aggregate(docs As IEnumerable(Of BsonDocument), pipeline As BsonArray) As IEnumerable(Of BsonDocument)
        For Each stage As BsonDocument In pipeline
            Dim spec As BsonValue = stage(0)
            Select Case stage.GetElement(0).Name
                Case "$match" : docs = docs.Where(Function(d) Matches(d, spec.AsBsonDocument))
                Case "$sort" : docs = Sort(docs, spec.AsBsonDocument)
                ' A $limit of zero or less returns nothing here, where MongoDB rejects a limit
                ' that is not positive.
                Case "$limit" : docs = docs.Take(spec.ToInt32())
                ' Only $match, $sort and $limit exist here; any other MongoDB stage, such as
                ' $project or $group, fails.
                Case Else : Throw New Exception("Unrecognized pipeline stage name: '" & stage.GetElement(0).Name & "'")
            End Select
        Next
        Return docs.ToList()
    End Function

    Private Function Sort(docs As IEnumerable(Of BsonDocument), spec As BsonDocument) As IEnumerable(Of BsonDocument)
        ' OrderBy is stable, so documents that compare equal keep their stored order
        Return docs.OrderBy(Function(d) d, Comparer(Of BsonDocument).Create(
            Function(a, b)
                For Each key As BsonElement In spec
                    ' Sort keys are top-level names only. A dotted key finds null on both sides,
                    ' so it leaves the order unchanged.
                    Dim c As Integer = a.GetValue(key.Name, BsonNull.Value).CompareTo(b.GetValue(key.Name, BsonNull.Value))
                    If c <> 0 Then Return If(key.Value.ToInt32() < 0, -c, c)
                Next
                Return 0
            End Function))
    End Function

    Private Function Matches(doc As BsonDocument, filter As BsonDocument) As Boolean
        For Each el As BsonElement In filter
            ' Field names are whole top-level keys. A dotted path is not followed into
            ' subdocuments, and an array field does not match through one of its elements; MongoDB
            ' does both.
            Dim value As BsonValue = doc.GetValue(el.Name, BsonNull.Value)
            If el.Value.IsBsonDocument AndAlso el.Value.AsBsonDocument.ElementCount > 0 AndAlso el.Value.AsBsonDocument.GetElement(0).Name.StartsWith("$") Then
                For Each op As BsonElement In el.Value.AsBsonDocument
                    If Not Compare(value, op.Name, op.Value) Then Return False
                Next
            ElseIf Not Compare(value, "$eq", el.Value) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Like the server, ordering operators only match values of the same kind (all numbers are one kind).
    ''' </summary>
    Private Function Compare(value As BsonValue, op As String, operand As BsonValue) As Boolean
        Dim sameKind As Boolean = (value.IsNumeric AndAlso operand.IsNumeric) OrElse value.BsonType = operand.BsonType
        Dim c As Integer = value.CompareTo(operand)
        Select Case op
            Case "$eq" : Return sameKind AndAlso c = 0
            Case "$gte" : Return sameKind AndAlso c >= 0
            ' $gt, $lt, $lte, $ne, $in and every other operator throw here, which RunCommand turns
            ' into BadValue, though MongoDB supports them.
            Case Else : Throw New Exception("unknown operator: " & op)
        End Select
    End Function

End Module
