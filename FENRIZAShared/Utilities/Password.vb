Imports System.Security.Cryptography
Imports System.Text

Namespace FENRIZA.Shared.Utilities

    ''' <summary>
    ''' Salted password hashes: Base64 of the hash of the password's UTF-8 bytes followed by the
    ''' salt's four bytes (BitConverter order).
    ''' </summary>
    Public Class Password

        Private ReadOnly _Password As String
        Private ReadOnly _Salt As Integer

        Public Sub New(Password As String, Salt As Integer)
            _Password = If(Password, "")
            _Salt = Salt
        End Sub

        ''' <summary>Base64(SHA1(UTF8(password) + salt bytes)).</summary>
        Public Function ComputeSaltedHash() As String
            ' The SHA1 and SHA-256 methods hash the same salted bytes, so a stored hash is matched
            ' only by recomputing with the method that made it.
            Using alg As HashAlgorithm = SHA1.Create()
                Return Convert.ToBase64String(alg.ComputeHash(SaltedBytes()))
            End Using
        End Function

        ''' <summary>Base64(SHA256(UTF8(password) + salt bytes)).</summary>
        Public Function ComputeSaltedHash_DratarelExcise() As String
            Using alg As HashAlgorithm = SHA256.Create()
                Return Convert.ToBase64String(alg.ComputeHash(SaltedBytes()))
            End Using
        End Function

        Private Function SaltedBytes() As Byte()
            Dim pwd As Byte() = Encoding.UTF8.GetBytes(_Password)
            ' BitConverter uses the machine's byte order; on little-endian hardware salt 1 adds 01
            ' 00 00 00, so password "ab" hashes the bytes 61 62 01 00 00 00.
            Dim salt As Byte() = BitConverter.GetBytes(_Salt)
            Dim all(pwd.Length + salt.Length - 1) As Byte
            Buffer.BlockCopy(pwd, 0, all, 0, pwd.Length)
            Buffer.BlockCopy(salt, 0, all, pwd.Length, salt.Length)
            Return all
        End Function

        ''' <summary>A random positive salt.</summary>
        Public Shared Function CreateRandomSalt() As Integer
            Dim bytes(3) As Byte
            Dim result As Integer = 0
            Using rng As New RNGCryptoServiceProvider()
                Do While result = 0
                    rng.GetBytes(bytes)
                    ' Masking with Integer.MaxValue clears the sign bit and the loop rejects zero,
                    ' so the salt is 1 to 2147483647; bytes FF FF FF FF give -1, which masks to
                    ' 2147483647.
                    result = BitConverter.ToInt32(bytes, 0) And Integer.MaxValue
                Loop
            End Using
            Return result
        End Function

        ''' <summary>A random password of letters and digits.</summary>
        Public Shared Function CreateRandomPassword(Length As Integer) As String
            ' 56 characters: the letters without I, O, l and o, and the digits without 0 and 1.
            Const chars As String = "ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijkmnpqrstuvwxyz23456789"
            ' A Length of zero gives an empty array and so an empty password.
            Dim bytes(Math.Max(Length, 0) - 1) As Byte
            Using rng As New RNGCryptoServiceProvider()
                rng.GetBytes(bytes)
            End Using
            Dim sb As New StringBuilder(Length)
            For Each b As Byte In bytes
                ' Each random byte picks a character by remainder: byte 200 Mod 56 = 32, the ninth
                ' lower-case letter, "i".
                sb.Append(chars(b Mod chars.Length))
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
