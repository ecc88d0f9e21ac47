' Part of the SNMP engine shared by the stand-ins for Org.Snmp.Snmp_pp and Lextm.SharpSnmpLib: SNMPv3 USM keys, authentication and privacy (RFC 3414, RFC 3826, RFC 7860).
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Threading

''' <summary>USM authentication protocols.</summary>
Public Enum AuthAlgorithm
    None = 0
    MD5 = 1
    SHA1 = 2
    SHA256 = 4
    SHA384 = 5
    SHA512 = 6
End Enum

''' <summary>USM privacy protocols. The 192/256-bit AES keys are extended as net-snmp does (Blumenthal).</summary>
Public Enum PrivAlgorithm
    None = 0
    DES = 1
    TripleDES = 2
    AES128 = 3
    AES192 = 4
    AES256 = 5
End Enum

''' <summary>An SNMPv3 user with its protocols and passwords; localized keys are kept per engine.</summary>
Public Class UsmUser
    Public Name As Byte()
    Public Auth As AuthAlgorithm
    Public AuthPassword As Byte()
    Public Priv As PrivAlgorithm
    Public PrivPassword As Byte()

    Private ReadOnly _keys As New Dictionary(Of String, Byte())

    Public Sub New(name As Byte(), auth As AuthAlgorithm, authPassword As Byte(), priv As PrivAlgorithm, privPassword As Byte())
        Me.Name = If(name, New Byte() {})
        Me.Auth = auth
        Me.AuthPassword = If(authPassword, New Byte() {})
        Me.Priv = priv
        Me.PrivPassword = If(privPassword, New Byte() {})
    End Sub

    ''' <summary>The authentication key localized to the engine.</summary>
    Public Function AuthKey(engineId As Byte()) As Byte()
        Return CachedKey("a", engineId, Function() UsmCrypto.LocalizeKey(Auth, UsmCrypto.PasswordToKey(Auth, AuthPassword), engineId))
    End Function

    ''' <summary>The privacy key localized to the engine, extended to the length the cipher needs.</summary>
    Public Function PrivKey(engineId As Byte()) As Byte()
        Return CachedKey("p", engineId, Function() UsmCrypto.PrivacyKey(Auth, Priv, PrivPassword, engineId))
    End Function

    Private Function CachedKey(kind As String, engineId As Byte(), make As Func(Of Byte())) As Byte()
        Dim k As String = kind & BitConverter.ToString(If(engineId, New Byte() {}))
        SyncLock _keys
            Dim key As Byte() = Nothing
            If Not _keys.TryGetValue(k, key) Then
                key = make()
                _keys(k) = key
            End If
            Return key
        End SyncLock
    End Function
End Class

''' <summary>The USM algorithms.</summary>
Public NotInheritable Class UsmCrypto

    Private Shared _saltCounter As Long = New Random().Next() * 65536L

    Private Sub New()
    End Sub

    Public Shared Function Hash(alg As AuthAlgorithm, data As Byte()) As Byte()
        Select Case alg
            Case AuthAlgorithm.MD5
                Using h As MD5 = MD5.Create : Return h.ComputeHash(data) : End Using
            Case AuthAlgorithm.SHA1
                Using h As SHA1 = SHA1.Create : Return h.ComputeHash(data) : End Using
            Case AuthAlgorithm.SHA256
                Using h As New SHA256Managed : Return h.ComputeHash(data) : End Using
            Case AuthAlgorithm.SHA384
                Using h As New SHA384Managed : Return h.ComputeHash(data) : End Using
            Case AuthAlgorithm.SHA512
                Using h As New SHA512Managed : Return h.ComputeHash(data) : End Using
            Case Else
                Throw New ArgumentException("no hash for authentication protocol " & alg.ToString)
        End Select
    End Function

    Private Shared Function BlockSize(alg As AuthAlgorithm) As Integer
        Return If(alg = AuthAlgorithm.SHA384 OrElse alg = AuthAlgorithm.SHA512, 128, 64)
    End Function

    ''' <summary>Length of msgAuthenticationParameters: 12 for MD5/SHA1 (RFC 3414), 24/32/48 for SHA-256/384/512 (RFC 7860).</summary>
    Public Shared Function MacLength(alg As AuthAlgorithm) As Integer
        Select Case alg
            Case AuthAlgorithm.MD5, AuthAlgorithm.SHA1 : Return 12
            Case AuthAlgorithm.SHA256 : Return 24
            Case AuthAlgorithm.SHA384 : Return 32
            Case AuthAlgorithm.SHA512 : Return 48
            Case Else : Return 0
        End Select
    End Function

    Public Shared Function Hmac(alg As AuthAlgorithm, key As Byte(), data As Byte()) As Byte()
        Dim bs As Integer = BlockSize(alg)
        Dim k As Byte() = If(key.Length > bs, Hash(alg, key), key)
        Dim inner(bs + data.Length - 1) As Byte
        Dim outerKey(bs - 1) As Byte
        For i As Integer = 0 To bs - 1
            Dim kb As Byte = If(i < k.Length, k(i), CByte(0))
            inner(i) = kb Xor CByte(&H36)
            outerKey(i) = kb Xor CByte(&H5C)
        Next
        Buffer.BlockCopy(data, 0, inner, bs, data.Length)
        Dim innerHash As Byte() = Hash(alg, inner)
        Dim outer(bs + innerHash.Length - 1) As Byte
        Buffer.BlockCopy(outerKey, 0, outer, 0, bs)
        Buffer.BlockCopy(innerHash, 0, outer, bs, innerHash.Length)
        Return Hash(alg, outer)
    End Function

    ''' <summary>The truncated MAC of a whole message (whose authentication parameters are zero).</summary>
    Public Shared Function Mac(alg As AuthAlgorithm, key As Byte(), message As Byte()) As Byte()
        Dim full As Byte() = Hmac(alg, key, message)
        Dim result(MacLength(alg) - 1) As Byte
        Buffer.BlockCopy(full, 0, result, 0, result.Length)
        Return result
    End Function

    ''' <summary>RFC 3414 A.2: hash of one megabyte of the repeated password.</summary>
    Public Shared Function PasswordToKey(alg As AuthAlgorithm, password As Byte()) As Byte()
        If password Is Nothing OrElse password.Length = 0 Then Throw New ArgumentException("empty SNMPv3 password")
        Dim buf(1048575) As Byte
        For i As Integer = 0 To buf.Length - 1
            buf(i) = password(i Mod password.Length)
        Next
        Return Hash(alg, buf)
    End Function

    ''' <summary>RFC 3414 A.2: H(Ku || engineID || Ku).</summary>
    Public Shared Function LocalizeKey(alg As AuthAlgorithm, ku As Byte(), engineId As Byte()) As Byte()
        Dim buf(ku.Length * 2 + engineId.Length - 1) As Byte
        Buffer.BlockCopy(ku, 0, buf, 0, ku.Length)
        Buffer.BlockCopy(engineId, 0, buf, ku.Length, engineId.Length)
        Buffer.BlockCopy(ku, 0, buf, ku.Length + engineId.Length, ku.Length)
        Return Hash(alg, buf)
    End Function

    Public Shared Function PrivKeyLength(priv As PrivAlgorithm) As Integer
        Select Case priv
            Case PrivAlgorithm.DES, PrivAlgorithm.AES128 : Return 16
            Case PrivAlgorithm.AES192 : Return 24
            Case PrivAlgorithm.TripleDES, PrivAlgorithm.AES256 : Return 32
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' The localized privacy key, extended where the hash is shorter than the cipher needs: for AES-192/256 by appending
    ''' H(key so far) (Blumenthal draft, as net-snmp does); for 3DES by appending the key localized from the key so far
    ''' used as a password (Reeder draft).
    ''' </summary>
    Public Shared Function PrivacyKey(auth As AuthAlgorithm, priv As PrivAlgorithm, password As Byte(), engineId As Byte()) As Byte()
        Dim need As Integer = PrivKeyLength(priv)
        Dim key As New List(Of Byte)(LocalizeKey(auth, PasswordToKey(auth, password), engineId))
        Dim reeder As Boolean = (priv = PrivAlgorithm.TripleDES)
        Dim last As Byte() = key.ToArray
        While key.Count < need
            If reeder Then
                last = LocalizeKey(auth, PasswordToKey(auth, last), engineId)
            Else
                last = Hash(auth, key.ToArray)
            End If
            key.AddRange(last)
        End While
        Return key.GetRange(0, need).ToArray
    End Function

    ''' <summary>Encrypts a scoped PDU; returns the cipher text and sets salt to msgPrivacyParameters.</summary>
    Public Shared Function Encrypt(priv As PrivAlgorithm, key As Byte(), boots As Integer, time As Integer, plain As Byte(), ByRef salt As Byte()) As Byte()
        Dim counter As Long = Interlocked.Increment(_saltCounter)
        If priv = PrivAlgorithm.DES OrElse priv = PrivAlgorithm.TripleDES Then
            salt = New Byte(7) {}
            PutInt(salt, 0, boots)
            PutInt(salt, 4, counter)
            Dim padded(((plain.Length + 7) \ 8) * 8 - 1) As Byte
            Buffer.BlockCopy(plain, 0, padded, 0, plain.Length)
            Return DesCbc(priv, key, salt, padded, True)
        Else
            salt = New Byte(7) {}
            PutInt(salt, 0, counter >> 32)
            PutInt(salt, 4, counter)
            Return AesCfb(key, AesIv(boots, time, salt), plain, True)
        End If
    End Function

    Public Shared Function Decrypt(priv As PrivAlgorithm, key As Byte(), boots As Integer, time As Integer, salt As Byte(), cipher As Byte()) As Byte()
        If salt Is Nothing OrElse salt.Length <> 8 Then Throw New SnmpDecodeException("bad privacy parameters")
        If priv = PrivAlgorithm.DES OrElse priv = PrivAlgorithm.TripleDES Then
            If cipher.Length Mod 8 <> 0 Then Throw New SnmpDecodeException("encrypted PDU is not a whole number of blocks")
            Return DesCbc(priv, key, salt, cipher, False)
        Else
            Return AesCfb(key, AesIv(boots, time, salt), cipher, False)
        End If
    End Function

    Private Shared Sub PutInt(buf As Byte(), offset As Integer, value As Long)
        buf(offset) = CByte((value >> 24) And &HFF)
        buf(offset + 1) = CByte((value >> 16) And &HFF)
        buf(offset + 2) = CByte((value >> 8) And &HFF)
        buf(offset + 3) = CByte(value And &HFF)
    End Sub

    Private Shared Function AesIv(boots As Integer, time As Integer, salt As Byte()) As Byte()
        Dim iv(15) As Byte
        PutInt(iv, 0, boots)
        PutInt(iv, 4, time)
        Buffer.BlockCopy(salt, 0, iv, 8, 8)
        Return iv
    End Function

    ''' <summary>DES-CBC (RFC 3414 8.1.1) or 3DES-EDE-CBC (Reeder draft): key, then pre-IV XOR salt as the IV.</summary>
    Private Shared Function DesCbc(priv As PrivAlgorithm, key As Byte(), salt As Byte(), data As Byte(), encrypt As Boolean) As Byte()
        Dim keyLen As Integer = If(priv = PrivAlgorithm.DES, 8, 24)
        Dim k(keyLen - 1) As Byte
        Buffer.BlockCopy(key, 0, k, 0, keyLen)
        Dim iv(7) As Byte
        For i As Integer = 0 To 7
            iv(i) = key(keyLen + i) Xor salt(i)
        Next
        Using alg As SymmetricAlgorithm = If(priv = PrivAlgorithm.DES, CType(New DESCryptoServiceProvider, SymmetricAlgorithm), New TripleDESCryptoServiceProvider)
            alg.Mode = CipherMode.CBC
            alg.Padding = PaddingMode.None
            Using t As ICryptoTransform = If(encrypt, alg.CreateEncryptor(k, iv), alg.CreateDecryptor(k, iv))
                Return t.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Using
    End Function

    ''' <summary>AES in 128-bit CFB mode (RFC 3826), built on single-block AES so it runs the same everywhere.</summary>
    Private Shared Function AesCfb(key As Byte(), iv As Byte(), data As Byte(), encrypt As Boolean) As Byte()
        Dim result(data.Length - 1) As Byte
        Using aes As New RijndaelManaged
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.None
            aes.BlockSize = 128
            Using t As ICryptoTransform = aes.CreateEncryptor(key, New Byte(15) {})
                Dim feedback As Byte() = CType(iv.Clone, Byte())
                Dim stream(15) As Byte
                For pos As Integer = 0 To data.Length - 1 Step 16
                    t.TransformBlock(feedback, 0, 16, stream, 0)
                    Dim n As Integer = Math.Min(16, data.Length - pos)
                    For i As Integer = 0 To n - 1
                        result(pos + i) = data(pos + i) Xor stream(i)
                    Next
                    If n = 16 Then Buffer.BlockCopy(If(encrypt, result, data), pos, feedback, 0, 16)
                Next
            End Using
        End Using
        Return result
    End Function

End Class
