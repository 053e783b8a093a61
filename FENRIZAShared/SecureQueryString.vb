Imports System.Collections.Specialized
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

Namespace FENRIZA.Shared

    ''' <summary>
    ''' Name/value pairs carried in a URL as one encrypted token. ToString gives the token
    ''' (URL-safe Base64 of IV, AES cipher text and an HMAC); it holds the pairs and an expiry
    ''' time. New(token, now) reads a token back and throws when it was altered or has expired.
    ''' </summary>
    <Serializable()>
    Public Class SecureQueryString
        Inherits NameValueCollection

        ''' <summary>
        ''' Both keys are SHA-256 digests of fixed texts, so each is 32 bytes (an AES-256 key and a
        ''' 32-byte HMAC key) and is the same in every process; a token made by one run is read by
        ''' another.
        ''' </summary>
        Private Shared ReadOnly _AesKey As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("FENRIZA.Shared.SecureQueryString.Key"))
        Private Shared ReadOnly _MacKey As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("FENRIZA.Shared.SecureQueryString.Mac"))

        ''' <summary>How long a token stays valid after ToString made it.</summary>
        Private Shared ReadOnly _Lifetime As TimeSpan = TimeSpan.FromHours(24)

        Public Sub New()
            ' Keys are compared without regard to case, both here and for the pairs read back from
            ' a token.
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Sub New(EncryptedText As String, Now As Date)
            Me.New()
            ' Decrypt checks the HMAC before anything is parsed; the plain text is the expiry's
            ' ticks, a line feed, then the URL-encoded pairs that ToString wrote.
            Dim plain As String = Decrypt(EncryptedText)
            Dim liLine As Integer = plain.IndexOf(ControlChars.Lf)
            If liLine < 0 Then Throw New CryptographicException("Invalid secure query string.")
            Dim expires As New Date(Long.Parse(plain.Substring(0, liLine), System.Globalization.CultureInfo.InvariantCulture))
            ' Now is compared with an expiry built from Date.Now ticks in ToString, so the caller
            ' should pass local time; a token made at 10:00 fails once Now passes 10:00 the next
            ' day.
            If Now > expires Then Throw New CryptographicException("Secure query string has expired.")
            ' Add appends every parsed pair, and a repeated key keeps each of its values.
            Add(HttpUtility.ParseQueryString(plain.Substring(liLine + 1)))
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            ' Required to deserialize a Serializable NameValueCollection subclass; the base class
            ' restores the pairs.
            MyBase.New(info, context)
        End Sub

        Public Overrides Function ToString() As String
            Dim pairs As New StringBuilder()
            For Each key As String In AllKeys
                ' A key with several values gives one key=value pair per value; a key with no
                ' values gives no pair.
                For Each value As String In If(GetValues(key), New String() {})
                    If pairs.Length > 0 Then pairs.Append("&"c)
                    pairs.Append(HttpUtility.UrlEncode(key)).Append("="c).Append(HttpUtility.UrlEncode(value))
                Next
            Next
            Dim plain As String = Date.Now.Add(_Lifetime).Ticks.ToString(System.Globalization.CultureInfo.InvariantCulture) & ControlChars.Lf & pairs.ToString()
            Return Encrypt(plain)
        End Function

        Private Shared Function Encrypt(plain As String) As String
            Using aes As Aes = Aes.Create()
                aes.Key = _AesKey
                aes.GenerateIV()
                Dim data As Byte() = Encoding.UTF8.GetBytes(plain)
                Dim cipher As Byte()
                Using enc As ICryptoTransform = aes.CreateEncryptor()
                    cipher = enc.TransformFinalBlock(data, 0, data.Length)
                End Using
                Dim body As Byte() = aes.IV.Concat(cipher).ToArray()
                Dim mac As Byte()
                Using h As New HMACSHA256(_MacKey)
                    mac = h.ComputeHash(body)
                End Using
                ' URL-safe Base64: padding is dropped and "+" and "/" become "-" and "_"; a
                ' 64-byte result is 88 characters, and trimming its two "=" leaves 86.
                Return Convert.ToBase64String(body.Concat(mac).ToArray()).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
            End Using
        End Function

        Private Shared Function Decrypt(token As String) As String
            If String.IsNullOrEmpty(token) Then Throw New CryptographicException("Empty secure query string.")
            Dim b64 As String = token.Trim.Replace("-"c, "+"c).Replace("_"c, "/"c)
            ' Restores the padding: 86 characters get (4 - 2) Mod 4 = 2 "=" signs, and 88 get (4 -
            ' 0) Mod 4 = 0.
            b64 = b64.PadRight(b64.Length + (4 - b64.Length Mod 4) Mod 4, "="c)
            Dim all As Byte() = Convert.FromBase64String(b64)
            ' The shortest valid token is a 16-byte IV, one 16-byte AES block and the 32-byte MAC.
            If all.Length < 16 + 16 + 32 Then Throw New CryptographicException("Invalid secure query string.")
            Dim body As Byte() = all.Take(all.Length - 32).ToArray()
            Dim mac As Byte() = all.Skip(all.Length - 32).ToArray()
            Using h As New HMACSHA256(_MacKey)
                ' The MAC covers the IV and the cipher text, so a change to either is rejected
                ' before decryption is tried.
                If Not h.ComputeHash(body).SequenceEqual(mac) Then Throw New CryptographicException("Secure query string was altered.")
            End Using
            Using aes As Aes = Aes.Create()
                aes.Key = _AesKey
                aes.IV = body.Take(16).ToArray()
                Using dec As ICryptoTransform = aes.CreateDecryptor()
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(body, 16, body.Length - 16))
                End Using
            End Using
        End Function

    End Class

End Namespace
