Imports FENRIZALib
Public Class FENRIZAPayment
  ''' <summary>
  ''' Undoes EncryptCCInfo's steps in reverse order: decrypts the string first, then deserializes
  ''' the text into a CCinfo.
  ''' </summary>
  Public Shared Function DecryptCCInfo(ByVal psData As String) As CCinfo
    Return DirectCast(Serialization.DeserializeObject(Encryption.DecryptTripleDES(psData), GetType(CCinfo)), CCinfo)
  End Function

  ''' <summary>
  ''' Serializes to text before encrypting, so DecryptCCInfo must decrypt before it deserializes.
  ''' </summary>
  Public Shared Function EncryptCCInfo(ByVal pCCInfo As CCinfo) As String
    Return Encryption.EncryptTripleDES(FENRIZALib.Serialization.SerializeObjectToText(pCCInfo))
  End Function
End Class
