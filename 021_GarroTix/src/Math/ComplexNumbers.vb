' Provides complex-number arithmetic on a value structure of real and imaginary parts, through
' shared functions that take structures by value and return new ones. Argument calls Modulo to
' normalise each part before taking inverse sine and cosine, so the two functions must stay
' consistent.
Namespace Math
Public Class ComplexNumbers
	Public Const PI As Double = System.Math.PI

	Public Structure ComplexNumber
		Dim RealPart As Double
		Dim ImaginaryPart As Double
	End Structure

	Public Shared Function Add(ByVal a As ComplexNumber, ByVal b As ComplexNumber) As ComplexNumber
		Add.RealPart = a.RealPart + b.RealPart
		Add.ImaginaryPart = a.ImaginaryPart + b.ImaginaryPart
	End Function

	Public Shared Function Multiply(ByVal a As ComplexNumber, ByVal b As ComplexNumber) As ComplexNumber
		' Uses (a+bi)(c+di) = (ac-bd) + (ad+bc)i; for example, (1+2i)(3+4i) gives 3-8 = -5 and 4+6
		' = 10, so the result is -5+10i.
		Multiply.RealPart = a.RealPart * b.RealPart - a.ImaginaryPart * b.ImaginaryPart
		Multiply.ImaginaryPart = a.RealPart * b.ImaginaryPart + a.ImaginaryPart * b.RealPart
	End Function

	Public Shared Function Conjugate(ByVal a As ComplexNumber) As ComplexNumber
		Conjugate.RealPart = a.RealPart
		Conjugate.ImaginaryPart = -a.ImaginaryPart
	End Function

	Public Shared Function Modulo(ByVal a As ComplexNumber) As Double
		' For 3+4i this is the square root of 9+16, which is 5.
		Modulo = System.Math.Sqrt(System.Math.Pow(a.RealPart, 2) + System.Math.Pow(a.ImaginaryPart, 2))
	End Function

	Public Shared Function Argument(ByVal a As ComplexNumber) As Double
		' To perform the simplest thing radians are returned
		If a.RealPart = 0 And a.ImaginaryPart = 0 Then Argument = -10 : Exit Function

		' Sine and cosine each give two candidate angles. The argument is the one they agree on most closely
		' after wrapping into (-PI, PI].
		Dim r(3) As Double
		' For -1+0i the candidates are 0, PI, PI and -PI; the pair PI and PI differ by 0, so PI is
		' returned.
		r(0) = System.Math.Asin(a.ImaginaryPart / Modulo(a))
		r(1) = PI - r(0)
		r(2) = System.Math.Acos(a.RealPart / Modulo(a))
		r(3) = -1 * r(2)
		Dim i As Integer
		For i = 0 To 3
			Do While r(i) > PI
				r(i) = r(i) - 2 * PI
			Loop
			Do While r(i) < -PI
				r(i) = r(i) + 2 * PI
			Loop
		Next i
		Dim d As Double = Double.MaxValue
		Dim j As Integer
		For i = 0 To 1
			For j = 2 To 3
				If System.Math.Abs(r(i) - r(j)) < d Then d = System.Math.Abs(r(i) - r(j)) : Argument = r(i)
			Next j
		Next i
	End Function
End Class
End Namespace
