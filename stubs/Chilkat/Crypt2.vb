' Stand-in for Chilkat's Crypt2 encryption component, which cannot be had here.
' Only the members the library calls, doing AES with .NET's own cryptography. The component's
' licence check stays in force: UnlockComponent accepts no code, and a locked component fails
' every call (Nothing or False). Only a test's own call (Friend, for the test assembly) unlocks it.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Chilkat

    ''' <summary>
    ''' Runs AES through .NET and returns Nothing or False from every call until UnlockForTest sets
    ''' the shared flag; any algorithm other than aes gives Nothing, where Chilkat's component also
    ''' offers Blowfish, Twofish and others.
    ''' </summary>
    Public Class Crypt2

        Private Shared _unlocked As Boolean

        Public Property CryptAlgorithm As String = "aes"
        Public Property CipherMode As String = "cbc"
        Public Property EncodingMode As String = "base64"
        Public Property KeyLength As Integer = 128
        ' 0: PKCS#7 padding, 3: zero bytes.
        Public Property PaddingScheme As Integer
        Public Property SecretKey As Byte()
        Public Property IV As Byte()

        ' The licence check: no unlock code is accepted here.
        Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
            Return False
        End Function

        Friend Shared Sub UnlockForTest()
            _unlocked = True
        End Sub

        ' The key comes as text in the given encoding (hex or base64).
        Public Sub SetEncodedKey(ByVal keyStr As String, ByVal encoding As String)
            SecretKey = Decode(keyStr, encoding)
        End Sub

        ' A key of KeyLength bits made from a password: the leading bytes of its SHA-256 hash.
        Public Function GenerateSecretKey(ByVal password As String) As Byte()
            If Not _unlocked Then Return Nothing
            Using sha As SHA256 = SHA256.Create()
                Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(password))
                Dim key(KeyLength \ 8 - 1) As Byte
                Array.Copy(hash, key, Math.Min(hash.Length, key.Length))
                Return key
            End Using
        End Function

        Public Function EncryptString(ByVal str As String) As Byte()
            Return Transform(Encoding.UTF8.GetBytes(str), True)
        End Function

        Public Function DecryptString(ByVal data As Byte()) As String
            Dim plain As Byte() = Transform(data, False)
            If plain Is Nothing Then Return Nothing
            Return Encoding.UTF8.GetString(plain)
        End Function

        Public Function EncryptStringENC(ByVal str As String) As String
            Dim cipher As Byte() = EncryptString(str)
            If cipher Is Nothing Then Return Nothing
            Return Encode(cipher, EncodingMode)
        End Function

        Public Function DecryptStringENC(ByVal str As String) As String
            If Not _unlocked Then Return Nothing
            Return DecryptString(Decode(str, EncodingMode))
        End Function

        Public Function WriteFile(ByVal path As String, ByVal fileData As Byte()) As Boolean
            If Not _unlocked OrElse fileData Is Nothing Then Return False
            File.WriteAllBytes(path, fileData)
            Return True
        End Function

        Public Function ReadFile(ByVal path As String) As Byte()
            If Not _unlocked Then Return Nothing
            Return File.ReadAllBytes(path)
        End Function

        Private Function Transform(ByVal data As Byte(), ByVal encrypting As Boolean) As Byte()
            If Not _unlocked OrElse data Is Nothing OrElse SecretKey Is Nothing Then Return Nothing
            If Not String.Equals(CryptAlgorithm, "aes", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Using aes As Aes = Aes.Create()
                aes.KeySize = KeyLength
                Dim key(KeyLength \ 8 - 1) As Byte
                Array.Copy(SecretKey, key, Math.Min(SecretKey.Length, key.Length))
                aes.Key = key
                ' Any mode other than ecb runs as CBC here, where Chilkat also has modes such as
                ' CFB, OFB and CTR.
                If String.Equals(CipherMode, "ecb", StringComparison.OrdinalIgnoreCase) Then
                    aes.Mode = System.Security.Cryptography.CipherMode.ECB
                Else
                    aes.Mode = System.Security.Cryptography.CipherMode.CBC
                    Dim iv16(15) As Byte
                    If IV IsNot Nothing Then Array.Copy(IV, iv16, Math.Min(IV.Length, 16))
                    aes.IV = iv16
                End If
                ' Only 3 chooses zero padding; every other number gives PKCS#7 here, while Chilkat
                ' maps other numbers to other schemes.
                aes.Padding = If(PaddingScheme = 3, PaddingMode.Zeros, PaddingMode.PKCS7)
                Using tr As ICryptoTransform = If(encrypting, aes.CreateEncryptor(), aes.CreateDecryptor())
                    Try
                        Dim result As Byte() = tr.TransformFinalBlock(data, 0, data.Length)
                        If Not encrypting AndAlso PaddingScheme = 3 Then
                            Dim n As Integer = result.Length
                            While n > 0 AndAlso result(n - 1) = 0
                                n -= 1
                            End While
                            Array.Resize(result, n)
                        End If
                        Return result
                    Catch ex As CryptographicException
                        Return Nothing
                    End Try
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Any encoding name but hex is taken as base64, where Chilkat also accepts others such as
        ''' base32.
        ''' </summary>
        Private Shared Function Encode(ByVal data As Byte(), ByVal encoding As String) As String
            If String.Equals(encoding, "hex", StringComparison.OrdinalIgnoreCase) Then
                Return BitConverter.ToString(data).Replace("-", "")
            End If
            Return Convert.ToBase64String(data)
        End Function

        Private Shared Function Decode(ByVal text As String, ByVal encoding As String) As Byte()
            If String.Equals(encoding, "hex", StringComparison.OrdinalIgnoreCase) Then
                Dim bytes(text.Length \ 2 - 1) As Byte
                For i As Integer = 0 To bytes.Length - 1
                    bytes(i) = Convert.ToByte(text.Substring(i * 2, 2), 16)
                Next
                Return bytes
            End If
            Return Convert.FromBase64String(text)
        End Function

    End Class

End Namespace
