' Turns each distribution type into a fixed display string, and turns text back into a type by
' scanning candidate values. Name is a Select Case over the enum. GetEnumByName walks the values 0
' to 37, calls Name on each, and compares each result with the input after upper-casing both, so
' Name's strings are exactly the text that lookup accepts. GetEnumByAlternativeName makes the same
' scan but compares against every string in the collection that AlternativeNames returns for each
' value. No state is kept between calls, so the lookups can be called in any order and on any
' instance.
Imports GarroTix.Strings

Namespace Math.Statistics
    ''' <summary>
    ''' Maps each Distribution.DistributionTypeEnum value to a display name. The two Get lookups are
    ''' instance members, but they only call the shared properties.
    ''' </summary>
    Public Class DistributionInfo
        ''' <summary>
        ''' A value with no Case here returns an empty string. GetEnumByName matches on these exact
        ''' strings, ignoring case, so changing a spelling changes which input text is accepted.
        ''' </summary>
        Public Shared ReadOnly Property Name(ByVal DistributionType As Distribution.DistributionTypeEnum) As String
            Get
                ' There is no Case Else, so this initial value is what reaches the Return for any
                ' value not listed below.
                Dim lvName As String = ""
                ' Each Case assigns one literal and ends, and Visual Basic never falls through
                ' between Case blocks. A new member needs one more line here, and a second Case
                ' for a value already listed would never be reached, because the first matching
                ' Case wins.
                Select Case DistributionType
                    Case Distribution.DistributionTypeEnum.Bernoulli : lvName = "Bernoulli"
                    Case Distribution.DistributionTypeEnum.Beta : lvName = "Beta"
                    Case Distribution.DistributionTypeEnum.Binomial : lvName = "Binomial"
                    Case Distribution.DistributionTypeEnum.Bradford : lvName = "Bradford"
                    Case Distribution.DistributionTypeEnum.Burr : lvName = "Burr"
                    Case Distribution.DistributionTypeEnum.Cauchy : lvName = "Cauchy"
                    Case Distribution.DistributionTypeEnum.Chi : lvName = "Chi"
                    Case Distribution.DistributionTypeEnum.Cosine : lvName = "Cosine"
                    Case Distribution.DistributionTypeEnum.Discrete : lvName = "Discrete"
                    Case Distribution.DistributionTypeEnum.DoubleGamma : lvName = "Double gamma"
                    Case Distribution.DistributionTypeEnum.Exponential : lvName = "Exponential"
                    Case Distribution.DistributionTypeEnum.ExtremeLB : lvName = "Extreme LB"
                    Case Distribution.DistributionTypeEnum.ExtremeValue : lvName = "Extreme value"
                    Case Distribution.DistributionTypeEnum.F : lvName = "F"
                    Case Distribution.DistributionTypeEnum.Fisk : lvName = "Fisk"
                    Case Distribution.DistributionTypeEnum.FoldedNormal : lvName = "Folded normal"
                    Case Distribution.DistributionTypeEnum.Gamma : lvName = "Gamma"
                    Case Distribution.DistributionTypeEnum.General : lvName = "General"
                    ' No space, unlike the other multi-word names; callers of GetEnumByName must
                    ' pass it without a space.
                    Case Distribution.DistributionTypeEnum.GeneralizedLogistic : lvName = "GeneralizedLogistic"
                    Case Distribution.DistributionTypeEnum.Gompertz : lvName = "Gompertz"
                    ' The hyphen is part of the name, so GetEnumByName accepts "half-normal" in
                    ' any case but returns -1 for "half normal".
                    Case Distribution.DistributionTypeEnum.HalfNormal : lvName = "Half-normal"
                    Case Distribution.DistributionTypeEnum.HyperbolicSecant : lvName = "Hyperbolic secant"
                    Case Distribution.DistributionTypeEnum.InverseNormal : lvName = "Inverse Normal"
                    Case Distribution.DistributionTypeEnum.Laplace : lvName = "Laplace"
                    Case Distribution.DistributionTypeEnum.Logistic : lvName = "Logistic"
                    Case Distribution.DistributionTypeEnum.LogNormal : lvName = "Log-normal"
                    Case Distribution.DistributionTypeEnum.Nakagami : lvName = "Nakagami"
                    Case Distribution.DistributionTypeEnum.Normal : lvName = "Normal"
                    Case Distribution.DistributionTypeEnum.Pareto : lvName = "Paretto"
                    Case Distribution.DistributionTypeEnum.Poisson : lvName = "Poisson"
                    Case Distribution.DistributionTypeEnum.Rayleigh : lvName = "Rayleigh"
                    Case Distribution.DistributionTypeEnum.Reciprocal : lvName = "Reciprocal"
                    Case Distribution.DistributionTypeEnum.Rectangular : lvName = "Rectangular"
                    Case Distribution.DistributionTypeEnum.Semicircular : lvName = "Semicircular"
                    Case Distribution.DistributionTypeEnum.StudentT : lvName = "Student-T"
                    Case Distribution.DistributionTypeEnum.Triangular : lvName = "Triangular"
                    Case Distribution.DistributionTypeEnum.Weinbull : lvName = "Weinbull"
                End Select
                ' This string is what GetEnumByName compares against. For example,
                ' Name(DoubleGamma) gives "Double gamma", and GetEnumByName("DOUBLE GAMMA")
                ' upper-cases both sides to "DOUBLE GAMMA" and returns the integer value of
                ' DoubleGamma.
                Return lvName
            End Get
        End Property
        ''' <summary>
        ''' A new collection is built on every call, so a caller that adds to it does not affect
        ''' later calls.
        ''' </summary>
        Public Shared ReadOnly Property AlternativeNames(ByVal DistributionType As Distribution.DistributionTypeEnum) As StringCollection
            Get
                Dim lvAlternativeNames As New StringCollection
                Return lvAlternativeNames
            End Get
        End Property
        Public Shared ReadOnly Property IsSimmetric(ByVal DistributionType As Distribution.DistributionTypeEnum) As Boolean
            Get
                Select Case DistributionType
                    Case Distribution.DistributionTypeEnum.Bernoulli
                    Case Distribution.DistributionTypeEnum.Beta
                    Case Distribution.DistributionTypeEnum.Binomial
                    Case Distribution.DistributionTypeEnum.Bradford
                    Case Distribution.DistributionTypeEnum.Burr
                    Case Distribution.DistributionTypeEnum.Cauchy
                    Case Distribution.DistributionTypeEnum.Chi
                    Case Distribution.DistributionTypeEnum.Cosine
                    Case Distribution.DistributionTypeEnum.Discrete
                    Case Distribution.DistributionTypeEnum.DoubleGamma
                    Case Distribution.DistributionTypeEnum.Exponential
                    Case Distribution.DistributionTypeEnum.ExtremeLB
                    Case Distribution.DistributionTypeEnum.ExtremeValue
                    Case Distribution.DistributionTypeEnum.F
                    Case Distribution.DistributionTypeEnum.Fisk
                    Case Distribution.DistributionTypeEnum.FoldedNormal
                    Case Distribution.DistributionTypeEnum.Gamma
                    Case Distribution.DistributionTypeEnum.General
                    Case Distribution.DistributionTypeEnum.GeneralizedLogistic
                    Case Distribution.DistributionTypeEnum.Gompertz
                    Case Distribution.DistributionTypeEnum.HalfNormal
                    Case Distribution.DistributionTypeEnum.HyperbolicSecant
                    Case Distribution.DistributionTypeEnum.InverseNormal
                    Case Distribution.DistributionTypeEnum.Laplace
                    Case Distribution.DistributionTypeEnum.Logistic
                    Case Distribution.DistributionTypeEnum.LogNormal
                    Case Distribution.DistributionTypeEnum.Nakagami
                    Case Distribution.DistributionTypeEnum.Normal
                    Case Distribution.DistributionTypeEnum.Pareto
                    Case Distribution.DistributionTypeEnum.Poisson
                    Case Distribution.DistributionTypeEnum.Rayleigh
                    Case Distribution.DistributionTypeEnum.Reciprocal
                    Case Distribution.DistributionTypeEnum.Rectangular
                    Case Distribution.DistributionTypeEnum.Semicircular
                    Case Distribution.DistributionTypeEnum.StudentT
                    Case Distribution.DistributionTypeEnum.Triangular
                    Case Distribution.DistributionTypeEnum.Weinbull
                End Select
            End Get
        End Property

        Public Shared ReadOnly Property IsContinous(ByVal DistributionType As Distribution.DistributionTypeEnum) As Boolean
            Get
                Select Case DistributionType
                    Case Distribution.DistributionTypeEnum.Bernoulli
                    Case Distribution.DistributionTypeEnum.Beta
                    Case Distribution.DistributionTypeEnum.Binomial
                    Case Distribution.DistributionTypeEnum.Bradford
                    Case Distribution.DistributionTypeEnum.Burr
                    Case Distribution.DistributionTypeEnum.Cauchy
                    Case Distribution.DistributionTypeEnum.Chi
                    Case Distribution.DistributionTypeEnum.Cosine
                    Case Distribution.DistributionTypeEnum.Discrete
                    Case Distribution.DistributionTypeEnum.DoubleGamma
                    Case Distribution.DistributionTypeEnum.Exponential
                    Case Distribution.DistributionTypeEnum.ExtremeLB
                    Case Distribution.DistributionTypeEnum.ExtremeValue
                    Case Distribution.DistributionTypeEnum.F
                    Case Distribution.DistributionTypeEnum.Fisk
                    Case Distribution.DistributionTypeEnum.FoldedNormal
                    Case Distribution.DistributionTypeEnum.Gamma
                    Case Distribution.DistributionTypeEnum.General
                    Case Distribution.DistributionTypeEnum.GeneralizedLogistic
                    Case Distribution.DistributionTypeEnum.Gompertz
                    Case Distribution.DistributionTypeEnum.HalfNormal
                    Case Distribution.DistributionTypeEnum.HyperbolicSecant
                    Case Distribution.DistributionTypeEnum.InverseNormal
                    Case Distribution.DistributionTypeEnum.Laplace
                    Case Distribution.DistributionTypeEnum.Logistic
                    Case Distribution.DistributionTypeEnum.LogNormal
                    Case Distribution.DistributionTypeEnum.Nakagami
                    Case Distribution.DistributionTypeEnum.Normal
                    Case Distribution.DistributionTypeEnum.Pareto
                    Case Distribution.DistributionTypeEnum.Poisson
                    Case Distribution.DistributionTypeEnum.Rayleigh
                    Case Distribution.DistributionTypeEnum.Reciprocal
                    Case Distribution.DistributionTypeEnum.Rectangular
                    Case Distribution.DistributionTypeEnum.Semicircular
                    Case Distribution.DistributionTypeEnum.StudentT
                    Case Distribution.DistributionTypeEnum.Triangular
                    Case Distribution.DistributionTypeEnum.Weinbull
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Returns the first enum value from 0 to 37 whose Name matches, ignoring case, or -1 when
        ''' none does. The bound is fixed, so an enum member above 37 is never found.
        ''' </summary>
        Public Function GetEnumByName(ByVal Name As String) As Integer
            ' The loop variable is typed as the enum but counted with integer bounds, so it steps
            ' through every number from 0 to 37, whether or not a member is defined for it. A
            ' number with no Case in Name gets an empty string.
            For lvCount As Distribution.DistributionTypeEnum = 0 To 37
                ' A Nothing Name throws a NullReferenceException here. ToUpper uses the current
                ' culture.
                If DistributionInfo.Name(lvCount).ToUpper = Name.ToUpper Then
                    ' CInt gives the enum's underlying number, so the caller can cast the result
                    ' back to DistributionTypeEnum. The first match wins, so if two values ever
                    ' shared a Name, the lower one would be returned.
                    Return CInt(lvCount)
                End If
            Next
            ' Reached only after all 38 values from 0 to 37 fail to match. Because -1 lies outside
            ' that range, callers can test for it before casting the result back to the enum.
            Return -1

        End Function
        ''' <summary>
        ''' Returns -1 when no type matches.
        ''' </summary>
        Public Function GetEnumByAlternativeName(ByVal Name As String) As Integer
            ' Uses the same fixed 0 to 37 scan as GetEnumByName, so both searches cover the same
            ' set of values and return numbers of the same kind.
            For lvCount As Distribution.DistributionTypeEnum = 0 To 37
                ' AlternativeNames is called once per value, and the collection is held here for
                ' the inner loop instead of being fetched again for each item.
                Dim lvItems As StringCollection = DistributionInfo.AlternativeNames(lvCount)
                ' For a collection with Count 0, the bounds are 0 To -1 and the body never runs,
                ' so that value is skipped without any comparison.
                For lvItemCount As Integer = 0 To lvItems.Count - 1
                    ' Name.ToUpper is evaluated only inside this inner loop, so a Nothing Name
                    ' raises a NullReferenceException only when some collection has items to
                    ' compare. The comparison ignores case using the current culture, as in
                    ' GetEnumByName.
                    If lvItems(lvItemCount).ToUpper = Name.ToUpper Then
                        Return CInt(lvCount)
                    End If
                Next
            Next
            ' Returned when no string in any collection matched. It uses the same -1 result as
            ' GetEnumByName, so callers can handle both lookups alike.
            Return -1
        End Function
    End Class
End Namespace
