' Sends SNMP set and get requests through the Org.Snmp.Snmp_pp library and turns the answers into
' simple result objects. Each public request method follows the same path: open a Snmp session,
' build a CTarget from the address, version and community, convert every requested value into a
' typed Vb according to its SNMP_DataType, send one PDU with Invoke, and dispose the session in
' Finally. Errors are not thrown to callers; they are caught and returned as Status False with the
' exception message. SNMPValToWalkData converts response Vb arrays into SNMP_Walk_Data rows, and
' the two ToWalkData wrappers chain a request to that conversion.
Imports FGGeneral
Imports Org.Snmp.Snmp_pp

Partial Public Class SNMP_Info
    ''' <summary>
    ''' Sends a single SNMP set for one OID. Value is converted with the VB conversion that matches
    ''' snmpValue. A value that cannot be converted, for example "abc" with Int, raises an exception
    ''' that the Catch turns into Status False.
    ''' </summary>
    Public Function SNMPSet(ipaddress As String, writecommunity As String, version As Integer, OID As String, Value As Object, snmpValue As FGGeneral.SNMP_DataType) As SNMP_Data
        Dim output As New SNMP_Data

        Dim snmp As Org.Snmp.Snmp_pp.Snmp = Nothing
        Try
            snmp = New Org.Snmp.Snmp_pp.Snmp(False)
            Dim uAddr As New Org.Snmp.Snmp_pp.UdpAddress(ipaddress)
            Dim snmpVersion As Org.Snmp.Snmp_pp.SnmpVersion

            ' Only versions 1 and 2 are mapped to a library version. Any other number leaves
            ' snmpVersion at the enum's default value.
            If version = 1 Then
                snmpVersion = Org.Snmp.Snmp_pp.SnmpVersion.One
            ElseIf version = 2 Then
                snmpVersion = Org.Snmp.Snmp_pp.SnmpVersion.Two
            End If

            Dim vb As Org.Snmp.Snmp_pp.Vb = Nothing


            ' An empty string is passed in the first community position and writecommunity in the
            ' second. SNMPGetArray passes the same community in both positions.
            Dim cTarget As New Org.Snmp.Snmp_pp.CTarget(uAddr, snmpVersion, "", writecommunity)

            Dim oid1 As New Org.Snmp.Snmp_pp.Oid(OID)

            Select Case snmpValue
                Case SNMP_DataType.Int
                    Dim setVal1 As New Org.Snmp.Snmp_pp.SnmpInt32(CInt(Value))
                    vb = New Org.Snmp.Snmp_pp.Vb(oid1, setVal1)
                Case SNMP_DataType.String
                    Dim setVal2 As New Org.Snmp.Snmp_pp.OctetStr(CStr(Value))
                    vb = New Org.Snmp.Snmp_pp.Vb(oid1, setVal2)
                Case SNMP_DataType.TimeTick
                    Dim setVal3 As New Org.Snmp.Snmp_pp.TimeTicks(CLng(Value))
                    vb = New Org.Snmp.Snmp_pp.Vb(oid1, setVal3)
                Case SNMP_DataType.IP
                    Dim bIP(3) As Byte
                    Dim parts() As String = Split(CStr(Value), ".")

                    bIP(0) = CByte(parts(0))
                    bIP(1) = CByte(parts(1))
                    bIP(2) = CByte(parts(2))
                    bIP(3) = CByte(parts(3))

                    Dim setVal5 As New Org.Snmp.Snmp_pp.OctetStr(bIP)
                    vb = New Org.Snmp.Snmp_pp.Vb(oid1, setVal5)
                ' Address uses the library's IpAddress syntax, which parses the dotted string
                ' itself, unlike the IP case above.
                Case SNMP_DataType.Address
                    Dim setVal4 As New Org.Snmp.Snmp_pp.IpAddress(CStr(Value))
                    vb = New Org.Snmp.Snmp_pp.Vb(oid1, setVal4)
                ' An unhandled type sends no request and is reported as a failure.
                Case Else
                    Throw New ArgumentException("SNMP data type " & snmpValue.ToString & " is not supported")
            End Select

            ' After the Select, vb is Nothing only if no case assigned it, and the Case Else
            ' throws first. So the request is always sent once a supported type has been built.
            If Not IsNothing(vb) Then
                Dim pdu As Org.Snmp.Snmp_pp.Pdu = New Org.Snmp.Snmp_pp.Pdu(Org.Snmp.Snmp_pp.PduType.Set, vb)

                ' The response PDU is not inspected. Status True therefore means that Invoke
                ' returned without throwing.
                Dim result As Org.Snmp.Snmp_pp.Pdu = snmp.Invoke(pdu, cTarget)


            End If


            output.Status = True
            output.StatusText = "SNMP Set Succesfull"



            Return output

        Catch ex As Exception
            output.Status = False
            output.StatusText = ex.Message

            Return output
        Finally
            ' Finally runs after either Return, so the session is disposed on both the success
            ' path and the error path.
            If IsNothing(snmp) = False Then
                snmp.Dispose()
            End If
        End Try



    End Function

    ''' <summary>
    ''' Sends all values in snmpValues in one set PDU, so the agent receives them as a single
    ''' request. Every element must be an SNMP_Data_Value; any other element type makes the For Each
    ''' cast fail, and the Catch reports it. If snmpValues is Nothing, reading Count throws and the
    ''' result is Status False.
    ''' </summary>
    Public Function SNMPSetArray(ipaddress As String, writecommunity As String, version As Integer, snmpValues As ArrayList) As SNMP_Data

        Dim output As New SNMP_Data

        Dim snmp As Org.Snmp.Snmp_pp.Snmp = Nothing
        Try
            snmp = New Org.Snmp.Snmp_pp.Snmp(False)
            Dim uAddr As New Org.Snmp.Snmp_pp.UdpAddress(ipaddress)
            Dim snmpVersion As Org.Snmp.Snmp_pp.SnmpVersion

            If version = 1 Then
                snmpVersion = Org.Snmp.Snmp_pp.SnmpVersion.One
            ElseIf version = 2 Then
                snmpVersion = Org.Snmp.Snmp_pp.SnmpVersion.Two
            End If

            ' The array is sized to the list, so each item keeps its position; element counter
            ' holds item counter. An empty list gives a zero-length array, which is not Nothing,
            ' so a PDU without bindings is still sent.
            Dim vb(snmpValues.Count - 1) As Org.Snmp.Snmp_pp.Vb

            Dim cTarget As New Org.Snmp.Snmp_pp.CTarget(uAddr, snmpVersion, "", writecommunity)
            Dim counter As Integer = 0
            For Each SD As SNMP_Data_Value In snmpValues

                Dim oid1 As New Org.Snmp.Snmp_pp.Oid(SD.OID)

                Select Case SD.Datatype

                    Case SNMP_DataType.Int
                        Dim setVal1 As New Org.Snmp.Snmp_pp.SnmpInt32(CInt(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal1)
                    Case SNMP_DataType.String
                        Dim setVal2 As New Org.Snmp.Snmp_pp.OctetStr(CStr(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal2)
                    Case SNMP_DataType.TimeTick
                        Dim setVal3 As New Org.Snmp.Snmp_pp.TimeTicks(CLng(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal3)
                    Case SNMP_DataType.IP
                        Dim bIP(3) As Byte
                        Dim parts() As String = Split(CStr(SD.Value), ".")


                        bIP(0) = CByte(parts(0))
                        bIP(1) = CByte(parts(1))
                        bIP(2) = CByte(parts(2))
                        bIP(3) = CByte(parts(3))

                        Dim setVal5 As New Org.Snmp.Snmp_pp.OctetStr(bIP)
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal5)
                    Case SNMP_DataType.Address
                        Dim setVal4 As New Org.Snmp.Snmp_pp.IpAddress(CStr(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal4)
                    ' An unsupported type throws nothing here. Its slot stays Nothing, but counter
                    ' still advances, so the later items keep their positions.
                    Case Else

                End Select

                counter = counter + 1
            Next

            If Not IsNothing(vb) Then
                Dim pdu As Org.Snmp.Snmp_pp.Pdu = New Org.Snmp.Snmp_pp.Pdu(Org.Snmp.Snmp_pp.PduType.Set, vb)

                Dim result As Org.Snmp.Snmp_pp.Pdu = snmp.Invoke(pdu, cTarget)


            End If


            output.Status = True
            output.StatusText = "SNMP SetArray succesfull"

            Return output

        Catch ex As Exception
            ' Only this method also writes the error to the console, and the message names
            ' SNMPSet. The message in StatusText is the same as in the other methods.
            Console.WriteLine("Error in SNMPSet " & ex.Message)
            output.Status = False
            output.StatusText = ex.Message
            Return output
        Finally
            If IsNothing(snmp) = False Then
                snmp.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Reads several OIDs in one get PDU. timeout (milliseconds, going by its default of 3000) and
    ''' retry are written to SnmpTarget's shared defaults before the session opens. Because they are
    ''' set on the type, they stay in effect for every later request in the process, including the
    ''' set methods, which never assign them.
    ''' </summary>
    Public Function SNMPGetArray(ipaddress As String, writecommunity As String, version As Integer, snmpValues As ArrayList, Optional timeout As Integer = 3000, Optional retry As Integer = 3) As SNMP_Data
        Dim output As New SNMP_Data
        Org.Snmp.Snmp_pp.SnmpTarget.DefaultTimeout = timeout
        Org.Snmp.Snmp_pp.SnmpTarget.DefaultRetries = retry

        Dim snmp As Org.Snmp.Snmp_pp.Snmp = Nothing
        Try
            snmp = New Org.Snmp.Snmp_pp.Snmp(False)
            Dim uAddr As New Org.Snmp.Snmp_pp.UdpAddress(ipaddress)
            Dim snmpVersion As Org.Snmp.Snmp_pp.SnmpVersion

            If version = 1 Then
                snmpVersion = Org.Snmp.Snmp_pp.SnmpVersion.One
            ElseIf version = 2 Then
                snmpVersion = Org.Snmp.Snmp_pp.SnmpVersion.Two
            End If

            Dim vb(snmpValues.Count - 1) As Org.Snmp.Snmp_pp.Vb

            ' The same community string is used for both community arguments, so one string
            ' authorises the read.
            Dim cTarget As New Org.Snmp.Snmp_pp.CTarget(uAddr, snmpVersion, writecommunity, writecommunity)
            Dim counter As Integer = 0
            For Each SD As SNMP_Data_Value In snmpValues

                Dim oid1 As New Org.Snmp.Snmp_pp.Oid(SD.OID)

                ' The agent ignores binding values in a get request, but each item still needs a
                ' typed value to build a Vb. The numeric cases still convert SD.Value, so a
                ' Nothing Value gives 0 for the numeric types, while the IP case throws.
                Select Case SD.Datatype

                    Case SNMP_DataType.Int
                        Dim setVal1 As New Org.Snmp.Snmp_pp.SnmpInt32(CInt(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal1)
                    Case SNMP_DataType.String
                        ' String items are given an empty OctetStr as a placeholder, so their
                        ' Value is never read.
                        Dim setVal2 As New Org.Snmp.Snmp_pp.OctetStr("")


                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal2)
                    Case SNMP_DataType.TimeTick
                        Dim setVal3 As New Org.Snmp.Snmp_pp.TimeTicks(CLng(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal3)
                    Case SNMP_DataType.IP
                        Dim bIP(3) As Byte
                        Dim parts() As String = Split(CStr(SD.Value), ".")


                        bIP(0) = CByte(parts(0))
                        bIP(1) = CByte(parts(1))
                        bIP(2) = CByte(parts(2))
                        bIP(3) = CByte(parts(3))

                        Dim setVal5 As New Org.Snmp.Snmp_pp.OctetStr(bIP)
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal5)
                    ' Counter32, Counter64 and Gauge32 values are converted with CInt. A value
                    ' outside the Int32 range throws, and the Catch reports the request as failed.
                    Case SNMP_DataType.COUNT32
                        Dim setVal5 As New Org.Snmp.Snmp_pp.Counter32(CInt(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal5)
                    Case SNMP_DataType.COUNT64
                        Dim setVal5 As New Org.Snmp.Snmp_pp.Counter64(CInt(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal5)
                    Case SNMP_DataType.Gauge
                        Dim setVal5 As New Org.Snmp.Snmp_pp.Gauge32(CInt(SD.Value))
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal5)

                    Case SNMP_DataType.Address
                        Dim setVal4 As New Org.Snmp.Snmp_pp.IpAddress(SD.Value.ToString)
                        vb(counter) = New Org.Snmp.Snmp_pp.Vb(oid1, setVal4)
                    Case Else

                End Select

                counter = counter + 1
            Next

            If Not IsNothing(vb) Then
                Dim pdu As Org.Snmp.Snmp_pp.Pdu = New Org.Snmp.Snmp_pp.Pdu(Org.Snmp.Snmp_pp.PduType.Get, vb)

                Dim result As Org.Snmp.Snmp_pp.Pdu = snmp.Invoke(pdu, cTarget)

                Dim vb1 As Org.Snmp.Snmp_pp.Vb() = Nothing
                ' result.Vbs is taken only when the response holds at least one binding. Otherwise
                ' vb1 stays Nothing, but Status is still set True below.
                If result.Count > 0 Then

                    vb1 = result.Vbs

                    For i As Integer = 0 To result.Count - 1

                        Dim vb2 As Org.Snmp.Snmp_pp.Vb = result(i)

                    Next

                End If




                output.Status = True
                output.StatusText = "SNMP GetArray succesfull"
                ' Value carries the raw Vb array, so callers must cast it back or pass it to
                ' SNMPValToWalkData, as SNMPGetArrayToWalkData does.
                output.Value = vb1
            Else
                output.Status = False
                output.StatusText = "SNMP GetArray Failed"
            End If

            Return output


        Catch ex As Exception
            output.Status = False
            output.StatusText = ex.Message
            Return output
        Finally
            If IsNothing(snmp) = False Then
                snmp.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Runs SNMPGetArray and converts its bindings into SNMP_Walk_Data rows. A failed get returns
    ''' an empty list rather than Nothing. A successful get with no bindings passes Nothing to
    ''' SNMPValToWalkData, which then returns Nothing.
    ''' </summary>
    Public Function SNMPGetArrayToWalkData(ipaddress As String, writecommunity As String, version As Integer, snmpValues As ArrayList, Optional timeout As Integer = 3000, Optional retry As Integer = 3) As List(Of SNMP_Walk_Data)
        Dim output As New List(Of SNMP_Walk_Data)

        Try

            Dim GetData As SNMP_Data = SNMPGetArray(ipaddress, writecommunity, version, snmpValues, timeout, retry)

            If GetData.Status Then

                output = SNMPValToWalkData(GetData.Value)
            End If

            Return output

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Calls SNMPGetNextArray without timeout and retry, so those two parameters are unused here.
    ''' Each element of the returned ArrayList is treated as a Vb array and flattened into one list,
    ''' in order.
    ''' </summary>
    Public Function SNMPGetNextArrayToWalkData(ipaddress As String, writecommunity As String, version As Integer, snmpValues As ArrayList, Optional timeout As Integer = 3000, Optional retry As Integer = 3) As List(Of SNMP_Walk_Data)
        Dim output As New List(Of SNMP_Walk_Data)

        Try

            Dim GetData As ArrayList = SNMPGetNextArray(ipaddress, writecommunity, version, snmpValues)

            For Each data As Org.Snmp.Snmp_pp.Vb() In GetData
                output.AddRange(SNMPValToWalkData(data))
            Next

            Return output

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Converts response bindings into SNMP_Walk_Data rows: one row per Vb, in input order. The
    ''' value is rendered as text, and the SMI syntax name is kept as the data type. If Data is
    ''' Nothing, or an error occurs outside the inner Try blocks, the whole result is Nothing rather
    ''' than a partial list.
    ''' </summary>
    Public Function SNMPValToWalkData(Data() As Org.Snmp.Snmp_pp.Vb) As List(Of SNMP_Walk_Data)
        Dim output As New List(Of SNMP_Walk_Data)
        Try

            For i As Integer = 0 To Data.Length - 1
                Dim VR As Org.Snmp.Snmp_pp.Vb = Data(i)
                Dim value As Org.Snmp.Snmp_pp.SnmpSyntax = VR.Value
                Dim valRes As Object = Nothing
                Dim valRaw As Byte() = Nothing

                ' Each syntax casts to its library class. A failed cast is swallowed and leaves
                ' valRes Nothing for that row, so one bad binding does not drop the others.
                Select Case value.SmiSyntax
                    Case Org.Snmp.Snmp_pp.SmiSyntax.UNSIGNED32
                        Try
                            Dim data1 As Org.Snmp.Snmp_pp.Counter32 = CType(value, Org.Snmp.Snmp_pp.Counter32)
                            valRes = CLng(valRes)
                            ' ValueAsInt64 is read into a Long, so an unsigned 32-bit count such
                            ' as 4294967295 keeps its full value.
                            valRes = data1.ValueAsInt64

                        Catch ex As Exception

                        End Try
                    Case Org.Snmp.Snmp_pp.SmiSyntax.COUNTER64
                        Try
                            Dim data1 As Org.Snmp.Snmp_pp.Counter64 = CType(value, Org.Snmp.Snmp_pp.Counter64)
                            valRes = CLng(valRes)
                            valRes = data1.ValueAsInt64

                        Catch ex As Exception

                        End Try
                    Case Org.Snmp.Snmp_pp.SmiSyntax.Gauge32
                        Try
                            Dim data1 As Org.Snmp.Snmp_pp.Gauge32 = CType(value, Org.Snmp.Snmp_pp.Gauge32)
                            valRes = CLng(valRes)
                            valRes = data1.ValueAsInt64

                        Catch ex As Exception

                        End Try
                    Case Org.Snmp.Snmp_pp.SmiSyntax.INTEGER
                        Try
                            Dim data1 As Org.Snmp.Snmp_pp.SnmpInt32 = CType(value, Org.Snmp.Snmp_pp.SnmpInt32)
                            valRes = CLng(valRes)
                            ' INTEGER reads the Int32 Value directly; for example, -5 becomes "-5"
                            ' after the conversion below.
                            valRes = data1.Value

                        Catch ex As Exception

                        End Try
                    Case Org.Snmp.Snmp_pp.SmiSyntax.IpAddress
                        Try
                            Dim data1 As Org.Snmp.Snmp_pp.IpAddress = CType(value, Org.Snmp.Snmp_pp.IpAddress)
                            valRes = CStr(valRes)
                            valRes = data1.ToString


                        Catch ex As Exception

                        End Try
                    Case Org.Snmp.Snmp_pp.SmiSyntax.OCTET_STR
                        Try
                            Dim data1 As Org.Snmp.Snmp_pp.OctetStr = CType(value, Org.Snmp.Snmp_pp.OctetStr)

                            If VR.Oid.ToString.StartsWith("1.3.6.1.4.1.9.9.42.1.2.2") Then

                            End If


                            ' For octet strings, valRes holds the library's text rendering and
                            ' valRaw keeps the original bytes. Binary content such as MAC
                            ' addresses can therefore be decoded from Raw.
                            valRes = data1.ToString

                            valRaw = data1.Bytes
                        Catch
                        End Try

                    Case Org.Snmp.Snmp_pp.SmiSyntax.TimeTicks
                        Try
                            Dim data1 As Org.Snmp.Snmp_pp.TimeTicks = CType(value, Org.Snmp.Snmp_pp.TimeTicks)
                            valRes = CLng(valRes)
                            ' TimeTicks are kept as the raw tick count (hundredths of a second in
                            ' SNMP), not formatted as a duration. For example, 360000 stays
                            ' "360000".
                            valRes = data1.ValueAsInt64

                        Catch ex As Exception

                        End Try

                    Case Org.Snmp.Snmp_pp.SmiSyntax.OID
                        Try

                            valRes = CType(value, Org.Snmp.Snmp_pp.Oid).ToString

                        Catch ex As Exception

                        End Try

                End Select
                ' Every value is stored as text, so callers parse numbers back. A syntax with no
                ' case here, such as null or noSuchObject, leaves valRes Nothing.
                valRes = CStr(valRes)
                Dim temp As New SNMP_Walk_Data
                temp.OID = VR.Oid.ToString
                ' DataType is the enum member's name, for example "Gauge32" or "OCTET_STR", not
                ' the SNMP_DataType used for requests.
                temp.DataType = value.SmiSyntax.ToString
                temp.Value = valRes
                ' Raw is filled only for OCTET_STR bindings and is Nothing for every other syntax.
                temp.Raw = valRaw
                output.Add(temp)


            Next

            Return output
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds six scalar OIDs, all typed String with a Nothing value, so each one is sent as an
    ''' empty OctetStr placeholder. The result of SNMPGetArray is discarded, and any exception is
    ''' swallowed.
    ''' </summary>
    Public Sub testGetArray()
        Try
            Dim snmpValues As New ArrayList
            Dim data As SNMP_Data_Value

            data = New SNMP_Data_Value("1.3.6.1.2.1.1.1.0", FGGeneral.SNMP_DataType.String, Nothing)
            snmpValues.Add(data)
            data = New SNMP_Data_Value("1.3.6.1.2.1.1.2.0", FGGeneral.SNMP_DataType.String, Nothing)
            snmpValues.Add(data)
            data = New SNMP_Data_Value("1.3.6.1.2.1.1.3.0", FGGeneral.SNMP_DataType.String, Nothing)
            snmpValues.Add(data)
            data = New SNMP_Data_Value("1.3.6.1.2.1.1.4.0", FGGeneral.SNMP_DataType.String, Nothing)
            snmpValues.Add(data)
            data = New SNMP_Data_Value("1.3.6.1.2.1.1.5.0", FGGeneral.SNMP_DataType.String, Nothing)
            snmpValues.Add(data)
            data = New SNMP_Data_Value("1.3.6.1.2.1.1.6.0", FGGeneral.SNMP_DataType.String, Nothing)
            snmpValues.Add(data)
            SNMPGetArray("10.1.101.201", "public", 1, snmpValues, 3000, 3)
        Catch
        End Try
    End Sub
End Class
