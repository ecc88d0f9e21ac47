''' <summary>
''' A dialog for adding or editing one SNMP community credential. It holds a community name in
''' TextBox1 and a version in ComboBox1, where positions 0, 1 and 2 stand for version codes 1, 2 and
''' 12. When the caller passes an existing entry to EditSNMPCredentials, OK writes the new values
''' back into that same object and raises EditSNMPCred. Otherwise OK builds a new SNMPCommunity and
''' raises AddSNMPCred. In either case an empty name shows a warning and keeps the dialog open.
''' </summary>
Public Class frmSNMPCred
    Dim Edit As Boolean
    ''' <summary>
    ''' Holds the object handed to EditSNMPCredentials, so the edit path changes that object itself
    ''' rather than a new one.
    ''' </summary>
    Dim EditCredentials As SNMPCommunity
    Public Event AddSNMPCred(ByVal Cred As SNMPCommunity)
    Public Event EditSNMPCred(ByVal Cred As SNMPCommunity)

    Public Sub EditSNMPCredentials(ByVal Cred As SNMPCommunity)
        ' Any exception here is discarded, so the dialog stays open with whatever fields were set
        ' before it.
        Try
            ' With an entry to edit, OK takes the edit path and updates EditCredentials instead of
            ' building a new entry.
            Edit = Not IsNothing(Cred)
            If Not (IsNothing(Cred)) Then
                ' Maps a version code to a combo position, for example 12 to position 2; any other
                ' code leaves the current selection as it is.
                Select Case Cred.SNMPVersion
                    Case 1
                        ComboBox1.SelectedIndex = 0
                    Case 2
                        ComboBox1.SelectedIndex = 1
                    Case 12
                        ComboBox1.SelectedIndex = 2
                End Select
            End If
            TextBox1.Text = Cred.CommunityName
            EditCredentials = Cred
            TextBox1.Focus()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        If Edit = False Then
            If TextBox1.Text.Length > 0 Then
                Dim tmpCred As New SNMPCommunity
                tmpCred.CommunityName = TextBox1.Text

                ' The reverse of the mapping in EditSNMPCredentials: position 1 gives version 2.
                ' With no matching position, SNMPVersion keeps whatever value the new object
                ' starts with.
                Select Case ComboBox1.SelectedIndex
                    Case 0
                        tmpCred.SNMPVersion = 1
                    Case 1
                        tmpCred.SNMPVersion = 2
                    Case 2
                        tmpCred.SNMPVersion = 12
                End Select
                RaiseEvent AddSNMPCred(tmpCred)
                Me.Close()
            Else
                MsgBox("Please supply a community name ", MsgBoxStyle.Exclamation, "SNMP Credential Error")
            End If
        Else
            If TextBox1.Text.Length > 0 Then
                EditCredentials.CommunityName = TextBox1.Text

                Select Case ComboBox1.SelectedIndex
                    Case 0
                        EditCredentials.SNMPVersion = 1
                    Case 1
                        EditCredentials.SNMPVersion = 2
                    Case 2
                        EditCredentials.SNMPVersion = 12
                End Select

                RaiseEvent EditSNMPCred(EditCredentials)
                Me.Close()
            Else
                MsgBox("Please supply a community name ", MsgBoxStyle.Exclamation, "SNMP Credential Error")
            End If
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmSNMPCred_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Starts on position 0, which OK turns into version code 1.
            ComboBox1.SelectedIndex = 0
            TextBox1.Focus()
        Catch ex As Exception

        End Try

    End Sub

End Class
