Namespace Math
''' <summary>
''' Shared helpers only; no state is kept between calls.
''' </summary>
Public Class Utilities

    ''' <summary>
    ''' Reverses the two bytes, e.g. &amp;H1234 becomes &amp;H3412. The array is read back reversed,
    ''' so machine byte order does not change the result.
    ''' </summary>
    Public Shared Function SwapShort(ByVal Number As Short) As Short

        Dim bytes1(1) As Byte
        Dim bytes2(1) As Byte
        bytes1 = BitConverter.GetBytes(Number)

        For i As Integer = 0 To 1
            bytes2(i) = bytes1(1 - i)
        Next

        Return BitConverter.ToInt16(bytes2, 0)

    End Function

    ''' <summary>
    ''' Reverses all four bytes, e.g. 1 becomes &amp;H01000000 (16777216) and 128 becomes
    ''' &amp;H80000000, which is Integer.MinValue.
    ''' </summary>
    Public Shared Function SwapInteger(ByVal Number As Integer) As Integer
        Dim bytes1(3) As Byte
        Dim bytes2(3) As Byte

        bytes1 = BitConverter.GetBytes(Number)
        For i As Integer = 0 To 3
            bytes2(i) = bytes1(3 - i)
        Next
        Return BitConverter.ToInt32(bytes2, 0)
    End Function

    ''' <summary>
    ''' The Integer is widened to Long before swapping, so its four sign-extension bytes (all 0 or
    ''' all &amp;HFF) become the low half of the result; 1 gives &amp;H0100000000000000.
    ''' </summary>
    Public Shared Function SwapLong(ByVal Number As Integer) As Long
        Dim bytes1(7) As Byte
        Dim bytes2(7) As Byte

        bytes1 = BitConverter.GetBytes(CLng(Number))
        For i As Integer = 0 To 7
            bytes2(i) = bytes1(7 - i)
        Next
        Return BitConverter.ToInt64(bytes2, 0)
    End Function

    ''' <summary>
    ''' RoundN is read but never assigned. CLng rounds halves to even, so with Decimals 0, 2.5 gives
    ''' 2 and 3.5 gives 4. Mlt is an Integer: Decimals above 9 overflow it, and the Catch returns
    ''' Nothing, which is 0.0 for a Double. A negative Decimals makes Mlt 0, so a finite RoundN
    ''' gives 0/0, which is NaN.
    ''' </summary>
    Public Shared Function RoundNumber(ByRef RoundN As Double, Optional ByVal Decimals As Integer = 2) As Double

        Try
            Dim Mlt As Integer, P As Double
            Mlt = System.Math.Pow(10, Decimals)
            P = CLng(RoundN * Mlt) / Mlt
            Return P
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Angle is in degrees, and only the listed ranges match. Anything else, such as 89.5, a
    ''' negative angle or one above 360, falls through and returns 0. Buiging is the exponent
    ''' shaping the curve: Length 10, Buiging 1 and Angle 45 give 10 - 45*10/90 = 5.
    ''' </summary>
    Private Shared Function XFromAngle(ByVal Angle As Double, ByVal Length As Double, ByVal Buiging As Double) As Double
        Select Case Angle
            Case 0 To 89, 360
                Return Length - ((System.Math.Pow(90 - (Angle Mod 90), Buiging)) * (Length) / System.Math.Pow(90, Buiging))
            Case 90 To 179
                Return Length - ((System.Math.Pow((Angle Mod 90), Buiging)) * (Length) / System.Math.Pow(90, Buiging))
            Case 180 To 269
                Return ((System.Math.Pow(90 - (Angle Mod 90), Buiging)) * (Length) / System.Math.Pow(90, Buiging)) - Length
            Case 270 To 359
                Return ((System.Math.Pow((Angle Mod 90), Buiging)) * (Length) / System.Math.Pow(90, Buiging)) - Length
        End Select
    End Function
    ''' <summary>
    ''' 360 matches the first Case and returns 0 like Angle 0; it never reaches the 270 To 360
    ''' branch. Angle 45, Length 10 and Buiging 1 give 45*10/90 = 5.
    ''' </summary>
    Private Shared Function YFromAngle(ByVal Angle As Double, ByVal Length As Double, ByVal Buiging As Double) As Double
        Select Case Angle
            Case 0 To 89, 360
                Return ((System.Math.Pow((Angle Mod 90), Buiging) * (Length) / System.Math.Pow(90, Buiging)))
            Case 90 To 179
                Return Length - ((System.Math.Pow(90 - (Angle Mod 90), Buiging)) * (Length) / System.Math.Pow(90, Buiging)) + Length
            Case 180 To 269
                Return Length - ((System.Math.Pow((Angle Mod 90), Buiging)) * (Length) / System.Math.Pow(90, Buiging)) + Length
            Case 270 To 360
                Return ((System.Math.Pow(90 - (Angle Mod 90), Buiging)) * (Length) / System.Math.Pow(90, Buiging))
        End Select
    End Function
    ''' <summary>
    ''' IsNumeric also accepts a sign, a decimal point or surrounding spaces, so such characters can
    ''' reach the checks below. Prefix tests run from the most specific down to the catch-all 3.
    ''' Reordering them changes which length rule applies.
    ''' </summary>
    Public Shared Function ValidCard(ByVal CardNumber As String) As Boolean
        'Errors and Omission Excepted
        'Mod 10 (Luhn) test for validating credit card numbers.
        'Returns True or False
        'Also performs format checks, type and length of number
        'AMEX numbers start with 34 or 37 and are 15 digits in length
        'VISA numbers have a prefix of 4, are 16 digits in length (early cards
        '   may be 13)
        'MASTERCARD numbers have a prefix of 51-55, 16 digits in length
        'DISCOVER numbers have a prefix of 6011, are 16 digits in length
        'DINERS pre-August 1993, had a prefix of 36, were 14 digits in length
        'DINERS post-August 1993, have a prefix of 300-305, are 14 digits in
        '   length
        'DINERS CARTE BLANCHE numbers have a prefix of 38, are 14 digits in
        '   length
        'EnRoute numbers have a prefix of 2014 or 2149, are 15 digits in length
        'JCB numbers have a prefix of 3 or 2131 or 1800, are 16 or 15 digits in
        '   length
        Dim CDv() As Integer
        Dim I As Integer
        Dim J As Integer
        Dim Total As Integer
        Dim K As Integer
        ValidCard = False
        'Check CardNumber numeric
        If Not IsNumeric(CardNumber) Then
            ValidCard = False
            Exit Function
        End If
        'Check number of digits and prefix of common card types
        If (CInt(Left(CardNumber, 4)) = 2131) Or (CInt(Left(CardNumber, 4)) = 1800) Then
            If Not (Len(CardNumber) = 15) Then
                ValidCard = False
                Exit Function
            End If
        ElseIf (CInt(Left(CardNumber, 4)) = 2149) Or (CInt(Left(CardNumber, 4)) = 2014) Then
            ' A 15-digit 2014 or 2149 number returns True here without the Mod 10 test. Other
            ' lengths with these prefixes fall through to the Mod 10 test with no length rule.
            If (Len(CardNumber) = 15) Then
                ValidCard = True
                Exit Function
            End If
        ElseIf (CInt(Left(CardNumber, 4)) = 6011) Then
            If Not (Len(CardNumber) = 16) Then
                ValidCard = False
                Exit Function
            End If
        ElseIf (CInt(Left(CardNumber, 3)) >= 300 And CInt(Left(CardNumber, 3)) <= 305) Or
          (CInt(Left(CardNumber, 2)) = 36) Or (CInt(Left(CardNumber, 2)) = 38) Then
            If Not (Len(CardNumber) = 14) Then
                ValidCard = False
                Exit Function
            End If
        ElseIf (CInt(Left(CardNumber, 2)) = 34) Or (CInt(Left(CardNumber, 2)) = 37) Then
            If Not (Len(CardNumber) = 15) Then
                ValidCard = False
                Exit Function
            End If
        ElseIf (CInt(Left(CardNumber, 2)) >= 51 And CInt(Left(CardNumber, 2)) <= 55) Then
            If Not (Len(CardNumber) = 16) Then
                ValidCard = False
                Exit Function
            End If
        ElseIf (CInt(Left(CardNumber, 1)) = 4) Then
            If Not ((Len(CardNumber) = 13) Or (Len(CardNumber) = 16)) Then
                ValidCard = False
                Exit Function
            End If
        ElseIf (CInt(Left(CardNumber, 1)) = 3) Then
            If Not (Len(CardNumber) = 16) Then
                ValidCard = False
                Exit Function
            End If
        Else
            ValidCard = False
            Exit Function
        End If
        'FORMAT CHECKS PASSED, DO THE MOD 10 TEST
        ReDim CDv(Len(CardNumber))
        For I = (Len(CardNumber) - 1) To 1 Step -2
            J = CInt(Mid(CardNumber, I, 1)) * 2
            CDv(I) = J
        Next I
        Total = 0
        If (Len(CardNumber) Mod 2) = 0 Then
            K = 2
        Else
            K = 1
        End If
        For I = K To Len(CardNumber) Step 2
            Total = Total + CInt(Mid(CardNumber, I, 1))
            J = CDv(I - 1)
            If J < 10 Then
                Total = Total + J
            Else
                ' A doubled digit of 10 or more adds its two digits, e.g. 7*2 = 14 adds 1+4 = 5.
                Total = Total + CInt(Left(CStr(J), 1)) + CInt(Right(CStr(J), 1))
            End If
        Next I
        If Not (Total Mod 10 = 0) Then
            ValidCard = False
        Else
            ValidCard = True
        End If
    End Function
    ''' <summary>
    ''' Weights count from the right-most digit, which gets 3, alternating 3 and 1 leftwards.
    ''' For odd lengths, positions 1, 3, 5 and so on get 3. For "12345": (1+3+5)*3
    ''' + (2+4) = 33, the last digit is 3, and the check digit is 10-3 = 7. An empty string gives 0;
    ''' a non-digit character makes CInt throw.
    ''' </summary>
    Public Shared Function Mod10CheckDigit(ByVal Barcode As String) As Integer
        'calculate check digit using MOD 10 method
        'barcode is a numeric string without check digit
        'starting from the right most digit, each alternate
        'number is multiplied by three the others multiplied
        'by 1
        'Errors & omissions excepted!
        Dim MyCheck As Integer
        Dim MyEven As Integer
        Dim C As Integer
        Dim MyString As String
        Dim I As Integer

        Barcode = Trim(Barcode)

        For I = 2 - (Len(Barcode) Mod 2) To Len(Barcode) Step 2
            C = C + CInt(Mid$(Barcode, I, 1))
        Next

        C = C * 3

        I = 0

        For I = 1 + (Len(Barcode) Mod 2) To Len(Barcode) Step 2
            MyEven = MyEven + CInt(Mid$(Barcode, I, 1))
        Next

        MyCheck = C + MyEven

        MyString = CStr(MyCheck)

        ' The last digit of the non-negative total is Total Mod 10. A total ending in 0 must give
        ' 0, not 10.
        I = CInt(Right$(MyString, 1))
        If I = 0 Then
            Mod10CheckDigit = 0
        Else
            Mod10CheckDigit = 10 - I
        End If
    End Function
End Class

End Namespace
