Option Explicit On 

Imports System.Math

Namespace Math
''' <summary>Class for performing integer arithmetic on very large numbers.</summary>
<System.CLSCompliant(False)> _
Public Class BigInteger

    Private mvarByteArray() As Byte
    Private mvarOverflow As Boolean
    Private mvarLossOfPrecision As Boolean
    Private mvarCarryBit As Boolean
    Private mvarBitSize As Integer
    Private mvarLastByte As Integer


    'CONSTRUCTOR AND INITIALIZATION ROUTINES

    ''' <summary>Constructor takes one parameter that specifies the size of 
    ''' the number to be stored, in bits. e.g. Dim MyNumber As New BigInteger(256)</summary>
    Public Sub New(ByVal Size As Integer)
        If Size <= 0 Then Throw New Exception("Size argument must be greater than zero")
        ' Size 14 gives mvarLastByte 1: two bytes, with only 6 bits of the top one in use.
        mvarLastByte = (Size - 1) \ 8
        mvarBitSize = Size
        ReDim mvarByteArray(0 To mvarLastByte)
    End Sub

    ''' <summary>Constructor takes 32-bit signed integer</summary>
    Public Sub New(ByVal Size As Integer, ByVal Int As Integer)
        Dim i As Integer
        Dim Source As BigInteger
        mvarLastByte = (Size - 1) \ 8
        ReDim mvarByteArray(0 To mvarLastByte)
        mvarBitSize = Size
        Source = From(Int, mvarBitSize)
        For i = 0 To mvarLastByte
            mvarByteArray(i) = Source.mvarByteArray(i)
        Next i
        ' Only LossOfPrecision is taken from the converted value. Overflow and CarryBit start
        ' False.
        mvarLossOfPrecision = Source.mvarLossOfPrecision
    End Sub

    ''' <summary>Constructor takes 64-bit signed integer</summary>
    Public Sub New(ByVal Size As Integer, ByVal Lng As Long)
        Dim i As Integer
        Dim Source As BigInteger
        mvarLastByte = (Size - 1) \ 8
        ReDim mvarByteArray(0 To mvarLastByte)
        mvarBitSize = Size
        Source = From(Lng, mvarBitSize)
        For i = 0 To mvarLastByte
            mvarByteArray(i) = Source.mvarByteArray(i)
        Next i
        mvarLossOfPrecision = Source.mvarLossOfPrecision
    End Sub

    ''' <summary>Constructor takes double</summary>
    Public Sub New(ByVal Size As Integer, ByVal Dbl As Double)
        Dim i As Integer
        Dim Source As BigInteger
        mvarLastByte = (Size - 1) \ 8
        ReDim mvarByteArray(0 To mvarLastByte)
        mvarBitSize = Size
        Source = From(Dbl, mvarBitSize)
        For i = 0 To mvarLastByte
            mvarByteArray(i) = Source.mvarByteArray(i)
        Next i
        mvarLossOfPrecision = Source.mvarLossOfPrecision
    End Sub

    ''' <summary>Constructor takes unsigned 16-bit integer</summary>
    Public Sub New(ByVal Size As Integer, ByVal UnsignedInt16 As UInt16)
        Dim i As Integer
        Dim Source As BigInteger
        mvarLastByte = (Size - 1) \ 8
        ReDim mvarByteArray(0 To mvarLastByte)
        mvarBitSize = Size
        Source = From(UnsignedInt16, mvarBitSize)
        For i = 0 To mvarLastByte
            mvarByteArray(i) = Source.mvarByteArray(i)
        Next i
        mvarLossOfPrecision = Source.mvarLossOfPrecision
    End Sub

    ''' <summary>Constructor takes unsigned 32-bit integer</summary>
    Public Sub New(ByVal Size As Integer, ByVal UnsignedInt32 As UInt32)
        Dim i As Integer
        Dim Source As BigInteger
        mvarLastByte = (Size - 1) \ 8
        ReDim mvarByteArray(0 To mvarLastByte)
        mvarBitSize = Size
        Source = From(UnsignedInt32, mvarBitSize)
        For i = 0 To mvarLastByte
            mvarByteArray(i) = Source.mvarByteArray(i)
        Next i
        mvarLossOfPrecision = Source.mvarLossOfPrecision
    End Sub

    ''' <summary>Constructor takes unsigned 64-bit integer</summary>
    Public Sub New(ByVal Size As Integer, ByVal UnsignedInt64 As UInt64)
        Dim i As Integer
        Dim Source As BigInteger
        mvarLastByte = (Size - 1) \ 8
        ReDim mvarByteArray(0 To mvarLastByte)
        mvarBitSize = Size
        Source = From(UnsignedInt64, mvarBitSize)
        For i = 0 To mvarLastByte
            mvarByteArray(i) = Source.mvarByteArray(i)
        Next i
        mvarLossOfPrecision = Source.mvarLossOfPrecision
    End Sub

    ''' <summary>Creates a BigInteger object with 32-bit signed integer value (optional size in bits).</summary>
    Public Shared Function From(ByVal Int As Integer, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Bytes() As Byte
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, 32))
        Dim i, j As Integer
        Bytes = BitConverter.GetBytes(Int)
        ' j is the last byte both arrays share. Bytes are little-endian, so byte 0 is least
        ' significant.
        j = IIf(BigNum.mvarLastByte > UBound(Bytes), UBound(Bytes), BigNum.mvarLastByte)
        For i = 0 To j
            BigNum.mvarByteArray(i) = Bytes(i)
        Next i
        BigNum.mvarLossOfPrecision = False
        ' Any nonzero byte dropped by a narrower size counts as lost. From(-1, 16) therefore
        ' yields &HFFFF with LossOfPrecision set.
        If j < UBound(Bytes) Then
            For i = j + 1 To UBound(Bytes)
                If Bytes(i) <> 0 Then
                    BigNum.mvarLossOfPrecision = True
                    Exit For
                End If
            Next i
        End If
        ' A set bit above index mvarBitSize in the partly used top byte is also counted as lost,
        ' before Mask clears it.
        If BigNum.MaxBit > BigNum.mvarBitSize Then BigNum.mvarLossOfPrecision = True
        ' Sign extension: a negative value widened past 4 bytes fills the new high bytes with
        ' &HFF. The unsigned overloads never do this.
        If UBound(Bytes) < BigNum.mvarLastByte And Int < 0 Then
            For i = UBound(Bytes) + 1 To BigNum.mvarLastByte
                BigNum.mvarByteArray(i) = &HFF
            Next i
        End If
        BigNum.Mask()
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger object with 64-bit signed integer value.</summary>
    Public Shared Function From(ByVal Lng As Long, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Bytes() As Byte
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, 64))
        Dim i, j As Integer
        Bytes = BitConverter.GetBytes(Lng)
        j = IIf(BigNum.mvarLastByte > UBound(Bytes), UBound(Bytes), BigNum.mvarLastByte)
        For i = 0 To j
            BigNum.mvarByteArray(i) = Bytes(i)
        Next i
        BigNum.mvarLossOfPrecision = False
        If j < UBound(Bytes) Then
            For i = j + 1 To UBound(Bytes)
                If Bytes(i) <> 0 Then
                    BigNum.mvarLossOfPrecision = True
                    Exit For
                End If
            Next i
        End If
        If BigNum.MaxBit > BigNum.mvarBitSize Then BigNum.mvarLossOfPrecision = True
        If UBound(Bytes) < BigNum.mvarLastByte And Lng < 0 Then
            For i = UBound(Bytes) + 1 To BigNum.mvarLastByte
                BigNum.mvarByteArray(i) = &HFF
            Next i
        End If
        BigNum.Mask()
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger object with double precision floating point value.</summary>
    Public Shared Function From(ByVal Dbl As Double, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Lng As Long
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, 64))
        ' Outside ±2^63 the result is zero with Overflow set.
        If Dbl >= 9223372036854775808.0# Or Dbl <= -9223372036854775808.0# Then
            BigNum.mvarOverflow = True
            Return BigNum
        Else
            ' The implicit conversion rounds to nearest, ties to even, so 2.5 becomes 2.
            Lng = Dbl
            BigNum = BigInteger.From(Lng, Size)
        End If
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger object with 16-bit unsigned integer value.</summary>
    Public Shared Function From(ByVal UnsignedInt16 As UInt16, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Bytes() As Byte
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, 16))
        Dim i, j As Integer
        Bytes = BitConverter.GetBytes(UnsignedInt16)
        j = IIf(BigNum.mvarLastByte > UBound(Bytes), UBound(Bytes), BigNum.mvarLastByte)
        For i = 0 To j
            BigNum.mvarByteArray(i) = Bytes(i)
        Next i
        BigNum.mvarLossOfPrecision = False
        If j < UBound(Bytes) Then
            For i = j + 1 To UBound(Bytes)
                If Bytes(i) <> 0 Then
                    BigNum.mvarLossOfPrecision = True
                    Exit For
                End If
            Next i
        End If
        If BigNum.MaxBit > BigNum.mvarBitSize Then BigNum.mvarLossOfPrecision = True
        BigNum.Mask()
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger object with 32-bit unsigned integer value.</summary>
    Public Shared Function From(ByVal UnsignedInt32 As UInt32, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Bytes() As Byte
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, 32))
        Dim i, j As Integer
        Bytes = BitConverter.GetBytes(UnsignedInt32)
        j = IIf(BigNum.mvarLastByte > UBound(Bytes), UBound(Bytes), BigNum.mvarLastByte)
        For i = 0 To j
            BigNum.mvarByteArray(i) = Bytes(i)
        Next i
        BigNum.mvarLossOfPrecision = False
        If j < UBound(Bytes) Then
            For i = j + 1 To UBound(Bytes)
                If Bytes(i) <> 0 Then
                    BigNum.mvarLossOfPrecision = True
                    Exit For
                End If
            Next i
        End If
        If BigNum.MaxBit > BigNum.mvarBitSize Then BigNum.mvarLossOfPrecision = True
        BigNum.Mask()
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger object with 64-bit unsigned integer value.</summary>
    Public Shared Function From(ByVal UnsignedInt64 As UInt64, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Bytes() As Byte
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, 64))
        Dim i, j As Integer
        Bytes = BitConverter.GetBytes(UnsignedInt64)
        j = IIf(BigNum.mvarLastByte > UBound(Bytes), UBound(Bytes), BigNum.mvarLastByte)
        For i = 0 To j
            BigNum.mvarByteArray(i) = Bytes(i)
        Next i
        BigNum.mvarLossOfPrecision = False
        If j < UBound(Bytes) Then
            For i = j + 1 To UBound(Bytes)
                If Bytes(i) <> 0 Then
                    BigNum.mvarLossOfPrecision = True
                    Exit For
                End If
            Next i
        End If
        If BigNum.MaxBit > BigNum.mvarBitSize Then BigNum.mvarLossOfPrecision = True
        BigNum.Mask()
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger object with a Byte array value.</summary>
    Public Shared Function From(ByVal ByteArray() As Byte, Optional ByVal Size As Integer = 0) As BigInteger
        ' Size here counts bytes, not bits, because the result is multiplied by 8. An empty array
        ' gives size zero, which the constructor rejects.
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, UBound(ByteArray) + 1) * 8)
        Dim i, j As Integer
        j = IIf(BigNum.mvarLastByte > UBound(ByteArray), UBound(ByteArray), BigNum.mvarLastByte)
        For i = 0 To j
            BigNum.mvarByteArray(i) = ByteArray(i)
        Next i
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger object with same value as another BigInteger object.</summary>
    Public Shared Function From(ByVal BigInteger As BigInteger, Optional ByVal Size As Integer = 0) As BigInteger
        ' A wider size zero-extends, with no sign extension. Flags are copied from the source.
        Dim BigNum As New BigInteger(IIf(Size > 0, Size, BigInteger.mvarBitSize))
        Dim i, j As Integer
        j = IIf(BigNum.mvarLastByte > BigInteger.mvarLastByte, BigInteger.mvarLastByte, BigNum.mvarLastByte)
        For i = 0 To j
            BigNum.mvarByteArray(i) = BigInteger.mvarByteArray(i)
        Next i
        BigNum.mvarCarryBit = BigInteger.mvarCarryBit
        BigNum.mvarOverflow = BigInteger.mvarOverflow
        BigNum.mvarLossOfPrecision = BigInteger.mvarLossOfPrecision
        BigNum.Mask()
        Return BigNum
    End Function

    ''' <summary>Creates a BigInteger from a string representation of a number. The string
    ''' can be in decimal, hexadecimal, octal, or binary notation. The notation is determined
    ''' by the proceeding two characters in the string: &H=Hexadecimal, &O=Octal, &B=Binary,
    ''' Otherwise decimal is assumed.</summary>
    Public Shared Function From(ByVal InputString As String, Optional ByVal Size As Integer = 0) As BigInteger
        Dim BitPos As Integer
        Dim n, i, j, ByteIndex As Integer
        Dim Digit, Radix As String
        Dim Num, BigNum, DigitNum As BigInteger
        BigNum = Nothing
        ' And evaluates both sides, so an empty string throws from Substring whatever its length.
        If InputString.Substring(0, 1) = "&" And InputString.Length > 2 Then
            Radix = Trim(InputString.Substring(2).ToLower)
            ' Only o, b and h are recognised after &. Trim and ToLower let upper-case digits and
            ' letters through.
            Select Case InputString.Substring(1, 1).ToLower
                Case "o"    'OCTAL FORMAT
                    n = 0
                    ' n becomes 1 once a character outside the octal digits is met, scanning from
                    ' the right. This shortens the digit count by one and keeps index 0 out of the
                    ' digit loop.
                    For j = Radix.Length - 1 To 0 Step -1
                        Digit = Radix.Substring(j, 1)
                        If Digit.IndexOfAny("01234567") = -1 Then
                            n += 1
                            Exit For
                        End If
                    Next
                    j = (Radix.Length - n) * 3
                    ' The default width is digits * 3 rounded up to whole bytes. "&O777" gives 9
                    ' bits, so 16.
                    i = ((j - 1) \ 8 + 1) * 8
                    BigNum = New BigInteger(IIf(Size > 0, Size, i))
                    Num = New BigInteger(BigNum.mvarBitSize)
                    ' With an explicit Size too small, n is raised to skip the leading digits that
                    ' cannot fit.
                    If j > BigNum.mvarBitSize Then n = (j - BigNum.mvarBitSize) \ 3
                    For j = Radix.Length - 1 To n Step -1
                        If BitPos > BigNum.mvarBitSize Then
                            BigNum.mvarLossOfPrecision = True
                            Exit For
                        End If
                        i = CInt("&O" & Radix.Substring(j, 1))
                        If Not i = 0 Then
                            Num.Clear()
                            ' An octal digit can straddle a byte. A 7 at BitPos 6 becomes 448,
                            ' split into 192 in byte 0 and 1 in byte 1.
                            Num.PutAt(i, BitPos)
                            BigNum = Add(BigNum, Num)
                        End If
                        BitPos += 3
                    Next
                Case "b"    'BINARY FORMAT
                    n = 0
                    For j = Radix.Length - 1 To 0 Step -1
                        Digit = Radix.Substring(j, 1)
                        If Digit.IndexOfAny("01") = -1 Then
                            n += 1
                            Exit For
                        End If
                    Next
                    j = Radix.Length - n
                    i = ((j - 1) \ 8 + 1) * 8
                    BigNum = New BigInteger(IIf(Size > 0, Size, i))
                    ' Loss is flagged only when an explicit Size is smaller than the digit count.
                    If j > IIf(Size > 0, Size, j) Then BigNum.mvarLossOfPrecision = True
                    If j > BigNum.mvarBitSize Then n = j - BigNum.mvarBitSize
                    For j = Radix.Length - 1 To n Step -1
                        ByteIndex = (Radix.Length - 1 - j) \ 8
                        i = (Radix.Length - 1 - j) Mod 8
                        ' Each digit owns a distinct bit, so adding 2 ^ i sets it without any
                        ' carry.
                        If Radix.Substring(j, 1) = "1" Then BigNum.mvarByteArray(ByteIndex) += 2 ^ i
                    Next
                Case "h"    'HEXADECIMAL FORMAT
                    n = 0
                    For j = Radix.Length - 1 To 0 Step -1
                        Digit = Radix.Substring(j, 1)
                        If Digit.IndexOfAny("0123456789abcdef") = -1 Then
                            n += 1
                            Exit For
                        End If
                    Next
                    j = (Radix.Length - n) * 4
                    ' The default width is hex digits * 4 rounded up to whole bytes. "&HABC" gives
                    ' 12 bits, so 16.
                    i = ((j - 1) \ 8 + 1) * 8
                    BigNum = New BigInteger(IIf(Size > 0, Size, i))
                    Num = New BigInteger(BigNum.mvarBitSize)
                    ' As for octal, leading digits that cannot fit an explicit Size are skipped.
                    If j > BigNum.mvarBitSize Then n = (j - BigNum.mvarBitSize) \ 4
                    For j = Radix.Length - 1 To n Step -1
                        If BitPos > BigNum.mvarBitSize Then
                            BigNum.mvarLossOfPrecision = True
                            Exit For
                        End If
                        i = CInt("&H" & Radix.Substring(j, 1))
                        If Not i = 0 Then
                            Num.Clear()
                            Num.PutAt(i, BitPos)
                            BigNum = Add(BigNum, Num)
                        End If
                        BitPos += 4
                    Next
            End Select
        Else    'DECIMAL FORMAT
            j = 0
            For n = InputString.Length - 1 To 0 Step -1
                Digit = InputString.Substring(n, 1)
                If Digit.IndexOfAny("0123456789") = -1 Then
                    j += 1
                    Exit For
                End If
            Next
            ' Allows 3.5 bits per decimal digit, a little more than log2(10). For "255": 3 * 3.5 =
            ' 10.5, stored as 10 by round-half-to-even, then rounded up to 16 bits.
            i = (InputString.Length - j) * 3.5
            n = ((i - 1) \ 8 + 1) * 8
            BigNum = New BigInteger(IIf(Size > 0, Size, n))
            Num = New BigInteger(BigNum.mvarBitSize)
            Dim Number As New BigInteger(BigNum.mvarBitSize)
            Dim BaseNum As New BigInteger(BigNum.mvarBitSize)
            Num.mvarByteArray(0) = 1
            Number.mvarByteArray(0) = 10
            ' Each digit is multiplied by the running power of ten in Num and accumulated.
            For n = InputString.Length - 1 To j Step -1
                i = InputString.Substring(n, 1)
                If Not i = 0 Then
                    DigitNum = From(i, BigNum.mvarBitSize)
                    BigNum = Add(BigNum, Multiply(DigitNum, Num))
                End If
                Num = Multiply(Num, Number)
                ' Once the power of ten truncates to zero in the chosen width, no later digit can
                ' register, so parsing stops with LossOfPrecision set.
                If IsZero(Num) Then
                    BigNum.mvarLossOfPrecision = True
                    Exit For
                End If
            Next
            ' Only a leading '-' is honoured. It is applied as two's complement, NOT plus one,
            ' within the chosen width.
            If InputString.Substring(0, 1) = "-" Then
                BaseNum.mvarByteArray(0) = 1
                BigNum = Add(LogicalNOT(BigNum), BaseNum)
            End If
        End If
        BigNum.Mask()
        Return BigNum
    End Function


    'TYPE CONVERSION ROUTINES

    ''' <summary>Converts BigInteger to a 32-bit signed integer. If there
    ''' is a loss of precision, the LossOfPrecision flag is set. If the original value 
    ''' cannot fit in a 32-bit signed integer, the bit size is decreased until the value fits
    ''' and then the resulting value is converted.</summary>
    Public Function ToInteger() As Integer
        Dim Temp As BigInteger
        ' Truncates to 32 bits with no sign handling. LossOfPrecision is set on this instance, not
        ' the copy, by comparing after zero-extension.
        Temp = From(Me, 32)
        mvarLossOfPrecision = Not IsEqual(Me, Temp)
        Return BitConverter.ToInt32(Temp.mvarByteArray, 0)
    End Function

    ''' <summary>Converts BigInteger to a 64-bit signed integer. If there
    ''' is a loss of precision, the LossOfPrecision flag is set. If the original value 
    ''' cannot fit in a 64-bit signed integer, the bit size is decreased until the value fits
    ''' and then the resulting value is converted.</summary>
    Public Function ToLong() As Long
        Dim Temp As BigInteger
        Temp = From(Me, 64)
        mvarLossOfPrecision = Not IsEqual(Me, Temp)
        Return BitConverter.ToInt64(Temp.mvarByteArray, 0)
    End Function

    ''' <summary>Converts BigInteger to a Double (64-bit floating point). If there
    ''' is a loss of precision, the LossOfPrecision flag is set. If the original value 
    ''' cannot fit in a 64-bit signed integer, the bit size is decreased until the value fits
    ''' and then the resulting value is converted.</summary>
    Public Function ToDouble() As Double
        ' Goes through ToLong, so it inherits the 64-bit truncation and sets the same flag.
        Return ToLong()
    End Function

    ''' <summary>Converts BigInteger to a 16-bit unsigned integer. If there
    ''' is a loss of precision, the LossOfPrecision flag is set. If the original value 
    ''' cannot fit in a 16-bit unsigned integer, the bit size is decreased until the value fits
    ''' and then the resulting value is converted.</summary>
    Public Function ToUInt16() As UInt16
        Dim Temp As BigInteger
        Temp = From(Me, 16)
        mvarLossOfPrecision = Not IsEqual(Me, Temp)
        Return BitConverter.ToUInt16(Temp.mvarByteArray, 0)
    End Function

    ''' <summary>Converts BigInteger to a 32-bit unsigned integer. If there
    ''' is a loss of precision, the LossOfPrecision flag is set. If the original value 
    ''' cannot fit in a 32-bit unsigned integer, the bit size is decreased until the value fits
    ''' and then the resulting value is converted.</summary>
    Public Function ToUInt32() As UInt32
        Dim Temp As BigInteger
        Temp = From(Me, 32)
        mvarLossOfPrecision = Not IsEqual(Me, Temp)
        Return BitConverter.ToUInt32(Temp.mvarByteArray, 0)
    End Function

    ''' <summary>Converts BigInteger to a 64-bit unsigned integer. If there
    ''' is a loss of precision, the LossOfPrecision flag is set. If the original value 
    ''' cannot fit in a 64-bit unsigned integer, the bit size is decreased until the value fits
    ''' and then the resulting value is converted.</summary>
    Public Function ToUInt64() As UInt64
        Dim Temp As BigInteger
        Temp = From(Me, 64)
        mvarLossOfPrecision = Not IsEqual(Me, Temp)
        Return BitConverter.ToUInt64(Temp.mvarByteArray, 0)
    End Function

    ''' <summary>Converts BigInteger to a byte array.</summary>
    Public Function ToByteArray() As Byte()
        Dim i As Integer
        Dim Bytes() As Byte
        ReDim Bytes(0 To mvarLastByte)
        For i = 0 To mvarLastByte
            Bytes(i) = mvarByteArray(i)
        Next i
        Return Bytes
    End Function


    'OUTPUT CONVERSION ROUTINES

    ''' <summary>Converts the BigInteger to a String. The String output is in hexadecimal format.</summary>
    Public Overrides Function ToString() As String
        Return "&H" & ToStringHex()
    End Function

    ''' <summary>Converts BigInteger to a String suitable for display or debugging.
    ''' Returns a hexadecimal representation of the number.</summary>
    Public Function ToStringHex() As String
        Dim i, j, k As Integer
        Dim OutStr As String
        OutStr = ""
        ' Fixed width with leading zeros: (bits - 1) \ 4 + 1 digits, so 14 bits give 4 digits.
        i = (mvarBitSize - 1) \ 4
        For j = 0 To i
            k = GetAt(j * 4, 4)
            If k > 9 Then
                OutStr = Chr(Asc("a") + k - 10) & OutStr
            Else
                OutStr = k & OutStr
            End If
        Next j
        Return OutStr
    End Function

    ''' <summary>Converts BigInteger to a String suitable for display or debugging.
    ''' Returns a binary representation of the number, and can optionally pad 
    ''' at every 8th digit for readability.</summary>
    Public Function ToStringBinary(Optional ByVal Pad As Boolean = False) As String
        Dim i, j As Integer
        Dim OutStr As String
        OutStr = ""
        For i = mvarLastByte To 0 Step -1
            For j = 7 To 0 Step -1
                If CBool(mvarByteArray(i) And 2 ^ j) Then OutStr &= "1" Else OutStr &= "0"
            Next j
            If i <> 0 And Pad Then OutStr &= " "
        Next i
        If Pad Then
            ' With padding there is one space per byte boundary, so bitsize + mvarLastByte
            ' characters are kept. For 14 bits that is 15.
            OutStr = OutStr.Substring(OutStr.Length - (mvarBitSize + mvarLastByte), mvarBitSize + mvarLastByte)
        Else
            OutStr = OutStr.Substring(OutStr.Length - mvarBitSize, mvarBitSize)
        End If
        Return OutStr
    End Function

    ''' <summary>Converts BigInteger to a String suitable for display or debugging.
    ''' Returns an octal representation of the number.</summary>
    Public Function ToStringOctal() As String
        Dim i, j, k As Integer
        Dim OutStr As String
        OutStr = ""
        ' (bits - 1) \ 3 + 1 octal digits, leading zeros kept.
        i = (mvarBitSize - 1) \ 3
        For j = 0 To i
            k = GetAt(j * 3, 3)
            OutStr = k & OutStr
        Next j
        Return OutStr
    End Function

    ''' <summary>Converts BigInteger to a String suitable for display or debugging.
    ''' Returns a decimal representation of the number in unsigned, one's complement,
    ''' or two's complement format. Set Sign=0 for unsigned, Set Sign=1 for one's
    ''' complement, and Set Sign=2 for two's complement.</summary>
    Public Function ToStringDecimal(Optional ByVal Sign As Integer = 2) As String
        Dim i, j, k As Integer
        Dim Negative As Boolean
        Dim Num, Number, BaseNum, Temp As New BigInteger(mvarBitSize)
        Dim OutStr As String
        OutStr = ""
        Number = From(Me)
        Negative = False
        Select Case Sign
            Case 0
            Case 1
                If SignBit() Then
                    Negative = True
                    ' A one's complement magnitude is the plain inversion, so &HFF in 8 bits
                    ' prints "-000".
                    Number = LogicalNOT(Me)
                End If
            Case 2
                If SignBit() Then
                    Negative = True
                    BaseNum.mvarByteArray(0) = 1
                    Number = Add(LogicalNOT(Me), BaseNum)
                End If
            Case Else
                Throw New Exception("Valid Sign arguments are 0=unsigned, 1=1's complement, and 2=2's complement")
        End Select
        ' Digit count is about bits / 3.5 and the result has leading zeros. 8 bits give 3 digits,
        ' so &HFF prints "255" unsigned and "-001" as two's complement.
        i = (mvarBitSize - 1) / 3.5
        Num.mvarByteArray(0) = 10
        For j = 0 To i
            Temp = Modulus(Number, Num)
            k = Temp.mvarByteArray(0)
            OutStr = k & OutStr
            Number = Divide(Number, Num)
        Next j
        If Negative Then OutStr = "-" & OutStr
        Return OutStr
    End Function


    'BIT MANIPULATION STATIC FUNCTIONS

    ''' <summary>Returns the bitwise logical AND of two numbers. Use the optional Size 
    ''' parameter to specify the size of the resulting number, in bits. If Size is omitted
    ''' then the size of the resulting number is equal to the size of the larger of the
    ''' two input numbers. Upon return, if there was a loss of precision then the
    ''' LossOfPrecision flag is set. e.g. MyNumber = LogicalAND(Num1, Num2, 32)</summary>
    Public Shared Function LogicalAND(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        Num.SetSize(IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize)))
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        For i = 0 To Num.mvarLastByte
            Num.mvarByteArray(i) = NumA.mvarByteArray(i) And NumB.mvarByteArray(i)
        Next i
        Return Num
    End Function

    ''' <summary>Returns the bitwise logical OR of two numbers. Use the optional Size
    ''' parameter to specify the size of the resulting number, in bits. If Size is omitted
    ''' then the size of the resulting number is equal to the size of the larger of the
    ''' two input numbers. Upon return, if there was a loss of precision then the
    ''' LossOfPrecision flag is set. e.g. MyNumber = LogicalOR(Num1, Num2, 32)</summary>
    Public Shared Function LogicalOR(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        Num.SetSize(IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize)))
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        For i = 0 To Num.mvarLastByte
            Num.mvarByteArray(i) = NumA.mvarByteArray(i) Or NumB.mvarByteArray(i)
        Next i
        Return Num
    End Function

    ''' <summary>Returns the bitwise logical NOT of a number. Use the optional Size 
    ''' parameter to specify the size of the resulting number, in bits. If Size is omitted
    ''' then the size of the resulting number is equal to the size of the input number.
    ''' Upon return, if there was a loss of precision then the
    ''' LossOfPrecision flag is set. e.g. MyNumber = LogicalNOT(Num1, 32)</summary>
    Public Shared Function LogicalNOT(ByVal ArgumentA As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Num.SetSize(IIf(Size > 0, Size, NumA.mvarBitSize))
        NumA.SetSize(Num.mvarBitSize)
        For i = 0 To Num.mvarLastByte
            ' &HFF minus a byte inverts all its bits. Mask then clears the bits above the width.
            Num.mvarByteArray(i) = &HFF - NumA.mvarByteArray(i)
        Next i
        Num.Mask()
        Return Num
    End Function

    ''' <summary>Returns the bitwise logical Exclusive OR of two numbers. Use the optional Size 
    ''' parameter to specify the size of the resulting number, in bits. If Size is omitted
    ''' then the size of the resulting number is equal to the size of the larger of the
    ''' two input numbers.  Upon return, if there was a loss of precision then the
    ''' LossOfPrecision flag is set. e.g. MyNumber = LogicalXOR(Num1, Num2, 32)</summary>
    Public Shared Function LogicalXOR(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        Num.SetSize(IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize)))
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        For i = 0 To Num.mvarLastByte
            Num.mvarByteArray(i) = NumA.mvarByteArray(i) Xor NumB.mvarByteArray(i)
        Next i
        Return Num
    End Function

    ''' <summary>Returns number shifted left by one bit. Use the optional Size 
    ''' parameter to specify the size of the resulting number, in bits. If Size is omitted
    ''' then the size of the resulting number is equal to the size of the input number.
    ''' Upon return, if there was a loss of precision then the
    ''' LossOfPrecision flag is set. The shift left operation will set the CarryBit if
    ''' the bit-shift causes the most significant bit to be discarded. e.g. MyNumber = ShiftLeft(Num1, 32)</summary>
    Public Shared Function ShiftLeft(ByVal ArgumentA As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i, Temp, CarryBit As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Num.SetSize(IIf(Size > 0, Size, NumA.mvarBitSize))
        NumA.SetSize(Num.mvarBitSize)
        ' The carry is the sign bit before shifting, which is the bit pushed out. Mask drops it
        ' from the partly used top byte.
        Num.mvarCarryBit = NumA.SignBit
        For i = 0 To Num.mvarLastByte
            ' Each byte's top bit carries into the next byte's bit 0. For 8 bits, &H81 becomes
            ' &H02 with CarryBit set.
            Temp = NumA.mvarByteArray(i) * 2 + CarryBit
            Num.mvarByteArray(i) = Temp Mod 256
            CarryBit = Temp \ 256
        Next i
        Num.Mask()
        Return Num
    End Function

    ''' <summary>Returns number shifted right by one bit. Use the optional Size 
    ''' parameter to specify the size of the resulting number, in bits. If Size is omitted
    ''' then the size of the resulting number is equal to the size of the input number.
    ''' Upon return, if there was a loss of precision then the
    ''' LossOfPrecision flag is set. The shift right operation will set the CarryBit if
    ''' the bit-shift causes the least significant bit to be dropped.  e.g. MyNumber = ShiftRight(Num1, 32)</summary>
    Public Shared Function ShiftRight(ByVal ArgumentA As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i, CarryBit As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Num.SetSize(IIf(Size > 0, Size, NumA.mvarBitSize))
        NumA.SetSize(Num.mvarBitSize)
        ' The carry is the bit shifted out at the bottom.
        Num.mvarCarryBit = NumA.mvarByteArray(0) And 1
        For i = Num.mvarLastByte To 0 Step -1
            If i < Num.mvarLastByte Then
                ' Bit 0 of the next higher byte enters bit 7. The top byte gets zero, so the shift
                ' is logical: a negative value is not sign-extended.
                If NumA.mvarByteArray(i + 1) And 1 Then CarryBit = 128 Else CarryBit = 0
            End If
            Num.mvarByteArray(i) = (NumA.mvarByteArray(i) \ 2) Or CarryBit
        Next i
        Return Num
    End Function


    'LOGICAL OPERATION STATIC FUNCTIONS

    ''' <summary>Returns a boolean value indicating whether the number is zero.
    ''' (takes a number as input)</summary>
    Public Shared Function IsZero(ByVal ArgumentA As Object) As Boolean
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        For i = 0 To NumA.mvarLastByte
            If NumA.mvarByteArray(i) Then Return False
        Next i
        Return True
    End Function

    ''' <summary>Returns a boolean value indicating whether the two numbers are the same value.
    ''' (takes a number as input). Automatically resizes the smaller of the two parameters.</summary>
    Public Shared Function IsEqual(ByVal ArgumentA As Object, ByVal ArgumentB As Object) As Boolean
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        ' The narrower operand is zero-extended before comparing, so equal low bytes with a wider
        ' value that has high bits set do not match.
        If NumA.mvarBitSize > NumB.mvarBitSize Then NumB.SetSize(NumA.mvarBitSize)
        If NumB.mvarBitSize > NumA.mvarBitSize Then NumA.SetSize(NumB.mvarBitSize)
        For i = 0 To NumA.mvarLastByte
            If Not NumA.mvarByteArray(i) = NumB.mvarByteArray(i) Then Return False
        Next i
        Return True
    End Function

    ''' <summary>Returns a boolean value indicating whether the first number is less than 
    ''' the second number. Automatically resizes the smaller of the two parameters.</summary>
    Public Shared Function IsLess(ByVal ArgumentA As Object, ByVal ArgumentB As Object) As Boolean
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        If NumA.mvarBitSize > NumB.mvarBitSize Then NumB.SetSize(NumA.mvarBitSize)
        If NumB.mvarBitSize > NumA.mvarBitSize Then NumA.SetSize(NumB.mvarBitSize)
        ' The comparison is unsigned, top byte first. In 8 bits, &HFF (-1 as two's complement) is
        ' greater than 1.
        For i = NumA.mvarLastByte To 0 Step -1
            If NumA.mvarByteArray(i) > NumB.mvarByteArray(i) Then Return False
            If NumA.mvarByteArray(i) < NumB.mvarByteArray(i) Then Return True
        Next i
        Return False
    End Function

    ''' <summary>Returns a boolean value indicating whether the first number is greater than
    ''' the second number. Automatically resizes the smaller of the two parameters.</summary>
    Public Shared Function IsGreater(ByVal ArgumentA As Object, ByVal ArgumentB As Object) As Boolean
        Dim i As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        If NumA.mvarBitSize > NumB.mvarBitSize Then NumB.SetSize(NumA.mvarBitSize)
        If NumB.mvarBitSize > NumA.mvarBitSize Then NumA.SetSize(NumB.mvarBitSize)
        For i = NumA.mvarLastByte To 0 Step -1
            If NumA.mvarByteArray(i) < NumB.mvarByteArray(i) Then Return False
            If NumA.mvarByteArray(i) > NumB.mvarByteArray(i) Then Return True
        Next i
        Return False
    End Function


    'ARITHMETIC STATIC FUNCTIONS

    ''' <summary>Adds two BigInteger objects. The result can fit in the bit size as specified 
    ''' in the optional Size parameter. If Size is not specified then the result will be the size
    ''' of the larger of the two input operands.
    ''' Sets CarryBit if final carry is one. Sets Overflow bit if result overflows bit size specified.</summary>
    Public Shared Function Add(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i, Temp, CarryBit As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        Dim BitSize As Integer = IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize))
        ' The sum is built one byte wider than the result so a carry out of the top bit lands in
        ' the spare byte. For BitSize 14 the buffer is (13 \ 8 + 2) * 8 = 24 bits. The MaxBit test
        ' below catches any bit at or above BitSize before SetSize truncates and masks.
        Num.SetSize(((BitSize - 1) \ 8 + 2) * 8)
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        For i = 0 To Num.mvarLastByte
            Temp = NumA.mvarByteArray(i) + NumB.mvarByteArray(i) + CarryBit
            Num.mvarByteArray(i) = Temp Mod 256
            CarryBit = Temp \ 256
        Next i
        ' Overflow and CarryBit are raised together and only here. Both are otherwise False,
        ' because Num was created fresh and SetSize leaves flags alone.
        If Num.MaxBit + 1 > BitSize Then Num.mvarOverflow = True : Num.mvarCarryBit = True
        Num.SetSize(BitSize)
        Return Num
    End Function

    ''' <summary>Substract ArgumentB from ArgumentA. The result can fit in the bit size as specified 
    ''' in the optional Size parameter. If Size is not specified then the result will be the size
    ''' of the larger of the two input operands.
    ''' Sets CarryBit if final borrow is one. Sets Overflow bit if result overflows bit size specified.</summary>
    Public Shared Function Subtract(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i, Temp, CarryBit As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        Dim BitSize As Integer = IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize))
        Num.SetSize(((BitSize - 1) \ 8 + 2) * 8)
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        For i = 0 To Num.mvarLastByte
            ' When A is below B the borrow runs on through the spare byte and leaves it at &HFF.
            ' The MaxBit test then sets Overflow and CarryBit, and the truncated bytes hold the
            ' two's complement difference. For example, 8-bit 1 - 2 gives &HFF with both flags
            ' set.
            Temp = NumA.mvarByteArray(i) - NumB.mvarByteArray(i) - CarryBit
            If Temp < 0 Then
                Temp += 256
                CarryBit = 1
            Else
                CarryBit = 0
            End If
            Num.mvarByteArray(i) = Temp
        Next i
        If Num.MaxBit + 1 > BitSize Then Num.mvarOverflow = True : Num.mvarCarryBit = True
        Num.SetSize(BitSize)
        Return Num
    End Function

    ''' <summary>Multiplies two BigInteger objects. The result can fit in the bit size as specified 
    ''' in the optional Size parameter. If Size is not specified then the result will be the size
    ''' of the larger of the two input operands.
    ''' Sets Overflow bit if result overflows bit size specified.</summary>
    Public Shared Function Multiply(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i, j, Temp As Integer
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        Dim BitSize As Integer = IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize))
        ' Widened by one byte like Add. A byte product whose position (i + j) lies past this
        ' buffer sets Overflow instead of being added.
        Num.SetSize(((BitSize - 1) \ 8 + 2) * 8)
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        Dim Number As New BigInteger(Num.mvarBitSize)
        ' A zero operand returns the cleared buffer at once.
        If IsZero(NumA) Or IsZero(NumB) Then Return Num
        For i = 0 To NumA.MaxByte
            For j = 0 To NumB.MaxByte
                Temp = NumA.mvarByteArray(i) * NumB.mvarByteArray(j)
                If Not Temp = 0 Then
                    If i + j <= Num.mvarLastByte Then
                        Number.Clear()
                        ' Each byte product is at most 255 * 255 = 65025 and sits on a byte
                        ' boundary, so PutAt's two-byte write holds it.
                        Number.PutAt(Temp, (i + j) * 8)
                        Num = BigInteger.Add(Num, Number)
                    Else
                        Num.mvarOverflow = True
                    End If
                End If
            Next j
        Next i
        If Num.MaxBit + 1 > BitSize Then Num.mvarOverflow = True
        Num.SetSize(BitSize)
        Return Num
    End Function

    ''' <summary>Divides two BigInteger objects. The result can fit in the bit size as specified 
    ''' in the optional Size parameter. If Size is not specified then the result will be the size
    ''' of the larger of the two input operands.</summary>
    Public Shared Function Divide(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i, j, k, Temp, BitSize, MaxByte As Integer
        Dim Remainder As BigInteger
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        BitSize = IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize))
        Num.SetSize(((BitSize - 1) \ 8 + 2) * 8)
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        Dim Count As New BigInteger(Num.mvarBitSize)
        Dim Temp1 As New BigInteger(Num.mvarBitSize)
        Dim Temp2 As BigInteger
        ' A zero divisor returns zero with Overflow set instead of throwing.
        If IsZero(NumB) Then Num.mvarOverflow = True : Return Num
        If IsLess(NumA, NumB) Then
            ' The quotient is zero here; CarryBit marks a nonzero remainder, as it does at the
            ' end.
            If Not IsZero(NumA) Then Num.mvarCarryBit = True
            Return Num
        End If
        Remainder = From(NumA)
        MaxByte = NumB.MaxByte()
        Do
            If IsLess(Remainder, NumB) Then Exit Do
            Temp = Remainder.MaxByte()
            Temp1.Clear()
            ' Temp1 is a window of the remainder's top bytes, as wide as the divisor. If that
            ' window is still below the divisor, the next lower byte is taken as well, and j
            ' records the window's top index.
            For i = 0 To MaxByte
                Temp1.mvarByteArray(i) = Remainder.mvarByteArray(i + Temp - MaxByte)
            Next i
            j = MaxByte
            If IsLess(Temp1, NumB) Then
                For i = 0 To MaxByte + 1
                    Temp1.mvarByteArray(i) = Remainder.mvarByteArray(i + Temp - MaxByte - 1)
                Next i
                j = MaxByte + 1
            End If
            ' Bisection for the quotient byte: start at 128, move by 64, 32 ... 1, then step back
            ' one if k times the divisor still exceeds the window. The result is the largest k
            ' from 0 to 255 whose product fits.
            k = &H80
            Count.Clear()
            For i = 6 To 0 Step -1
                Count.mvarByteArray(0) = k
                Temp2 = Multiply(NumB, Count)
                If IsGreater(Temp2, Temp1) Then
                    k -= 2 ^ i
                Else
                    k += 2 ^ i
                End If
            Next i
            Count.mvarByteArray(0) = k
            Temp2 = Multiply(NumB, Count)
            If IsGreater(Temp2, Temp1) Then k = k - 1
            Temp2.Clear()
            ' The quotient byte belongs at byte position Temp - j, the low byte of the window. For
            ' 768 / 3: the window is byte 1 (value 3), k = 1 at position 1, so the quotient is 256
            ' and the remainder 0.
            Temp2.PutAt(k, (Temp - j) * 8)
            Num = Add(Num, Temp2)
            Count.Clear()
            ' Count holds k * 256 ^ (Temp - j), so the divisor times Count is exactly the part of
            ' the remainder that this quotient byte accounts for.
            Count.mvarByteArray(Temp - j) = k
            Temp2 = Multiply(NumB, Count)
            ' The loop ends once the quotient byte for position 0 has been produced, or earlier
            ' when the remainder drops below the divisor.
            Remainder = Subtract(Remainder, Temp2)
        Loop While (Temp - j) > 0
        ' CarryBit means the division was inexact.
        Num.mvarCarryBit = Not IsZero(Remainder)
        Num.SetSize(BitSize)
        Return Num
    End Function

    ''' <summary>Raises ArgumentA to the power of ArgumentB. The result can fit in the bit size as specified 
    ''' in the optional Size parameter. If Size is not specified then the result will be the size
    ''' of the larger of the two input operands.
    ''' Sets Overflow bit if result overflows bit size specified.</summary>
    Public Shared Function Power(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Dummy As Boolean
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        Dim BitSize As Integer = IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize))
        Num.SetSize(((BitSize - 1) \ 8 + 2) * 8)
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        Dim Base As BigInteger = From(1, Num.mvarBitSize)
        ' A zero exponent gives 1, even when the base is zero.
        If IsZero(NumB) Then Num.mvarByteArray(0) = 1 : Return Num
        If IsZero(NumA) Then Return Num
        Num = From(NumA)
        NumB = Subtract(NumB, Base)
        ' Repeated multiplication: an exponent of e costs e - 1 calls to Multiply, so run time
        ' grows with the exponent's value, not its bit length.
        Do While Not IsZero(NumB)
            Num = Multiply(Num, NumA)
            ' Each Multiply returns a new object with its own flags, so Dummy keeps an overflow
            ' from any intermediate step.
            If Num.mvarOverflow Then Dummy = True
            NumB = Subtract(NumB, Base)
        Loop
        If Dummy Or (Num.MaxBit + 1 > BitSize) Then Num.mvarOverflow = True
        Num.SetSize(BitSize)
        Return Num
    End Function

    ''' <summary>Divides two BigInteger objects and returns the Modulus (remainder of the division operation). The result can fit in the bit size as specified 
    ''' in the optional Size parameter. If Size is not specified then the result will be the size
    ''' of the larger of the two input operands.
    ''' Sets Overflow bit if the divisor is zero.</summary>
    Public Shared Function Modulus(ByVal ArgumentA As Object, ByVal ArgumentB As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim i, j, k, Temp, BitSize, MaxByte As Integer
        Dim Remainder As BigInteger
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Dim NumB As BigInteger = Num.Import(ArgumentB)
        BitSize = IIf(Size > 0, Size, IIf(NumA.mvarBitSize >= NumB.mvarBitSize, NumA.mvarBitSize, NumB.mvarBitSize))
        Num.SetSize(((BitSize - 1) \ 8 + 2) * 8)
        NumA.SetSize(Num.mvarBitSize)
        NumB.SetSize(Num.mvarBitSize)
        Dim Count As New BigInteger(Num.mvarBitSize)
        Dim Temp1 As New BigInteger(Num.mvarBitSize)
        Dim Temp2 As BigInteger
        ' A zero divisor returns zero with Overflow set instead of throwing.
        If IsZero(NumB) Then Num.mvarOverflow = True : Return Num
        ' A dividend smaller than the divisor is its own remainder and is returned as the imported
        ' copy.
        If IsLess(NumA, NumB) Then Return NumA
        Remainder = From(NumA)
        MaxByte = NumB.MaxByte()
        Do
            If IsLess(Remainder, NumB) Then Exit Do
            Temp = Remainder.MaxByte()
            Temp1.Clear()
            For i = 0 To MaxByte
                Temp1.mvarByteArray(i) = Remainder.mvarByteArray(i + Temp - MaxByte)
            Next i
            j = MaxByte
            If IsLess(Temp1, NumB) Then
                For i = 0 To MaxByte + 1
                    Temp1.mvarByteArray(i) = Remainder.mvarByteArray(i + Temp - MaxByte - 1)
                Next i
                j = MaxByte + 1
            End If
            k = &H80
            Count.Clear()
            For i = 6 To 0 Step -1
                Count.mvarByteArray(0) = k
                Temp2 = Multiply(NumB, Count)
                If IsGreater(Temp2, Temp1) Then
                    k -= 2 ^ i
                Else
                    k += 2 ^ i
                End If
            Next i
            Count.mvarByteArray(0) = k
            Temp2 = Multiply(NumB, Count)
            If IsGreater(Temp2, Temp1) Then k = k - 1
            ' Same byte-at-a-time long division as Divide, but only the remainder is kept.
            Count.Clear()
            Count.mvarByteArray(Temp - j) = k
            Temp2 = Multiply(NumB, Count)
            Remainder = Subtract(Remainder, Temp2)
        Loop While (Temp - j) > 0
        Remainder.SetSize(BitSize)
        Return Remainder
    End Function

    ''' <summary>Returns the square root of the number. The result can fit in the bit size as specified 
    ''' in the optional Size parameter. If Size is not specified then the result will be the size
    ''' of the input number. If there was a loss of precision then the
    ''' LossOfPrecision flag is set. e.g. MyNumber = SquareRoot(Num, 32)
    ''' Sets CarryBit if final carry is one.</summary>
    Public Shared Function SquareRoot(ByVal ArgumentA As Object, Optional ByVal Size As Integer = 0) As BigInteger
        Dim Num As New BigInteger(8)    'INITIALIZE AN A FEW BYTES FOR THE FOLLOWING TEMPORARY VARS
        Dim NumA As BigInteger = Num.Import(ArgumentA)
        Num.SetSize(IIf(Size > 0, Size, NumA.mvarBitSize))
        NumA.SetSize(Num.mvarBitSize)
        Dim Count As New BigInteger(Num.mvarBitSize)
        ' Zero input returns zero with Overflow set.
        If IsZero(NumA) Then Num.mvarOverflow = True : Return Num
        Num = From(NumA)
        Count.mvarByteArray(0) = 1
        ' Newton iteration x = (x + n / x) / 2, starting from n and stopping once x no longer
        ' exceeds n / x. For n = 10: x goes 10, 5, 3, and then 10 - 3 * 3 = 1 sets CarryBit.
        Do While IsGreater(Num, Count)
            Count = Divide(NumA, Num)
            Num = ShiftRight(Add(Num, Count, NumA.mvarBitSize + 1))
            Num.SetSize(NumA.mvarBitSize)
        Loop
        Count = Subtract(NumA, Multiply(Num, Num))
        ' CarryBit is set when the input is not a perfect square.
        Num.mvarCarryBit = Not IsZero(Count)
        Return Num
    End Function


    'PROPERTIES (read-only)

    ''' <summary>Indicates that the result of an arithmetical operation
    ''' produced a number that is outside the bound of the bit size specified</summary>
    Public ReadOnly Property Overflow() As Boolean
        Get
            Overflow = mvarOverflow
        End Get
    End Property

    ''' <summary>Indicates whether the most significant (sign) bit of the number is set.</summary>
    Public ReadOnly Property IsNegative() As Boolean
        Get
            Return SignBit()
        End Get
    End Property

    ''' <summary>Indicates that the result of an arithmetic operation
    ''' produced a number that lost significant digits for the bit-size 
    ''' specified.</summary>
    Public ReadOnly Property LossOfPrecision() As Boolean
        Get
            LossOfPrecision = mvarLossOfPrecision
        End Get
    End Property

    ''' <summary>Flag that indictes a carry or borrow after an add or subtract
    ''' operation; or the bit shifted out when shifting left or right; or
    ''' if the result of a Square Root. operation is not an integer. </summary>
    Public ReadOnly Property CarryBit() As Boolean
        Get
            CarryBit = mvarCarryBit
        End Get
    End Property

    ''' <summary>The size (in bits) of the BigInteger object.</summary>
    Public ReadOnly Property GetSize() As Integer
        Get
            Return mvarBitSize
        End Get
    End Property

    ''' <summary>Returns the location of the most significant bit that is set.
    ''' If no bits are set, then zero is returned.</summary>
    Public ReadOnly Property MaxBit() As Integer
        Get
            ' Returns a bit index, so both zero and one give 0. Callers test MaxBit + 1 > size,
            ' where that makes no difference.
            Dim i, j As Integer
            For i = mvarLastByte To 0 Step -1
                For j = 7 To 0 Step -1
                    If mvarByteArray(i) And 2 ^ j Then Return i * 8 + j
                Next j
            Next i
            Return 0
        End Get
    End Property


    'SPECIAL STATIC FUNCTIONS THAT CREATE MASKS FOR NUMBERS

    ''' <summary>Creates a mask with only the sign bit set, 100...000B e.g. Dim MyMask As BigInteger = MakeSignMask(6, 14)</summary>
    Public Shared Function MakeSignMask(ByVal MaskSize As Integer, ByVal Size As Integer) As BigInteger
        Dim i, n, x As Integer
        Dim mask As New BigInteger(Size)
        ' The mask's top bit is MaskSize - 1, so MaskSize must not exceed Size. MakeSignMask(6,
        ' 14) sets bit 5 (&H20).
        n = (MaskSize - 1) \ 8
        x = 2 ^ ((MaskSize - 1) Mod 8)
        For i = 0 To n - 1
            mask.mvarByteArray(i) = 0
        Next i
        mask.mvarByteArray(n) = x
        Return mask
    End Function

    ''' <summary>Creates a mask with all bits of the word set, 111...111B e.g. Dim MyMask As BigInteger = MakeWordMask(6, 14)</summary>
    Public Shared Function MakeWordMask(ByVal MaskSize As Integer, ByVal Size As Integer) As BigInteger
        Dim i, n, x As Integer
        Dim mask As New BigInteger(Size)
        n = (MaskSize - 1) \ 8
        ' All MaskSize low bits are set: for 6 bits, 2 ^ 5 * 2 - 1 = 63.
        x = (2 ^ ((MaskSize - 1) Mod 8) * 2) - 1
        For i = 0 To n - 1
            mask.mvarByteArray(i) = &HFF
        Next i
        mask.mvarByteArray(n) = x
        Return mask
    End Function


    'INSTANCE METHODS

    ''' <summary>Change the size of the BigInteger object.</summary>
    Public Sub SetSize(ByVal Size As Integer)
        mvarLastByte = (Size - 1) \ 8
        ' ReDim Preserve keeps the low bytes. Widening zero-fills, narrowing drops high bytes and
        ' Mask clears the excess bits; flags are left unchanged.
        ReDim Preserve mvarByteArray(0 To mvarLastByte)
        mvarBitSize = Size
        Mask()
    End Sub

    ''' <summary>Splits the number in half. e.g. MyNumber.Split(LeftPart, RightPart)</summary>
    Public Sub Split(ByRef LeftPart As BigInteger, ByRef RightPart As BigInteger)
        Dim i, j, MidByte As Integer
        Dim Num As BigInteger
        If mvarBitSize Mod 2 Then Throw New Exception("Bits not divisible by two")
        ' Both parts must already exist and are resized in place. RightPart takes the low half and
        ' LeftPart the high half.
        MidByte = mvarBitSize / 2
        j = (MidByte - 1) \ 8
        RightPart.SetSize(MidByte)
        LeftPart.SetSize(MidByte)
        For i = 0 To j
            RightPart.mvarByteArray(i) = mvarByteArray(i)
        Next i
        RightPart.Mask()
        ' Dividing by 2 ^ MidByte moves the high half down to bit 0.
        Dim Divisor As New BigInteger(mvarBitSize)
        Divisor.PutAt(1, MidByte)
        Num = Divide(Me, Divisor)
        For i = 0 To j
            LeftPart.mvarByteArray(i) = Num.mvarByteArray(i)
        Next i
        LeftPart.Mask()
    End Sub

    ''' <summary>Combines two half-sized numbers into a single number that is the
    ''' bit-wise summation of both parts. e.g. MyNumber.Combine(LeftPart, RightPart)</summary>
    Public Sub Combine(ByVal LeftPart As BigInteger, ByVal RightPart As BigInteger)
        Dim i As Integer
        If Not LeftPart.mvarBitSize = RightPart.mvarBitSize Then Throw New Exception("Bits sizes do not match")
        SetSize(LeftPart.mvarBitSize * 2)
        Clear()
        For i = 0 To RightPart.MaxByte()
            mvarByteArray(i) = RightPart.mvarByteArray(i)
        Next i
        ' Multiplying by 2 ^ bits moves LeftPart into the upper half, and it is ORed over
        ' RightPart.
        Dim Shift As New BigInteger(mvarBitSize)
        Shift.PutAt(1, LeftPart.mvarBitSize)
        Dim Num As BigInteger = Multiply(LeftPart, Shift, mvarBitSize)
        For i = 0 To Num.MaxByte()
            mvarByteArray(i) = mvarByteArray(i) Or Num.mvarByteArray(i)
        Next i
    End Sub

    ''' <summary>Returns the sum of the number of bits that are set in the number. Perform carry
    ''' operations before using this method.</summary>
    Public Function SumBits() As Integer
        Dim i, j As Integer
        For i = mvarLastByte To 0 Step -1
            For j = 7 To 0 Step -1
                ' The function name is the accumulator, starting at 0.
                If mvarByteArray(i) And 2 ^ j Then SumBits += 1
            Next j
        Next i
    End Function


    'INTERNAL FUNCTIONS

    Private Function Import(ByVal obj As Object) As BigInteger
        Dim Temp As String
        Dim Temp1 As BigInteger
        ' Dispatch is on the runtime type name. Each argument becomes a fresh BigInteger, so
        ' callers may resize the copy without touching the caller's object. A Nothing argument
        ' fails at GetType. An expression such as 2 ^ n is a Double in VB, so it goes through
        ' From(Double) and its 2^63 limit.
        Temp = obj.GetType.Name
        Select Case Temp
            Case "Int32"
                Temp1 = From(CInt(obj), 0)
            Case "Int64"
                Temp1 = From(CLng(obj), 0)
            Case "Double"
                Temp1 = From(CDbl(obj), 0)
            Case "String"
                Temp1 = From(CStr(obj), 0)
            Case "UInt16"
                Temp1 = From(CUShort(obj), 0)
            Case "UInt32"
                Temp1 = From(CUInt(obj), 0)
            Case "UInt64"
                Temp1 = From(CULng(obj), 0)
            Case "BigInteger"
                Temp1 = From(CType(obj, BigInteger), 0)
            Case Else
                Throw New Exception("Conversion from type " & Temp & " is not supported")
        End Select
        Return Temp1
    End Function

    ''' <summary>
    ''' Clears the flags as well as the bytes, so a reused temporary starts without stale Overflow
    ''' or CarryBit.
    ''' </summary>
    Private Sub Clear()
        Dim i As Integer
        For i = 0 To mvarLastByte
            mvarByteArray(i) = 0
        Next i
        mvarCarryBit = False
        mvarOverflow = False
        mvarLossOfPrecision = False
    End Sub

    ''' <summary>
    ''' Returns the index of the highest nonzero byte, or 0 for zero.
    ''' </summary>
    Private Function MaxByte() As Integer
        Dim i As Integer
        For i = mvarLastByte To 0 Step -1
            If mvarByteArray(i) Then Return i
        Next i
        Return 0
    End Function

    ''' <summary>
    ''' Overwrites, never adds, so callers Clear the target first. At most two bytes are written, so
    ''' i * 2 ^ (Location Mod 8) must stay below 65536. A spill past the last byte sets Overflow.
    ''' </summary>
    Private Sub PutAt(ByVal i As Integer, ByVal Location As Integer)
        Dim Temp As Long
        Dim j, k As Integer
        k = Location \ 8
        j = Location Mod 8
        Temp = i * 2 ^ j
        mvarByteArray(k) = Temp Mod 256
        If Temp > 255 Then
            If k < mvarLastByte Then
                mvarByteArray(k + 1) = Temp \ 256
            Else
                mvarOverflow = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a 16-bit window so a field that crosses a byte boundary is assembled. For example,
    ''' Location 6 with Length 3 takes bits 6 to 8 from bytes 0 and 1. On the last byte only 8 bits
    ''' are available.
    ''' </summary>
    Private Function GetAt(ByVal Location As Integer, ByVal Length As Integer) As Integer
        Dim i, j, k As Integer
        i = Location \ 8
        j = Location Mod 8
        If i < mvarLastByte Then
            k = mvarByteArray(i) + mvarByteArray(i + 1) * 256
        Else
            k = mvarByteArray(i)
        End If
        Return (k \ 2 ^ j) Mod 2 ^ Length
    End Function

    Private Sub Mask()
        Dim i As Integer
        ' Widths that are a multiple of 8 use the whole top byte and need no masking.
        If mvarBitSize = (mvarLastByte + 1) * 8 Then Exit Sub
        ' Keeps only the bits of the top byte that lie inside the width. For 14 bits: 2 ^ (13 Mod
        ' 8) * 2 - 1 = 63.
        i = 2 ^ ((mvarBitSize - 1) Mod 8) * 2 - 1
        mvarByteArray(mvarLastByte) = mvarByteArray(mvarLastByte) And i
    End Sub

    Private Function SignBit() As Boolean
        Dim i As Integer
        ' The sign bit is the top bit of the width, not of the byte. For 14 bits that is bit 5 of
        ' byte 1 (value 32).
        i = 2 ^ ((mvarBitSize - 1) Mod 8)
        If mvarByteArray(mvarLastByte) And i Then Return True Else Return False
    End Function

End Class
End Namespace
