Imports System.Security.Cryptography
Imports System.Text

Namespace FENRIZA.Shared.Security

    ''' <summary>Encrypts the text a web monitor reads back (AES with the library key, Base64).</summary>
    Public Module WebMonitorCrypto

        ''' <summary>
        ''' SHA-256 of a fixed text gives a 32-byte key, so AES runs with a 256-bit key and every
        ''' process derives the same key.
        ''' </summary>
        Private ReadOnly _Key As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("FENRIZA.Shared.Security.WebMonitorCrypto"))

        Public Function EncryptPlainString(PlainText As String) As String
            Using aes As Aes = Aes.Create()
                aes.Key = _Key
                aes.GenerateIV()
                Using enc As ICryptoTransform = aes.CreateEncryptor()
                    Dim data As Byte() = Encoding.UTF8.GetBytes(If(PlainText, ""))
                    ' The output is Base64 of the 16-byte random IV followed by the cipher text; a
                    ' Nothing input encrypts as an empty string, which still gives one 16-byte
                    ' block.
                    Return Convert.ToBase64String(aes.IV.Concat(enc.TransformFinalBlock(data, 0, data.Length)).ToArray())
                End Using
            End Using
        End Function

    End Module

End Namespace
