Imports System.Security.Cryptography
Imports System.Text

Namespace FENRIZALib

    ''' <summary>TripleDES encryption of text with the library's key, as Base64 text.</summary>
    Public Class Encryption

        Private Shared ReadOnly _Key As Byte() = Encoding.ASCII.GetBytes("FzLib3DesKey-24bytes-v01")
        Private Shared ReadOnly _IV As Byte() = Encoding.ASCII.GetBytes("FzLibIV8")

        ''' <summary>
        ''' Encodes the text as UTF-8 and encrypts it in a single TransformFinalBlock call with the
        ''' shared key and IV. The same plain text therefore always gives the same Base64 text, and
        ''' DecryptTripleDES reverses it.
        ''' </summary>
        Public Shared Function EncryptTripleDES(PlainText As String) As String
            Using tdes As TripleDES = TripleDES.Create()
                Using enc As ICryptoTransform = tdes.CreateEncryptor(_Key, _IV)
                    ' Nothing is encrypted as empty text, which still yields one padded 8-byte
                    ' block, or 12 Base64 characters.
                    Dim data As Byte() = Encoding.UTF8.GetBytes(If(PlainText, ""))
                    Return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length))
                End Using
            End Using
        End Function

        Public Shared Function DecryptTripleDES(CipherText As String) As String
            Using tdes As TripleDES = TripleDES.Create()
                Using dec As ICryptoTransform = tdes.CreateDecryptor(_Key, _IV)
                    ' Text that is not Base64 throws FormatException here, and Nothing throws as
                    ' well.
                    Dim data As Byte() = Convert.FromBase64String(CipherText)
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
                End Using
            End Using
        End Function

    End Class

End Namespace
