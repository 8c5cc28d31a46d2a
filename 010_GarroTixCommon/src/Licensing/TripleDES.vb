Imports System.Security.Cryptography
Imports System.Text
Imports System.IO

Namespace Licensing
Friend Class TripleDES

    Private Const DECLARED_MODULE_NAME = "TripleDES"

#Region "Private Class Variables"
    Private mvarDESProvider As TripleDESCryptoServiceProvider
    Private mvarUTF8Encoding As System.Text.UTF8Encoding
    Private mvarPublicKeyArray As Byte()
    Private mvarPrivateKeyArray As Byte()
#End Region

#Region "Class Constructors"
    Public Sub New()

        Dim PublicKeyArray(0 To 15) As Byte 'Byte array of length 16
        Dim PrivateKeyArray(0 To 15) As Byte
        PublicKeyArray(0) = &H1
        PublicKeyArray(1) = &H2
        PublicKeyArray(2) = &H3
        PublicKeyArray(3) = &H4
        PublicKeyArray(4) = &H5
        PublicKeyArray(5) = &H6
        PublicKeyArray(6) = &H7
        PublicKeyArray(7) = &H8
        PublicKeyArray(8) = &H9
        PublicKeyArray(9) = &HA
        PublicKeyArray(10) = &HB
        PublicKeyArray(11) = &HC
        PublicKeyArray(12) = &HD
        PublicKeyArray(13) = &HE
        PublicKeyArray(14) = &HF
        PublicKeyArray(15) = &H10

        PrivateKeyArray(0) = &H11
        PrivateKeyArray(1) = &H12
        PrivateKeyArray(2) = &H13
        PrivateKeyArray(3) = &H14
        PrivateKeyArray(4) = &H15
        PrivateKeyArray(5) = &H16
        PrivateKeyArray(6) = &H17
        PrivateKeyArray(7) = &H18
        PrivateKeyArray(8) = &H19
        PrivateKeyArray(9) = &H1A
        PrivateKeyArray(10) = &H1B
        PrivateKeyArray(11) = &H1C
        PrivateKeyArray(12) = &H1D
        PrivateKeyArray(13) = &H1E
        PrivateKeyArray(14) = &H1F
        PrivateKeyArray(15) = &H20

        mvarPublicKeyArray = PublicKeyArray
        mvarPrivateKeyArray = PrivateKeyArray
        mvarDESProvider = New TripleDESCryptoServiceProvider
        mvarUTF8Encoding = New UTF8Encoding

    End Sub

    Public Sub New(ByVal PublicKeyArray() As Byte, ByVal PrivateKeyArray() As Byte)

        mvarPublicKeyArray = PublicKeyArray
        mvarPrivateKeyArray = PrivateKeyArray
        mvarDESProvider = New TripleDESCryptoServiceProvider
        mvarUTF8Encoding = New UTF8Encoding

    End Sub

    Public Sub New(ByVal PublicKey As String, ByVal PrivateKey As String)

        Dim PublicKeyArray() As Byte
        Dim PrivateKeyArray() As Byte
        Dim j As Integer
        Dim l As Integer

        mvarDESProvider = New TripleDESCryptoServiceProvider
        mvarUTF8Encoding = New UTF8Encoding
        PublicKeyArray = mvarUTF8Encoding.GetBytes(PublicKey)
        l = PublicKeyArray.GetLength(0)
        If l < 16 Then
            ReDim Preserve PublicKeyArray(15)
            For j = l - 1 To 15
                PublicKeyArray(j) = CByte(j)
            Next
        End If
        If l > 16 Then ReDim Preserve PublicKeyArray(15)
        mvarPublicKeyArray = PublicKeyArray

        PrivateKeyArray = mvarUTF8Encoding.GetBytes(PrivateKey)
        l = PrivateKeyArray.GetLength(0)
        If l < 16 Then
            ReDim Preserve PrivateKeyArray(15)
            For j = l - 1 To 15
                PrivateKeyArray(j) = CByte(j)
            Next
        End If
        If l > 16 Then ReDim Preserve PrivateKeyArray(15)
        mvarPrivateKeyArray = PrivateKeyArray

    End Sub
#End Region

#Region "Class methods"
    Public Shared Function EncryptData(ByVal InputArray() As Byte, ByRef ErrorInfo As String) As Byte()

        'Defines the value of triple key
        Dim PublicKeyArray(0 To 15) As Byte 'Byte array of length 16
        Dim PrivateKeyArray(0 To 15) As Byte 'Same as above
        Dim DESProvider As TripleDESCryptoServiceProvider
        PublicKeyArray(0) = &H1 'values are arbitary
        PublicKeyArray(1) = &H2
        PublicKeyArray(2) = &H3
        PublicKeyArray(3) = &H4
        PublicKeyArray(4) = &H5
        PublicKeyArray(5) = &H6
        PublicKeyArray(6) = &H7
        PublicKeyArray(7) = &H8
        PublicKeyArray(8) = &H9
        PublicKeyArray(9) = &HA
        PublicKeyArray(10) = &HB
        PublicKeyArray(11) = &HC
        PublicKeyArray(12) = &HD
        PublicKeyArray(13) = &HE
        PublicKeyArray(14) = &HF
        PublicKeyArray(15) = &H10

        PrivateKeyArray(0) = &H11 'If you cross this key the encryption code will not work
        PrivateKeyArray(1) = &H12
        PrivateKeyArray(2) = &H13
        PrivateKeyArray(3) = &H14
        PrivateKeyArray(4) = &H15
        PrivateKeyArray(5) = &H16
        PrivateKeyArray(6) = &H17
        PrivateKeyArray(7) = &H18
        PrivateKeyArray(8) = &H19
        PrivateKeyArray(9) = &H1A
        PrivateKeyArray(10) = &H1B
        PrivateKeyArray(11) = &H1C
        PrivateKeyArray(12) = &H1D
        PrivateKeyArray(13) = &H1E
        PrivateKeyArray(14) = &H1F
        PrivateKeyArray(15) = &H20

        'Creates a new TripleDES object
        DESProvider = New TripleDESCryptoServiceProvider

        'Calls encrypttor object 
        Dim DESEncrypter As ICryptoTransform = DESProvider.CreateEncryptor(PublicKeyArray, PrivateKeyArray)

        'Create a memory stream
        Dim Buffer As New MemoryStream

        'Creates Crypto Stream that transforms a stream using the encryption 
        Dim cs As New CryptoStream(Buffer, DESEncrypter, CryptoStreamMode.Write)

        'Writes the Input Array
        cs.Write(InputArray, 0, InputArray.Length)

        'Ends the writing and clears the buffer
        cs.FlushFinalBlock()
        Buffer.Position = 0 'resets the memory stream position
        Dim OutputArray(0 To CInt(Buffer.Length - 1)) As Byte ' Empty Byte array
        Buffer.Read(OutputArray, 0, OutputArray.Length) 'LoadsMemoryStream to output array

        Buffer.Close() 'closes the memory stream
        cs.Close() 'closes the crypto stream
        Return OutputArray  'Returns the encrypted array of bytes
    End Function

    Public Shared Function DecryptData(ByVal InputArray() As Byte, ByRef ErrorInfo As String) As Byte()
        'Defines the value of triple key
        Dim PublicKeyArray(0 To 15) As Byte 'Byte array of length 16
        Dim PrivateKeyArray(0 To 15) As Byte 'Same as above
        Dim DESProvider As TripleDESCryptoServiceProvider
        PublicKeyArray(0) = &H1 'values are arbitary
        PublicKeyArray(1) = &H2
        PublicKeyArray(2) = &H3
        PublicKeyArray(3) = &H4
        PublicKeyArray(4) = &H5
        PublicKeyArray(5) = &H6
        PublicKeyArray(6) = &H7
        PublicKeyArray(7) = &H8
        PublicKeyArray(8) = &H9
        PublicKeyArray(9) = &HA
        PublicKeyArray(10) = &HB
        PublicKeyArray(11) = &HC
        PublicKeyArray(12) = &HD
        PublicKeyArray(13) = &HE
        PublicKeyArray(14) = &HF
        PublicKeyArray(15) = &H10

        PrivateKeyArray(0) = &H11 'If you cross this key the encryption code will not work
        PrivateKeyArray(1) = &H12
        PrivateKeyArray(2) = &H13
        PrivateKeyArray(3) = &H14
        PrivateKeyArray(4) = &H15
        PrivateKeyArray(5) = &H16
        PrivateKeyArray(6) = &H17
        PrivateKeyArray(7) = &H18
        PrivateKeyArray(8) = &H19
        PrivateKeyArray(9) = &H1A
        PrivateKeyArray(10) = &H1B
        PrivateKeyArray(11) = &H1C
        PrivateKeyArray(12) = &H1D
        PrivateKeyArray(13) = &H1E
        PrivateKeyArray(14) = &H1F
        PrivateKeyArray(15) = &H20

        'Creates a new TripleDES object
        DESProvider = New TripleDESCryptoServiceProvider

        'Calls decryptor object 
        Dim DESDecrypter As ICryptoTransform = DESProvider.CreateDecryptor(PublicKeyArray, PrivateKeyArray)


        'Create a memory stream
        Dim Buffer As New MemoryStream

        'Creates Crypto Stream that transforms a stream using the decryption 
        Dim cs As New CryptoStream(Buffer, DESDecrypter, CryptoStreamMode.Write)

        'Writes the Input Array
        cs.Write(InputArray, 0, InputArray.Length)

        'Ends the writing and clears the buffer
        cs.FlushFinalBlock()
        Buffer.Position = 0 'resets the memory stream position
        Dim OutputArray(0 To CInt(Buffer.Length - 1)) As Byte ' Empty Byte array
        Buffer.Read(OutputArray, 0, OutputArray.Length) 'LoadsMemoryStream to output array

        Buffer.Close() 'closes the memory stream
        cs.Close() 'closes the crypto stream
        Return OutputArray  'Returns the decrypted array of bytes
    End Function

    Public Shared Function EncryptData(ByVal Data As String, ByRef ErrorInfo As String) As String
        'This Function takes a String to encode as the input
        'and returns the encoded string
        Dim PublicKeyArray(0 To 15) As Byte 'Byte array of length 16
        Dim PrivateKeyArray(0 To 15) As Byte 'Same as above
        ErrorInfo = ""
        PublicKeyArray(0) = &H1
        PublicKeyArray(1) = &H2
        PublicKeyArray(2) = &H3
        PublicKeyArray(3) = &H4
        PublicKeyArray(4) = &H5
        PublicKeyArray(5) = &H6
        PublicKeyArray(6) = &H7
        PublicKeyArray(7) = &H8
        PublicKeyArray(8) = &H9
        PublicKeyArray(9) = &HA
        PublicKeyArray(10) = &HB
        PublicKeyArray(11) = &HC
        PublicKeyArray(12) = &HD
        PublicKeyArray(13) = &HE
        PublicKeyArray(14) = &HF
        PublicKeyArray(15) = &H10

        PrivateKeyArray(0) = &H11 'If you cross this key the encryption code will not work
        PrivateKeyArray(1) = &H12
        PrivateKeyArray(2) = &H13
        PrivateKeyArray(3) = &H14
        PrivateKeyArray(4) = &H15
        PrivateKeyArray(5) = &H16
        PrivateKeyArray(6) = &H17
        PrivateKeyArray(7) = &H18
        PrivateKeyArray(8) = &H19
        PrivateKeyArray(9) = &H1A
        PrivateKeyArray(10) = &H1B
        PrivateKeyArray(11) = &H1C
        PrivateKeyArray(12) = &H1D
        PrivateKeyArray(13) = &H1E
        PrivateKeyArray(14) = &H1F
        PrivateKeyArray(15) = &H20
        Dim DESProvider As TripleDESCryptoServiceProvider

        Dim Inputarray As Byte() = (New System.Text.UTF8Encoding).GetBytes(Data)  'a string to a byte array
        'Calls encrypttor object 
        DESProvider = New TripleDESCryptoServiceProvider
        Dim DESEncrypter As ICryptoTransform = DESProvider.CreateEncryptor(PublicKeyArray, PrivateKeyArray)
        'Create a memory stream
        Dim Buffer As New MemoryStream
        'Creates Crypto Stream that transforms a stream using the encryption 
        Dim cs As New CryptoStream(Buffer, DESEncrypter, CryptoStreamMode.Write)
        'Writes the Input Array
        cs.Write(Inputarray, 0, Inputarray.Length)
        'Ends the writing and clears the buffer
        cs.FlushFinalBlock()
        Buffer.Position = 0 'resets the memory stream position
        Dim ArrOutput(0 To CInt(Buffer.Length - 1)) As Byte  'Empty Byte array
        Buffer.Read(ArrOutput, 0, ArrOutput.Length) 'LoadsMemoryStream to output array
        Buffer.Close() 'closes the memory stream
        cs.Close() 'closes the crypto stream
        Return Convert.ToBase64String(ArrOutput) 'Returns the encrypted array of bytes as a formated string
    End Function

    Public Shared Function DecryptData(ByVal Data As String, ByRef ErrorInfo As String) As String

        'This Function takes an encrypted string to Decode as the input
        'and returns the decoded string
        Dim PublicKeyArray(0 To 15) As Byte 'Byte array of length 16
        Dim PrivateKeyArray(0 To 15) As Byte 'Same as above
        ErrorInfo = ""
        PublicKeyArray(0) = &H1 'values are arbitary
        PublicKeyArray(1) = &H2
        PublicKeyArray(2) = &H3
        PublicKeyArray(3) = &H4
        PublicKeyArray(4) = &H5
        PublicKeyArray(5) = &H6
        PublicKeyArray(6) = &H7
        PublicKeyArray(7) = &H8
        PublicKeyArray(8) = &H9
        PublicKeyArray(9) = &HA
        PublicKeyArray(10) = &HB
        PublicKeyArray(11) = &HC
        PublicKeyArray(12) = &HD
        PublicKeyArray(13) = &HE
        PublicKeyArray(14) = &HF
        PublicKeyArray(15) = &H10

        PrivateKeyArray(0) = &H11 'If you cross this key the encryption code will not work
        PrivateKeyArray(1) = &H12
        PrivateKeyArray(2) = &H13
        PrivateKeyArray(3) = &H14
        PrivateKeyArray(4) = &H15
        PrivateKeyArray(5) = &H16
        PrivateKeyArray(6) = &H17
        PrivateKeyArray(7) = &H18
        PrivateKeyArray(8) = &H19
        PrivateKeyArray(9) = &H1A
        PrivateKeyArray(10) = &H1B
        PrivateKeyArray(11) = &H1C
        PrivateKeyArray(12) = &H1D
        PrivateKeyArray(13) = &H1E
        PrivateKeyArray(14) = &H1F
        PrivateKeyArray(15) = &H20
        Dim DESProvider As TripleDESCryptoServiceProvider

        'a string to a byte array
        Dim Inputarray As Byte() = Convert.FromBase64String(Data)
        'Calls decryptor object 
        DESProvider = New TripleDESCryptoServiceProvider
        Dim DESDecrypter As ICryptoTransform = DESProvider.CreateDecryptor(PublicKeyArray, PrivateKeyArray)
        'Create a memory stream
        Dim Buffer As New MemoryStream
        'Creates Crypto Stream that transforms a stream using the decryption 
        Dim cs As New CryptoStream(Buffer, DESDecrypter, CryptoStreamMode.Write)
        'Writes the Input Array
        cs.Write(Inputarray, 0, Inputarray.Length)
        'Ends the writing and clears the buffer
        cs.FlushFinalBlock()
        Buffer.Position = 0 'resets the memory stream position
        Dim ArrOutput(0 To CInt(Buffer.Length - 1)) As Byte

        'Byte array which holds the decrypted value
        Buffer.Read(ArrOutput, 0, ArrOutput.Length) 'LoadsMemoryStream to output array
        Buffer.Close() 'closes the memory stream
        cs.Close() 'closes the crypto stream
        'Returns the decrypted array of bytes
        Return (New System.Text.UTF8Encoding).GetString(ArrOutput)
    End Function

#End Region

#Region "Class Methods"
    Public Function Encrypt(ByVal InputArray() As Byte, ByRef ErrorInfo As String) As Byte()
        Return Transform(InputArray, mvarDESProvider.CreateEncryptor(mvarPublicKeyArray, mvarPrivateKeyArray), ErrorInfo)
    End Function

    Public Function Decrypt(ByVal InputArray() As Byte, ByRef ErrorInfo As String) As Byte()
        Return Transform(InputArray, mvarDESProvider.CreateDecryptor(mvarPublicKeyArray, mvarPrivateKeyArray), ErrorInfo)
    End Function

    Public Function Encrypt(ByVal InputText As String, ByRef ErrorInfo As String) As String
        Dim InputArray() As Byte = mvarUTF8Encoding.GetBytes(InputText)
        Dim OutputArray As Byte() = Transform(InputArray, mvarDESProvider.CreateEncryptor(mvarPublicKeyArray, mvarPrivateKeyArray), ErrorInfo)
        If Not OutputArray Is Nothing Then
            If OutputArray.GetLength(0) > 0 Then
                Return Convert.ToBase64String(OutputArray)
            End If
        End If
        Return ""
    End Function

    Public Function Decrypt(ByVal InputText As String, ByRef ErrorInfo As String) As String
        Dim InputArray() As Byte = Convert.FromBase64String(InputText)
        Dim OutputArray As Byte() = Transform(InputArray, mvarDESProvider.CreateDecryptor(mvarPublicKeyArray, mvarPrivateKeyArray), ErrorInfo)
        If Not OutputArray Is Nothing Then
            If OutputArray.GetLength(0) > 0 Then
                Return mvarUTF8Encoding.GetString(OutputArray)
            End If
        End If
        Return ""
    End Function

    Private Function Transform(ByVal Input As Byte(), ByVal CryptoTransform As ICryptoTransform, ByRef ErrorInfo As String) As Byte()
        ' create the necessary streams
        Dim result As Byte() = Nothing
        Dim stream As CryptoStream = Nothing
        Dim memStream As New MemoryStream
        ' perform the cryptographic transformation
        Try

            stream = New CryptoStream(memStream, CryptoTransform, CryptoStreamMode.Write)

            stream.Write(Input, 0, Input.Length)

            stream.FlushFinalBlock()

            memStream.Position = 0

            ' return the result of the transformation
            ReDim result(0 To CInt(memStream.Length - 1))
            memStream.Read(result, 0, result.Length)
        Catch ex As Exception
            If (ex.InnerException Is Nothing) Then
                ErrorInfo = ex.Message
            Else
                ErrorInfo = ex.InnerException.Message
            End If

        Finally
            ' close the streams
            If memStream IsNot Nothing Then
                memStream.Close()
            End If

            If stream IsNot Nothing Then
                If stream.CanSeek Then
                    stream.Close()
                End If
            End If
        End Try

        Return result

    End Function


#End Region

End Class
End Namespace
