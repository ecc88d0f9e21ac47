''' <summary>
''' Random passwords and user names for the wireless guest users. Only ASCII letters and digits
''' are used, because the controller's row index is built from the ASCII bytes of the name, and
''' characters that are easily misread on a printed slip (0/O, 1/l/I) are left out.
''' </summary>
Public Class RandomPassword
    Private Const PasswordChars As String = "abcdefghijkmnopqrstuvwxyzABCDEFGHJKLMNPQRSTUVWXYZ23456789"
    Private Const UserNameChars As String = "abcdefghijkmnopqrstuvwxyz23456789"
    Private Shared rnd As New Random

    ''' <summary>
    ''' Returns a password of MinLength to MaxLength characters.
    ''' </summary>
    Public Shared Function Generate(ByVal MinLength As Integer, ByVal MaxLength As Integer) As String
        Return RandomString(PasswordChars, rnd.Next(MinLength, MaxLength + 1))
    End Function

    ''' <summary>
    ''' Returns a user name of eight lower-case letters and digits that starts with a letter.
    ''' </summary>
    Public Shared Function GenerateUserName() As String
        Return RandomString(UserNameChars.Substring(0, 25), 1) & RandomString(UserNameChars, 7)
    End Function

    Private Shared Function RandomString(ByVal Chars As String, ByVal Length As Integer) As String
        Dim data(Length - 1) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(data)
        End Using
        Dim result As New System.Text.StringBuilder
        For Each b As Byte In data
            result.Append(Chars(b Mod Chars.Length))
        Next
        Return result.ToString
    End Function
End Class
