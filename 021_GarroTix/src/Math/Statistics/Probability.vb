' Combination divides Standard.Factorial170(FromN) by the product of its values at SelectR and
' FromN−SelectR; Permutation divides by the FromN−SelectR value alone.
Namespace Math.Statistics
Public Class Probability

    Public Shared Function Combination(ByVal FromN As Long, ByVal SelectR As Long) As Double
        Return Standard.Factorial170(FromN) / (Standard.Factorial170(SelectR) * Standard.Factorial170(FromN - SelectR))
    End Function


    Public Shared Function Permutation(ByVal FromN As Long, ByVal SelectR As Long) As Double
        Return Standard.Factorial170(FromN) / Standard.Factorial170(FromN - SelectR)
    End Function

End Class
End Namespace
