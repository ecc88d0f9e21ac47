Imports FGGeneral
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Module mdMacLookup

    ''' <summary>
    ''' Reads every VendorMapping element's mac_prefix and vendor_name into a list in file order,
    ''' keeping duplicates. A missing file gives an empty list; a read error shows a message and
    ''' returns Nothing.
    ''' </summary>
    Public Function LoadMacLookupList(ByVal Path As String) As List(Of MacAddressLookup)
        Dim mWriter As XmlTextReader = Nothing
        Dim mlstMacAddresses As New List(Of MacAddressLookup)

        Try
            If (System.IO.File.Exists(Path)) Then
                mWriter = New XmlTextReader(Path)
                ' No resolver, so external DTDs or entities named in the file are not fetched.
                mWriter.XmlResolver = Nothing
                Do While (mWriter.Read)

                    Select Case (mWriter.NodeType)
                        Case XmlNodeType.Element
                            If (mWriter.Name = "VendorMapping") Then
                                If (mWriter.HasAttributes) Then
                                    ' A missing attribute leaves that field at its initial value;
                                    ' other attributes are ignored.
                                    Dim tmpMacMap As New MacAddressLookup
                                    Do While (mWriter.MoveToNextAttribute)
                                        Select Case (mWriter.Name)
                                            Case "mac_prefix"
                                                tmpMacMap.MacPrefix = mWriter.Value.ToString
                                            Case "vendor_name"
                                                tmpMacMap.Vendor = mWriter.Value.ToString
                                        End Select
                                    Loop
                                    mlstMacAddresses.Add(tmpMacMap)
                                End If

                            End If
                        Case XmlNodeType.Entity
                        Case XmlNodeType.CDATA
                    End Select

                Loop

            Else
            End If
            LoadMacLookupList = mlstMacAddresses
        Catch ex As Exception
            MsgBox("Error in Loading Mac Lookup table", vbCritical, "Mac Lookup Table")
            LoadMacLookupList = Nothing
        Finally
            If (mWriter IsNot Nothing) Then
                mWriter.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing for a missing file and for any open or deserialize failure, with no message.
    ''' </summary>
    Public Function LoadMacVendors(ByVal Path As String) As List(Of MACVendors)
        Dim X As XmlSerializer
        X = New XmlSerializer(GetType(List(Of MACVendors)))

        Try
            If (System.IO.File.Exists(Path)) Then
                ' Read access needs only read permission on the file; FileShare.ReadWrite lets it
                ' open while another process has it open.
                Using mFileReader As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Return X.Deserialize(mFileReader)
                End Using
            Else
                LoadMacVendors = Nothing
            End If
        Catch ex As Exception
            Return Nothing
        Finally
            X = Nothing
        End Try

    End Function

End Module
