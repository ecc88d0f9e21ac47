' Reads MAC-prefix-to-vendor tables from XML files on disk. LoadMacLookupList walks the file node
' by node with XmlTextReader and makes one MacAddressLookup from each VendorMapping element's
' mac_prefix and vendor_name attributes. For that list, a missing file gives an empty list, while
' a read error shows a message box and gives Nothing. LoadMacVendors deserializes the whole file
' as a List(Of MACVendors) and gives Nothing, with no message, for a missing file or any error.
' Neither function keeps state between calls.
Imports FGGeneral
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Module mdMacLookup

    Public Function LoadMacLookupList(ByVal Path As String) As List(Of MacAddressLookup)
        Dim mReader As XmlTextReader = Nothing
        Dim mlstMacAddresses As New List(Of MacAddressLookup)

        Try
            If (System.IO.File.Exists(Path)) Then
                mReader = New XmlTextReader(Path)
                ' With no resolver, external resources that the file refers to are not fetched
                ' while it is read.
                mReader.XmlResolver = Nothing
                Do While (mReader.Read)

                    Select Case (mReader.NodeType)
                        Case XmlNodeType.Element
                            ' Only VendorMapping elements that have attributes produce an entry.
                            ' Other attributes are skipped, and a missing mac_prefix or
                            ' vendor_name leaves that property unset.
                            If (mReader.Name = "VendorMapping") Then
                                If (mReader.HasAttributes) Then
                                    Dim tmpMacMap As New MacAddressLookup
                                    Do While (mReader.MoveToNextAttribute)
                                        Select Case (mReader.Name)
                                            Case "mac_prefix"
                                                tmpMacMap.MacPrefix = mReader.Value.ToString
                                            Case "vendor_name"
                                                tmpMacMap.Vendor = mReader.Value.ToString
                                        End Select
                                    Loop
                                    mlstMacAddresses.Add(tmpMacMap)
                                End If

                            End If
                        ' Entity and CDATA nodes are matched but take no action.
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
            ' Runs on both the success and the error path. The reader is still Nothing when the
            ' file does not exist.
            If (mReader IsNot Nothing) Then
                mReader.Close()
            End If
        End Try

    End Function

    Public Function LoadMacVendors(ByVal Path As String) As List(Of MACVendors)
        Dim X As XmlSerializer
        X = New XmlSerializer(GetType(List(Of MACVendors)))

        Try
            If (System.IO.File.Exists(Path)) Then
                ' Read access needs only read permission on the file; FileShare.ReadWrite lets it
                ' open while another process has it open.
                Using mFileReader As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    ' Deserialize returns Object, which is converted to the list type on return. A
                    ' file whose root does not match that type throws, so the Catch returns
                    ' Nothing. The Using block closes the stream even on this early Return.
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
