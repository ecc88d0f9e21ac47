' A form for entering a named web credential (name, description, username, password, protocol and
' port) that either creates a new Redfish-type credential or edits an existing one. Callers open
' it through AddCredential or EditCredential, which set the mode and show the form without
' blocking. cmdApply_Click then branches on that mode. New credentials get a fresh GUID and are
' added to Credentials, while edits are written onto the chosen credential and saved through
' UpdateDeviceCredential. Success raises CredentialAddedSucessfully and closes the form, so
' listeners learn the outcome through the event.
Imports FGGeneral

Public Class frmCredentialWeb

    ''' <summary>
    ''' Only AddCredential sets this to True, and nothing resets it. Otherwise it stays False and
    ''' Apply takes the edit path.
    ''' </summary>
    Private CreateCredential As Boolean
    ''' <summary>
    ''' Set only by EditCredential. If the form is shown any other way, the edit path throws on this
    ''' Nothing value, and the Catch in cmdApply_Click reports the error.
    ''' </summary>
    Private SelectedCredential As DeviceCredential

    ''' <summary>
    ''' Raised after a successful update as well as after an add.
    ''' </summary>
    Public Event CredentialAddedSucessfully()

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        Try
            If String.IsNullOrEmpty(txtName.Text) Then
                MsgBox("Please submit a Name before applying settings.", MsgBoxStyle.Critical, Title:="Web Credential")
                Exit Sub
            End If
            ' Both fields are required, but the description may be left empty.
            If String.IsNullOrEmpty(txtUsername.Text) Or String.IsNullOrEmpty(txtPassword.Text) Then
                MsgBox("Please submit Username and Password before applying settings.", MsgBoxStyle.Critical, Title:="Web Credential")
                Exit Sub
            End If
            If CreateCredential = True Then
                Dim objCredential As New FGGeneral.DeviceCredential
                ' If no protocol was picked, neither case matches, and AuthProtocol stays empty.
                objCredential.CredentialType = FGGeneral.DeviceCredentialType.Redfish
                Select Case cmbWebProtocol.Text
                    Case "HTTP"
                        objCredential.AuthProtocol = "HTTP"
                    Case "HTTPS"
                        objCredential.AuthProtocol = "HTTPS"
                End Select
                objCredential.Port = NumericUpDownPort.Value
                objCredential.ID = Guid.NewGuid().ToString()
                objCredential.Name = txtName.Text
                objCredential.Description = txtDescription.Text
                objCredential.Username = txtUsername.Text
                objCredential.Password = txtPassword.Text
                Credentials.Add(objCredential)
                RaiseEvent CredentialAddedSucessfully()
                Me.Close()
            Else

                ' Edits are applied directly to SelectedCredential before it is saved.
                Select Case cmbWebProtocol.Text
                    Case "HTTP"
                        SelectedCredential.AuthProtocol = "HTTP"
                    Case "HTTPS"
                        SelectedCredential.AuthProtocol = "HTTPS"
                End Select
                SelectedCredential.Port = NumericUpDownPort.Value
                SelectedCredential.Name = txtName.Text
                SelectedCredential.Description = txtDescription.Text
                SelectedCredential.Username = txtUsername.Text
                SelectedCredential.Password = txtPassword.Text
                Dim ar As ActionResult = UpdateDeviceCredential(SelectedCredential)
                ' On failure the form stays open and no event is raised, so the user can correct
                ' the values and apply again.
                If ar.Status = False Then
                    MsgBox("Failed to Update Web Credential", MsgBoxStyle.Critical, "Update Web Credential")
                Else
                    RaiseEvent CredentialAddedSucessfully()
                    Me.Close()
                End If

            End If

        Catch ex As Exception
            MsgBox("Failed to apply Web Credential settings: " & ex.Message, MsgBoxStyle.Critical, Title:="Web Credential")
        Finally
        End Try

    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub AddCredential()
        Try
            CreateCredential = True
            Me.Show()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the controls from the credential. If its Port equals Nothing, the protocol's default
    ''' is used: for example, an HTTPS credential with no port gets 443 written to both the
    ''' credential and the spinner.
    ''' </summary>
    Public Sub EditCredential(ByVal Credential As DeviceCredential)
        Try
            SelectedCredential = Credential
            txtName.Text = SelectedCredential.Name
            txtDescription.Text = SelectedCredential.Description
            txtUsername.Text = SelectedCredential.Username
            txtPassword.Text = SelectedCredential.Password
            Select Case SelectedCredential.AuthProtocol
                Case "HTTP"
                    ' Index 0 is treated as HTTP and index 1 as HTTPS, the same texts that Apply
                    ' checks.
                    cmbWebProtocol.SelectedIndex = 0
                    If SelectedCredential.Port = Nothing Then
                        SelectedCredential.Port = 80
                        NumericUpDownPort.Value = 80
                    Else
                        NumericUpDownPort.Value = SelectedCredential.Port
                    End If

                Case "HTTPS"
                    cmbWebProtocol.SelectedIndex = 1
                    If SelectedCredential.Port = Nothing Then
                        SelectedCredential.Port = 443
                        NumericUpDownPort.Value = 443
                    Else
                        NumericUpDownPort.Value = SelectedCredential.Port
                    End If

                Case Else
                    ' Any other protocol is shown as HTTPS, and the port spinner keeps its
                    ' current value.
                    cmbWebProtocol.SelectedIndex = 1
            End Select
            Me.Show()
        Catch ex As Exception
        End Try
    End Sub
End Class
