' A dialog collects a domain, user name and password for a WMI credential and hands the result
' back through events. It is shown plain to add a credential, or after EditWMICredentials has
' loaded an existing one. Pressing OK then raises AddWMICred with a new object, or EditWMICred
' with the loaded one updated from the text boxes.
Imports FGGeneral


Public Class frmWMICred
    ''' <summary>
    ''' Set only by EditWMICredentials; it decides which branch and event OK uses.
    ''' </summary>
    Private Edit As Boolean

    ''' <summary>
    ''' Holds the credential loaded by EditWMICredentials; OK writes the text boxes into it before
    ''' raising EditWMICred.
    ''' </summary>
    Private EditCredentials As WMICredentials

    Public Event AddWMICred(ByVal Cred As WMICredentials)
    Public Event EditWMICred(ByVal Cred As WMICredentials)

    ''' <summary>
    ''' Any exception while filling the fields is swallowed, which can leave the form partly filled.
    ''' </summary>
    Public Sub EditWMICredentials(ByVal Cred As WMICredentials)
        Try

            Me.Edit = True
            Me.txtDomain.Text = Cred.Domain
            Me.txtUsername.Text = Cred.Username
            Me.txtPassword.Text = Cred.Password

            Me.EditCredentials = Cred

            ' Move focus to the username field
            Me.txtUsername.Focus()

        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmdOk_Click(sender As Object, e As System.EventArgs) Handles cmdOk.Click
        Dim WMICred As WMICredentials

        ' In both branches an empty user name shows a message and keeps the form open, while an
        ' empty password or domain is accepted.
        If Me.Edit = False Then
            ' Create a new wmi credential object

            If Me.txtUsername.Text.Length > 0 Then
                WMICred = New WMICredentials
                WMICred.Username = Me.txtUsername.Text
                WMICred.Password = Me.txtPassword.Text
                WMICred.Domain = Me.txtDomain.Text
                ' Raise the event
                RaiseEvent AddWMICred(WMICred)
                Me.Close()
            Else
                MsgBox("Please supply a User name ", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "WMI Credential Error")
            End If
        Else

            ' Editing Here
            If Me.txtUsername.Text.Length > 0 Then
                ' Update the values
                With Me.EditCredentials
                    .Username = Me.txtUsername.Text
                    .Password = Me.txtPassword.Text
                    .Domain = Me.txtDomain.Text
                    ' Raise the event
                    RaiseEvent EditWMICred(Me.EditCredentials)
                    Me.Close()
                End With

            Else
                MsgBox("Please supply a User name ", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "WMI Credential Error")
            End If

        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub frmWMICred_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtUsername.Focus()
    End Sub
End Class
