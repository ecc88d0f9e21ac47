' Builds the reports about wireless users: HTML strings for an e-mail body (a user overview or an
' error message) and a PDF file with one access card per user. The HTML builders share one layout:
' CreateReportHeader opens html and body, a content function opens a center block and nested
' tables, and CreateReportFooter closes center, body and html, so the three must be joined in that
' order. User rows come from the module-level Users collection, and labels, SSID and network key
' come from Conf. Each function catches its own exceptions, writes them to the console and returns
' an empty string or Nothing, so callers get a blank result instead of an exception.
Imports System
Imports System.IO
Imports System.Net.Mail
Imports FGGeneral
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Module Mailrapport

    'Function to handle Report
#Region "Function to handle Report"


    ''' <summary>
    ''' Joins header, user table and footer into one HTML page. If a part fails it comes back as
    ''' Nothing, which the &amp; operator treats as an empty string, so the page is still returned
    ''' with that part left out.
    ''' </summary>
    Function CreateWirelessBrugeroversigt() As String
        Try
            ' The user list passed in is Module1.Users, the same collection CreateTableData reads
            ' from.
            Return CreateReportHeader() & CreateTableData(Module1.Users) & CreateReportFooter()
        Catch ex As Exception
            Console.WriteLine("Error in CreateWirelessBrugerOversigt " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Produces the dated PDF of user cards and returns its full path, or an empty string if
    ''' anything fails.
    ''' </summary>
    Function CreateWirelessBrugerTabeller() As String
        Try
            ' Day and month are not zero-padded, so day 5 of month 3 gives a name ending in "5-3-"
            ' plus the four-digit year and ".pdf", placed in AgentPath.
            Dim Willpath As String = AgentPath & "\" & Conf.usertablefilename & " " & DateTime.Now.Day & "-" & DateTime.Now.Month & "-" & DateTime.Now.Year & ".pdf"
            ' The old file of the same day is removed first because CreatePDFUserTables opens the
            ' stream with FileMode.OpenOrCreate, which does not truncate; a shorter new PDF would
            ' otherwise keep trailing bytes of the old one.
            If File.Exists(Willpath) Then
                File.Delete(Willpath)
            End If
            ' Passes on whatever CreatePDFUserTables returns: the path on success, an empty string
            ' on failure.
            Return CreatePDFUserTables(Users, Willpath)
        Catch ex As Exception
            Console.WriteLine("Error in CreateWirelessBrugerTabeller " & ex.Message)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Wraps an error text in the same header and footer as the overview, giving a complete HTML
    ''' page for an error mail.
    ''' </summary>
    Function CreateFejlBesked(ByVal Message As String) As String
        Try
            Return CreateReportHeader() & CreateMessage(Message) & CreateReportFooter()
        Catch ex As Exception
            Console.WriteLine("Error in CreateFejlbesked " & ex.Message)
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Lays out the message as a 550-pixel outer table whose black background, seen through
    ''' cellspacing 2, acts as a border; a title row holds the heading and a gray cell holds an
    ''' inner one-column table with a "Fejlbesked" header and the message.
    ''' </summary>
    Function CreateMessage(ByVal Message As String) As String
        Try
            Dim MessageBody As String = ""
            Dim DateTimecolor As String = "#000000"
            Dim Chartcolor As String
            Dim MainTableColor As String = "#e0e0e0"
            Dim ServertableBackgroundcolor As String = "#000000"
            Dim ChartHeadcolor As String = "#a0a0a0"
            Dim Rowcolor1 As String = "#c0c0c0"
            Dim ServerInfoColor As String = "#000000"
            Chartcolor = "#A0A0A0"
            MessageBody &= "<center>"
            MessageBody &= "<TABLE width=550 border=0   bgcolor=" & DateTimecolor & " cellpadding=5 cellspacing=2> "
            MessageBody &= "<TR>"
            ' The heading ends with Conf.UsernameTag and today's date in the current culture's
            ' short date format.
            MessageBody &= "<TD bgcolor=" & Chartcolor & "><B><FONT FACE=Helvetica, SIZE =2 verdana>Fejl ved Wireles bruger Oprettelse " & Conf.UsernameTag & " " & DateTime.Now.ToShortDateString & "</B></TD>"
            MessageBody &= "</TR>"
            MessageBody &= "<TR>"
            MessageBody &= "<TD bgcolor=" & MainTableColor & ">"

            MessageBody &= "<table width=100% border=0 cellspacing=1 cellpadding=5>"
            '/////////////////////////////Fejlbesked//////////////////////////
            MessageBody &= "<TR>"
            MessageBody &= "<TD>"

            MessageBody &= "<table width=100% border=0  bgcolor=" & ServertableBackgroundcolor & " cellspacing=1 cellpadding=5>"
            MessageBody &= "<tr>"
            MessageBody &= "<td width=20% bgcolor=" & ChartHeadcolor & "><FONT FACE=Helvetica, SIZE =1 verdana>Fejlbesked</FONT></td>"
            MessageBody &= "</tr>"

            MessageBody &= "<tr>"
            MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
            ' The message is appended exactly as given, so any markup in it becomes part of the
            ' page.
            MessageBody &= Message
            MessageBody &= "</FONT></td>"
            MessageBody &= "</tr>"
            MessageBody &= "</table>"
            MessageBody &= "</TD>"
            MessageBody &= "</TR>"
            MessageBody &= "</TABLE>"
            MessageBody &= "</table>"

            Return MessageBody
        Catch ex As Exception
            ' No Return follows the catch, so after logging the function ends and VB yields
            ' Nothing, which the & in CreateFejlBesked turns into an empty part.
            Console.WriteLine("Error in CreateMessage " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the opening html, head with title, and body tag with a white background; the color
    ''' is wrapped in Chr(34) so the attribute is quoted.
    ''' </summary>
    Function CreateReportHeader() As String
        Try
            Dim ChartHeadcolor As String
            Dim Reportfont As String = ""


            ChartHeadcolor = "#FFFFFF"
            Dim HeaderText As String = ""
            HeaderText &= "" & Reportfont
            HeaderText &= "<html>"
            HeaderText &= "<head>"
            HeaderText &= "<title>Wireless Bruger administration</title>"
            HeaderText &= "</head>"
            HeaderText &= "<body bgcolor=" & Chr(34) & ChartHeadcolor & Chr(34) & ">"
            Return HeaderText
        Catch ex As Exception
            Console.WriteLine("Error in CreateReportHeader " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Closes the center block that the content functions open, then body and html, so it must be
    ''' appended last.
    ''' </summary>
    Function CreateReportFooter() As String
        Try
            Dim HeaderText As String = ""
            HeaderText &= ""

            HeaderText &= "</center>"
            HeaderText &= "</body>"
            HeaderText &= "</html>"
            Return HeaderText
        Catch ex As Exception
            Console.WriteLine("Error in CreateReportFooter " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the overview table with four columns: user name, password, ID card and name/position.
    ''' Rows are read from the module-level Users, one row per WirelessUser, and the last two
    ''' columns are filled with a single space so they show blank.
    ''' </summary>
    Function CreateTableData(ByVal rpdata As ArrayList, Optional ByVal WithPicture As Boolean = True, Optional ByVal Picturename As String = "") As String


        Dim MessageBody As String = ""
        Dim TableCount As Integer = 1
        Dim CurCount As Integer = 0
        Dim DateTimecolor As String = "#000000"
        Dim Chartcolor As String
        Dim MainTableColor As String = "#e0e0e0"
        Dim ServertableBackgroundcolor As String = "#000000"
        Dim ChartHeadcolor As String = "#a0a0a0"
        Dim Rowcolor1 As String = "#c0c0c0"
        Dim Rowcolor2 As String = "#d0d0d0"
        Dim ServerInfoColor As String = "#000000"
        Chartcolor = "#A0A0A0"
        ' RowCount is not assigned, so VB starts it at 0; it drives the alternating row colors.
        Dim RowCount As Integer
        Try
            TableCount = 1
            MessageBody &= "<center>"
            ' TableCount is set to 1 just above, so this loop body runs exactly once and produces
            ' one table.
            For CurCount = 0 To TableCount - 1
                MessageBody &= "<TABLE width=550 border=0   bgcolor=" & DateTimecolor & " cellpadding=5 cellspacing=2> "

                MessageBody &= "<TR>"
                MessageBody &= "<TD bgcolor=" & Chartcolor & "><B><FONT FACE=Helvetica, SIZE =2 verdana>Wireles bruger oversigt " & Conf.UsernameTag & " " & DateTime.Now.ToShortDateString & "</B></TD>"
                MessageBody &= "</TR>"
                MessageBody &= "<TR>"
                MessageBody &= "<TD bgcolor=" & MainTableColor & ">"

                MessageBody &= "<table width=100% border=0 cellspacing=1 cellpadding=5>"
                '/////////////////////////////////Server Infoheader//////////////////////////////////////////
                MessageBody &= "<TR>"
                MessageBody &= "<TD>"


                MessageBody &= "<table width=100% border=0  bgcolor=" & ServertableBackgroundcolor & " cellspacing=1 cellpadding=5>"

                MessageBody &= "<tr>"
                MessageBody &= "<td width=20% bgcolor=" & ChartHeadcolor & "><FONT FACE=Helvetica, SIZE =1 verdana>Wireless bruger</FONT></td>"
                MessageBody &= "<td width=20% bgcolor=" & ChartHeadcolor & "><FONT FACE=Helvetica, SIZE =1 verdana>Password</FONT></td>"
                MessageBody &= "<td width=30% bgcolor=" & ChartHeadcolor & "><FONT FACE=Helvetica, SIZE =1 verdana>ID Kort</FONT></td>"
                MessageBody &= "<td width=30% bgcolor=" & ChartHeadcolor & "><FONT FACE=Helvetica, SIZE =1 verdana>Navn/Stilling</FONT></td>"
                MessageBody &= "</tr>"

                Dim sui As WirelessUser
                For Each sui In Users
                    'insert into usertable
                    MessageBody &= "<tr>"

                    ' Even RowCount gets Rowcolor1 and odd gets Rowcolor2: the first user (0) is
                    ' drawn in the darker gray, the second (1) in the lighter one, and so on.
                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    End If
                    MessageBody &= sui.UserName
                    MessageBody &= "</FONT></td>"

                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    End If
                    MessageBody &= sui.Password
                    MessageBody &= "</FONT></td>"

                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    End If
                    MessageBody &= " "
                    MessageBody &= "</FONT></td>"

                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =1 verdana color=" & ServerInfoColor & ">"
                    End If
                    MessageBody &= " "
                    MessageBody &= "</FONT></td>"

                    MessageBody &= "</tr>"
                    ' Counted after the whole row, so all four cells of a row share one color.
                    RowCount += 1
                Next
                MessageBody &= "</table>"
                MessageBody &= "</TD>"
                MessageBody &= "</TR>"
                MessageBody &= "</TABLE>"
                MessageBody &= "</table>"
                ' The separating line break is added only when more than one table is built, which
                ' never happens with TableCount at 1.
                If TableCount > 1 Then
                    MessageBody &= "<br>"
                End If
            Next
            Return MessageBody

        Catch ex As Exception
            Console.WriteLine("Error in CreateTableData " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one separate card per user in HTML: a title row, then rows for the SSID, user name,
    ''' password and validity period, each card followed by two line breaks.
    ''' </summary>
    Function CreateWirelessUserTables(ByVal rpdata As ArrayList, Optional ByVal WithPicture As Boolean = True, Optional ByVal Picturename As String = "") As String
        Dim MessageBody As String = ""
        Dim TableCount As Integer = 1
        Dim CurCount As Integer = 0
        Dim DateTimecolor As String = "#000000"
        Dim Chartcolor As String
        Dim MainTableColor As String = "#e0e0e0"
        Dim ServertableBackgroundcolor As String = "#000000"
        Dim Rowcolor1 As String = "#c0c0c0"
        Dim Rowcolor2 As String = "#d0d0d0"
        Dim ServerInfoColor As String = "#000000"
        Chartcolor = "#A0A0A0"
        Dim RowCount As Integer
        Try
            TableCount = 1
            MessageBody &= "<center>"
            For CurCount = 0 To TableCount - 1
                Dim sui As WirelessUser
                ' Iterates the module-level Users; each pass emits a complete outer table, so the
                ' number of cards equals the number of users.
                For Each sui In Users

                    MessageBody &= "<TABLE width=550 border=0   bgcolor=" & DateTimecolor & " cellpadding=5 cellspacing=2> "
                    MessageBody &= "<TR>"
                    MessageBody &= "<TD bgcolor=" & Chartcolor & "><B><FONT FACE=Helvetica, SIZE =2 verdana>Trådløs internet adgang</B></FONT></TD>"
                    MessageBody &= "</TR>"
                    MessageBody &= "<TR>"
                    MessageBody &= "<TD bgcolor=" & MainTableColor & ">"

                    MessageBody &= "<table width=100% border=0 cellspacing=1 cellpadding=5>"
                    MessageBody &= "<TR>"
                    MessageBody &= "<TD>"


                    MessageBody &= "<table width=100% border=0  bgcolor=" & ServertableBackgroundcolor & " cellspacing=1 cellpadding=5>"


                    MessageBody &= "<tr>"
                    ' RowCount changes only once per user, so all rows of one card share a color
                    ' and consecutive cards alternate between Rowcolor1 and Rowcolor2.
                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    End If

                    MessageBody &= "Trådløst ID/SSID: " & Conf.SSID
                    MessageBody &= "</FONT></td>"
                    MessageBody &= "</tr>"


                    MessageBody &= "<tr>"
                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    End If

                    MessageBody &= "Username: <B>" & sui.UserName & "</B>"
                    MessageBody &= "</FONT></td>"
                    MessageBody &= "</tr>"


                    MessageBody &= "<tr>"
                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    End If

                    MessageBody &= "Password: <B>" & sui.Password & "</B>"
                    MessageBody &= "</FONT></td>"
                    MessageBody &= "</tr>"

                    MessageBody &= "<tr>"
                    If RowCount Mod 2 = 0 Then
                        MessageBody &= "<td bgcolor=" & Rowcolor1 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    Else
                        MessageBody &= "<td bgcolor=" & Rowcolor2 & "><FONT FACE=Helvetica, SIZE =2 verdana color=" & ServerInfoColor & ">"
                    End If
                    ' SessionTime times 10 is added as milliseconds, so SessionTime is treated as
                    ' hundredths of a second: a SessionTime of 360000 gives 3,600,000 ms, an end
                    ' time one hour after StartTime.
                    Dim Endtime As DateTime = sui.StartTime.AddMilliseconds(sui.SessionTime * 10)


                    ' Both times are turned into text with the current culture's default DateTime
                    ' format.
                    MessageBody &= "Expire : Fra " & sui.StartTime & " til " & Endtime
                    MessageBody &= "</FONT></td>"
                    MessageBody &= "</tr>"



                    RowCount += 1


                    MessageBody &= "</table>"
                    MessageBody &= "</TD>"
                    MessageBody &= "</TR>"
                    MessageBody &= "</TABLE>"
                    MessageBody &= "</table>"
                    MessageBody &= "<br>"
                    MessageBody &= "<br>"
                Next

                If TableCount > 1 Then
                    MessageBody &= "<br>"
                End If
            Next
            Return MessageBody

        Catch ex As Exception
            Console.WriteLine("Error in CreateTableData " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one bordered single-column table per user into a new PDF at Filename with iTextSharp
    ''' and returns Filename on success or an empty string on failure. The stream is declared
    ''' outside the Try so the catch can close it.
    ''' </summary>
    Function CreatePDFUserTables(ByVal Userdata As ArrayList, ByVal Filename As String) As String
        Dim PdfStream As System.IO.FileStream = Nothing
        Try
            Dim Doc As New Document()
            ' OpenOrCreate keeps existing content, which is why CreateWirelessBrugerTabeller
            ' deletes an old file of the same name before calling this.
            PdfStream = New System.IO.FileStream(Filename, FileMode.OpenOrCreate)
            ' Attaching the writer must happen before Doc.Open, otherwise the content added to the
            ' document would not be written to the stream.
            PdfWriter.GetInstance(Doc, PdfStream)
            Doc.Open()
            Doc.Add(New Paragraph(""))

            Dim sui As WirelessUser
            For Each sui In Userdata
                ' A one-column table, so each added cell becomes its own row: header, SSID, user
                ' name, password, optional network key and time span.
                Dim DetailTable As New Table(1)
                ' These table-level settings ask iTextSharp to keep each table and its cells from
                ' being split across a page break where possible.
                DetailTable.TableFitsPage = True
                DetailTable.CellsFitPage = True
                DetailTable.BorderWidth = 1
                DetailTable.Padding = 2
                DetailTable.Spacing = 2

                ' The bold header cell shows Conf.HeaderLabel and is marked as a header cell of
                ' the table.
                Dim catheader As New Cell(New Chunk(Conf.HeaderLabel, FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.BOLD, Color.BLACK)))
                catheader.Header = True
                catheader.BorderWidth = 1

                DetailTable.AddCell(catheader)

                'Ssid
                Dim NwssidCell As New Cell(New Chunk(Conf.SSIDLabel & " : " & Conf.SSID, FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.NORMAL, Color.BLACK)))
                DetailTable.AddCell(NwssidCell)

                'Username
                Dim UsernameCell As New Cell
                ' Two chunks in one phrase let the label be normal weight and the user name bold
                ' within the same cell; the password cell below uses the same pattern.
                Dim caption As New Phrase
                Dim cap As New Chunk(Conf.UsernameLabel & " : ", FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.NORMAL, Color.BLACK))
                Dim cont As New Chunk(sui.UserName, FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.BOLD, Color.BLACK))
                caption.Add(cap)
                caption.Add(cont)
                UsernameCell.Add(caption)
                DetailTable.AddCell(UsernameCell)

                'PasswordCell
                Dim PasswordCell As New Cell
                Dim caption1 As New Phrase
                Dim cap1 As New Chunk(Conf.PasswordLabel & " : ", FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.NORMAL, Color.BLACK))
                Dim cont2 As New Chunk(sui.Password, FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.BOLD, Color.BLACK))
                caption1.Add(cap1)
                caption1.Add(cont2)
                PasswordCell.Add(caption1)
                DetailTable.AddCell(PasswordCell)

                'NetworkSecurityKey
                If Not String.IsNullOrEmpty(Conf.NetworkSecurityKey) Then
                    Dim AdgangskodeCell As New Cell
                    Dim caption3 As New Phrase
                    Dim cap3 As New Chunk(Conf.NetworkSecurityKeyLabel & " : ", FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.NORMAL, Color.BLACK))
                    Dim cont3 As New Chunk(Conf.NetworkSecurityKey, FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.BOLD, Color.BLACK))
                    caption3.Add(cap3)
                    caption3.Add(cont3)
                    AdgangskodeCell.Add(caption3)
                    DetailTable.AddCell(AdgangskodeCell)

                End If

                'Tidsrum 
                Dim TidsrumCell As New Cell
                Dim caption2 As New Phrase

                ' Same end-time rule as the HTML cards: StartTime plus SessionTime × 10
                ' milliseconds, shown as "start -> end".
                Dim Endtime As DateTime = sui.StartTime.AddMilliseconds(sui.SessionTime * 10)
                Dim Tekst As String = Conf.TimeSpanLabel & " : " & sui.StartTime & " -> " & Endtime
                Dim cap2 As New Chunk(Tekst, FontFactory.GetFont("Helvetica", 10, iTextSharp.text.Font.NORMAL, Color.BLACK))
                caption2.Add(cap2)
                TidsrumCell.Add(caption2)
                DetailTable.AddCell(TidsrumCell)
                Doc.Add(DetailTable)

                ' An empty phrase is added after each table to separate one card from the next.
                Dim para As New Phrase("")
                Doc.Add(para)
            Next
            ' Closing the document finishes the PDF and, through the attached writer, closes the
            ' file stream; only after this is the file complete.
            Doc.Close()
            Return Filename

        Catch ex As Exception
            Console.WriteLine("Error in CreatePDFUserTables " & ex.Message)
            ' Doc.Close was not reached on this path, so the stream is closed here to release the
            ' file handle.
            If PdfStream IsNot Nothing Then
                PdfStream.Close()
            End If
            Return ""
        End Try
    End Function


#End Region

End Module
