' Shows a form for adding or editing a WMI device credential. AddCredential or EditCredential
' picks the mode and shows the form. cmdApply checks the text boxes, then either adds a new
' credential to Credentials or writes the edits back through UpdateDeviceCredential. In both cases
' it raises CredentialAddedSucessfully and closes the form on success.
Option Explicit On
Option Strict On
Imports FGGeneral
Imports RedFishApiStandard
Imports LanroZo

Public Class frmCredentialWMI

    ''' <summary>
    ''' Picks the Apply path: True after AddCredential, otherwise Apply edits SelectedCredential;
    ''' EditCredential never sets it.
    ''' </summary>
    Private CreateCredential As Boolean
    ''' <summary>
    ''' Set by EditCredential; Apply overwrites its fields in place before calling
    ''' UpdateDeviceCredential.
    ''' </summary>
    Private SelectedCredential As DeviceCredential
    ''' <summary>
    ''' Raised after a successful add or update, just before the form closes.
    ''' </summary>
    Public Event CredentialAddedSucessfully()

    Private Sub cmdApply_Click(sender As System.Object, e As System.EventArgs) Handles cmdApply.Click
        Try
            ' Checks run in order: with a non-empty username, an empty password and a domain of
            ' "." fall into the empty branch, skip the stricter check and go on to save.
            If String.IsNullOrEmpty(txtName.Text) Then
                MsgBox("Please submit a Name before applying settings.", MsgBoxStyle.Critical, "WMI Credential")
                Exit Sub
            ElseIf String.IsNullOrEmpty(txtUsername.Text) Or (String.IsNullOrEmpty(txtPassword.Text) And txtDomain.Text = ".") Then

            ElseIf String.IsNullOrEmpty(txtUsername.Text) Or String.IsNullOrEmpty(txtPassword.Text) Or String.IsNullOrEmpty(txtDomain.Text) Then
                MsgBox("Please submit Username, Password and Domain before applying settings.", MsgBoxStyle.Critical, "WMI Credential")
                Exit Sub
            End If

            If CreateCredential Then
                Dim newCredential As New DeviceCredential
                newCredential.CredentialType = DeviceCredentialType.WMI
                ' A fresh GUID string gives each added credential its own ID; edits keep the
                ' existing ID.
                newCredential.ID = Guid.NewGuid().ToString
                newCredential.Name = txtName.Text
                newCredential.Description = txtDescription.Text
                newCredential.Username = txtUsername.Text
                newCredential.Password = txtPassword.Text
                newCredential.Domain = txtDomain.Text

                Credentials.Add(newCredential)
                RaiseEvent CredentialAddedSucessfully()
                Close()
            Else
                SelectedCredential.CredentialType = DeviceCredentialType.WMI
                SelectedCredential.Name = txtName.Text
                SelectedCredential.Description = txtDescription.Text
                SelectedCredential.Username = txtUsername.Text
                SelectedCredential.Password = txtPassword.Text
                SelectedCredential.Domain = txtDomain.Text

                ' If EditCredential was never called, SelectedCredential is Nothing, and the
                ' exception is caught and reported without saving.
                Dim UpdateResult = UpdateDeviceCredential(SelectedCredential)
                ' On a false Status the form stays open, though SelectedCredential already holds
                ' the edited values.
                If Not UpdateResult.Status Then
                    MsgBox("Failed to Update WMI Credential", MsgBoxStyle.Critical, "Update WMI Credential")
                Else
                    RaiseEvent CredentialAddedSucessfully()
                    Close()
                End If
            End If

        Catch ex As System.Exception
            ' An exception from either path is shown with its message and the form stays open.
            MsgBox("Failed to apply WMI Credential: " & ex.Message, MsgBoxStyle.Critical, "WMI Credential")
        Finally
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the form in add mode, with the text boxes as they already are.
    ''' </summary>
    Public Sub AddCredential()
        Try
            CreateCredential = True
            Show()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the text boxes from the credential before showing, so Apply starts from its current
    ''' values.
    ''' </summary>
    Public Sub EditCredential(ByVal Credential As DeviceCredential)
        Try
            SelectedCredential = Credential
            txtName.Text = SelectedCredential.Name
            txtDescription.Text = SelectedCredential.Description
            txtUsername.Text = SelectedCredential.Username
            txtPassword.Text = SelectedCredential.Password
            txtDomain.Text = SelectedCredential.Domain
            Show()
        Catch ex As Exception
        End Try
    End Sub

End Class
