' Offers one static Triple DES entry point per pairing of data form (bytes or Base64 text) and key
' source, and forwards each call to TripleDES. Overloads without keys use TripleDES's shared
' methods and their built-in key, and those methods catch no exceptions. Keyed overloads build a
' TripleDES instance and go through its Transform, which reports failures in ErrorInfo instead of
' throwing.
Namespace Licensing
Friend Class TripleDESEncryption

    ''' <summary>
    ''' ErrorInfo stays Nothing here because the shared byte method never assigns it; any failure
    ''' throws to the caller.
    ''' </summary>
    Public Overloads Shared Function Encrypt(ByVal InputArray() As Byte, ByRef ErrorInfo As String) As Byte()
        ErrorInfo = Nothing
        Return TripleDES.EncryptData(InputArray, ErrorInfo)
    End Function

    ''' <summary>
    ''' The arrays become the key and IV in that order, so the matching Decrypt must get the same
    ''' pair; on failure the result is Nothing and ErrorInfo holds the message.
    ''' </summary>
    Public Overloads Shared Function Encrypt(ByVal InputArray() As Byte, ByRef PublicKeyArray() As Byte, ByRef PrivateKeyArray() As Byte, ByRef ErrorInfo As String) As Byte()
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKeyArray, PrivateKeyArray)
        Return DES.Encrypt(InputArray, ErrorInfo)
    End Function

    ''' <summary>
    ''' String keys are UTF-8 encoded and padded or cut to 16 bytes by TripleDES, so longer keys
    ''' whose first 16 encoded bytes match behave the same.
    ''' </summary>
    Public Overloads Shared Function Encrypt(ByVal InputArray() As Byte, ByRef PublicKey As String, ByRef PrivateKey As String, ByRef ErrorInfo As String) As Byte()
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKey, PrivateKey)
        Return DES.Encrypt(InputArray, ErrorInfo)
    End Function

    ''' <summary>
    ''' Returns Base64 text; the shared string method resets ErrorInfo to an empty string, so it is
    ''' not Nothing after success.
    ''' </summary>
    Public Overloads Shared Function Encrypt(ByVal InputString As String, ByRef ErrorInfo As String) As String
        ErrorInfo = Nothing
        Return TripleDES.EncryptData(InputString, ErrorInfo)
    End Function

    Public Overloads Shared Function Encrypt(ByVal InputString As String, ByRef PublicKeyArray() As Byte, ByRef PrivateKeyArray() As Byte, ByRef ErrorInfo As String) As String
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKeyArray, PrivateKeyArray)
        Return DES.Encrypt(InputString, ErrorInfo)
    End Function

    Public Overloads Shared Function Encrypt(ByVal InputString As String, ByRef PublicKey As String, ByRef PrivateKey As String, ByRef ErrorInfo As String) As String
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKey, PrivateKey)
        Return DES.Encrypt(InputString, ErrorInfo)
    End Function

    ''' <summary>
    ''' Input must be ciphertext from the keyless byte Encrypt; bad data or padding throws rather
    ''' than filling ErrorInfo.
    ''' </summary>
    Public Overloads Shared Function Decrypt(ByVal InputArray() As Byte, ByRef ErrorInfo As String) As Byte()
        ErrorInfo = Nothing
        Return TripleDES.DecryptData(InputArray, ErrorInfo)
    End Function

    Public Overloads Shared Function Decrypt(ByVal InputArray() As Byte, ByRef PublicKeyArray() As Byte, ByRef PrivateKeyArray() As Byte, ByRef ErrorInfo As String) As Byte()
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKeyArray, PrivateKeyArray)
        Return DES.Decrypt(InputArray, ErrorInfo)
    End Function

    Public Overloads Shared Function Decrypt(ByVal InputArray() As Byte, ByRef PublicKey As String, ByRef PrivateKey As String, ByRef ErrorInfo As String) As Byte()
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKey, PrivateKey)
        Return DES.Decrypt(InputArray, ErrorInfo)
    End Function

    Public Overloads Shared Function Decrypt(ByVal InputString As String, ByRef ErrorInfo As String) As String
        ErrorInfo = Nothing
        Return TripleDES.DecryptData(InputString, ErrorInfo)
    End Function

    Public Overloads Shared Function Decrypt(ByVal InputString As String, ByRef PublicKeyArray() As Byte, ByRef PrivateKeyArray() As Byte, ByRef ErrorInfo As String) As String
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKeyArray, PrivateKeyArray)
        ' Base64 decoding runs before Transform's Try, so malformed text throws; a failed
        ' decryption instead returns an empty string with ErrorInfo set.
        Return DES.Decrypt(InputString, ErrorInfo)
    End Function

    Public Overloads Shared Function Decrypt(ByVal InputString As String, ByRef PublicKey As String, ByRef PrivateKey As String, ByRef ErrorInfo As String) As String
        ErrorInfo = Nothing
        Dim DES As New TripleDES(PublicKey, PrivateKey)
        Return DES.Decrypt(InputString, ErrorInfo)
    End Function

End Class
End Namespace
