''' <summary>
''' A text box that accepts only digits, dots and editing keys. On each change it stores the trimmed
''' text, then raises IPAddressSelected if the text has four dot-separated parts of one to three
''' characters, each no more than 255. getIPAddress returns the stored text, valid or not.
''' </summary>
Public Class AltaBex

    Inherits System.Windows.Forms.UserControl

    Public Event IPAddressSelected()

    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox

    ' Kept outside the TextBox so that a worker thread can read it
    Private _IPAddress As String = ""

    Public Sub New()
        MyBase.New()
        txtIPAddress = New System.Windows.Forms.TextBox
        txtIPAddress.Dock = System.Windows.Forms.DockStyle.Fill
        txtIPAddress.MaxLength = 15
        Me.Controls.Add(txtIPAddress)
        Me.Size = New System.Drawing.Size(168, 24)
    End Sub

    Public Function getIPAddress() As String
        Return _IPAddress
    End Function

    Private Sub txtIPAddress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIPAddress.KeyPress
        ' Only digits, dots and editing keys
        If Not (Char.IsDigit(e.KeyChar) Or e.KeyChar = "." Or Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtIPAddress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIPAddress.TextChanged
        Try
            _IPAddress = txtIPAddress.Text.Trim
            Dim octets() As String = _IPAddress.Split(".")
            If octets.Length <> 4 Then Exit Sub
            For Each octet As String In octets
                If octet.Length = 0 OrElse octet.Length > 3 OrElse CInt(octet) > 255 Then Exit Sub
            Next
            RaiseEvent IPAddressSelected()
        Catch ex As Exception

        End Try
    End Sub
End Class
