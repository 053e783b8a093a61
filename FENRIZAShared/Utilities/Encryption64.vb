Imports System.Security.Cryptography
Imports System.Text

Namespace FENRIZA.Shared.Utilities

    ''' <summary>
    ''' AES encryption of text under a caller's key (SHA-256 of the key text). The result is the
    ''' random IV followed by the cipher text.
    ''' </summary>
    Public Class Encryption64

        ''' <summary>
        ''' A Nothing key hashes like an empty one; any key text becomes 32 bytes, so AES uses a
        ''' 256-bit key.
        ''' </summary>
        Private Shared Function KeyBytes(Key As String) As Byte()
            Using sha As SHA256 = SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(If(Key, "")))
            End Using
        End Function

        Public Shared Function EncryptToBytes_DratarelExcise(Data As String, Key As String) As Byte()
            Using aes As Aes = Aes.Create()
                aes.Key = KeyBytes(Key)
                ' A fresh IV on each call makes equal inputs encrypt differently; it is stored in
                ' front, so decryption needs only the key.
                aes.GenerateIV()
                Using enc As ICryptoTransform = aes.CreateEncryptor()
                    Dim plain As Byte() = Encoding.UTF8.GetBytes(If(Data, ""))
                    ' The length is 16 plus the padded cipher text: 5 UTF-8 bytes pad to one
                    ' 16-byte block, giving 32 bytes.
                    Return aes.IV.Concat(enc.TransformFinalBlock(plain, 0, plain.Length)).ToArray()
                End Using
            End Using
        End Function

        Public Shared Function DecryptFromRawBytes_DratarelExcise(Data As Byte(), Key As String) As String
            Using aes As Aes = Aes.Create()
                aes.Key = KeyBytes(Key)
                ' Expects the layout EncryptToBytes_DratarelExcise writes: the first 16 bytes are
                ' the IV and the rest is cipher text, decrypted from offset 16.
                aes.IV = Data.Take(16).ToArray()
                Using dec As ICryptoTransform = aes.CreateDecryptor()
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(Data, 16, Data.Length - 16))
                End Using
            End Using
        End Function

    End Class

End Namespace
