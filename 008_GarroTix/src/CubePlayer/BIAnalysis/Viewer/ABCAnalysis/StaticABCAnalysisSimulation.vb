' Holds, for six segments A to F, an input value, a number and a whole-percent contribution, plus
' two sums, and derives display figures from them on every read. A caller sets RunningSum and the
' SegmentValue properties and then reads PercentageA to PercentageF or their formatted strings;
' ContributionPercentage_A instead combines RunningSum with SegmentContribution_A. Nothing is
' cached, so a setter takes effect on the next getter call and no refresh step is needed. Clone
' gives an independent copy that can be edited while the source stays unchanged. Reset zeroes the
' inputs so that every derived figure reads as 0 until new values are set.
Imports GarroTix.BIAnalysis

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    ''' <summary>
    ''' Segment settings and results for A to F: counts, contributions, values and the sums they are
    ''' measured against. Every field is a number or an enum value, so two instances never share
    ''' state.
    ''' </summary>
    Public Class StaticABCAnalysisSimulation

        Private mvarParentSum As Double = 0.0
        ''' <summary>
        ''' RunningSum is the divisor for PercentageA to PercentageF and the multiplicand for
        ''' ContributionPercentage_A, so one assignment here changes all seven derived figures at
        ''' once.
        ''' </summary>
        Private mvarRunningSum As Double = 0.0
        ''' <summary>
        ''' No range check is made on segment values, so a negative value or one above RunningSum
        ''' passes straight through: 150 against 100 gives 1.5, shown as "150.00%".
        ''' </summary>
        Private mvarSegmentValue_A As Double = 0.0
        Private mvarSegmentValue_B As Double = 0.0
        Private mvarSegmentValue_C As Double = 0.0
        Private mvarSegmentValue_D As Double = 0.0
        Private mvarSegmentValue_E As Double = 0.0
        Private mvarSegmentValue_F As Double = 0.0
        ''' <summary>
        ''' The segment numbers are only stored, cleared by Reset and copied by Clone; no derived
        ''' property in this class reads them.
        ''' </summary>
        Private mvarSegmentNumber_A As Int32 = 0
        Private mvarSegmentNumber_B As Int32 = 0
        Private mvarSegmentNumber_C As Int32 = 0
        Private mvarSegmentNumber_D As Int32 = 0
        Private mvarSegmentNumber_E As Int32 = 0
        Private mvarSegmentNumber_F As Int32 = 0
        ''' <summary>
        ''' Only the A contribution feeds a derived property here (ContributionPercentage_A); the B
        ''' to F contributions are stored, cleared and copied but read by nothing else in this
        ''' class.
        ''' </summary>
        Private mvarSegmentContribution_A As Int32 = 0
        Private mvarSegmentContribution_B As Int32 = 0
        Private mvarSegmentContribution_C As Int32 = 0
        Private mvarSegmentContribution_D As Int32 = 0
        Private mvarSegmentContribution_E As Int32 = 0
        Private mvarSegmentContribution_F As Int32 = 0
        ''' <summary>
        ''' SegmentMember values have no setter. Clone copies them from its source.
        ''' </summary>
        Private mvarSegmentMember_A As Int32 = 0
        Private mvarSegmentMember_B As Int32 = 0
        Private mvarSegmentMember_C As Int32 = 0
        Private mvarSegmentMember_D As Int32 = 0
        Private mvarSegmentMember_E As Int32 = 0
        Private mvarSegmentMember_F As Int32 = 0
        ''' <summary>
        ''' Starts as the enum's zero value and keeps whatever the Simulation setter last assigned;
        ''' Reset leaves it alone.
        ''' </summary>
        Private mvarSimulation As GarroTix.BIAnalysis.ABC.SimulationType = 0


        ''' <summary>
        ''' A field-by-field copy. All fields are value types, so the clone and its source change
        ''' independently afterwards.
        ''' </summary>
        Public Function Clone() As StaticABCAnalysisSimulation

            ' The new instance begins with the field initializers, but every field is then
            ' overwritten from the source, so the result does not depend on those initial values.
            ' A field added to the class must also be copied here, or clones silently get its
            ' default.
            Dim NewSimulation As StaticABCAnalysisSimulation = New StaticABCAnalysisSimulation

            NewSimulation.mvarParentSum = mvarParentSum
            NewSimulation.mvarRunningSum = mvarRunningSum
            NewSimulation.mvarSegmentValue_A = mvarSegmentValue_A
            NewSimulation.mvarSegmentValue_B = mvarSegmentValue_B
            NewSimulation.mvarSegmentValue_C = mvarSegmentValue_C
            NewSimulation.mvarSegmentValue_D = mvarSegmentValue_D
            NewSimulation.mvarSegmentValue_E = mvarSegmentValue_E
            NewSimulation.mvarSegmentValue_F = mvarSegmentValue_F
            NewSimulation.mvarSegmentNumber_A = mvarSegmentNumber_A
            NewSimulation.mvarSegmentNumber_B = mvarSegmentNumber_B
            NewSimulation.mvarSegmentNumber_C = mvarSegmentNumber_C
            NewSimulation.mvarSegmentNumber_D = mvarSegmentNumber_D
            NewSimulation.mvarSegmentNumber_E = mvarSegmentNumber_E
            NewSimulation.mvarSegmentNumber_F = mvarSegmentNumber_F
            NewSimulation.mvarSegmentContribution_A = mvarSegmentContribution_A
            NewSimulation.mvarSegmentContribution_B = mvarSegmentContribution_B
            NewSimulation.mvarSegmentContribution_C = mvarSegmentContribution_C
            NewSimulation.mvarSegmentContribution_D = mvarSegmentContribution_D
            NewSimulation.mvarSegmentContribution_E = mvarSegmentContribution_E
            NewSimulation.mvarSegmentContribution_F = mvarSegmentContribution_F


            ' Reset does not clear the member fields, so a clone of a reset instance still carries
            ' its source's member values.
            NewSimulation.mvarSegmentMember_A = mvarSegmentMember_A
            NewSimulation.mvarSegmentMember_B = mvarSegmentMember_B
            NewSimulation.mvarSegmentMember_C = mvarSegmentMember_C
            NewSimulation.mvarSegmentMember_D = mvarSegmentMember_D
            NewSimulation.mvarSegmentMember_E = mvarSegmentMember_E
            NewSimulation.mvarSegmentMember_F = mvarSegmentMember_F
            ' Copying the simulation type keeps the clone in the same mode as its source without a
            ' separate call to the Simulation setter.
            NewSimulation.mvarSimulation = mvarSimulation

            Return NewSimulation

        End Function

        Public ReadOnly Property SegmentMember_A() As Int32
            Get
                Return mvarSegmentMember_A
            End Get
        End Property
        Public ReadOnly Property SegmentMember_B() As Int32
            Get
                Return mvarSegmentMember_B
            End Get
        End Property
        Public ReadOnly Property SegmentMember_C() As Int32
            Get
                Return mvarSegmentMember_C
            End Get
        End Property
        Public ReadOnly Property SegmentMember_D() As Int32
            Get
                Return mvarSegmentMember_D
            End Get
        End Property
        Public ReadOnly Property SegmentMember_E() As Int32
            Get
                Return mvarSegmentMember_E
            End Get
        End Property
        Public ReadOnly Property SegmentMember_F() As Int32
            Get
                Return mvarSegmentMember_F
            End Get
        End Property

        ''' <summary>
        ''' Plain storage with no validation: any value of the enum type is accepted, including a
        ''' numeric value cast to it that names no member.
        ''' </summary>
        Public Property Simulation() As GarroTix.BIAnalysis.ABC.SimulationType
            Get
                Return mvarSimulation
            End Get
            Set(ByVal value As GarroTix.BIAnalysis.ABC.SimulationType)
                mvarSimulation = value
            End Set
        End Property

        ''' <summary>
        ''' Copied from the measure's DescriptiveStatistics total. No percentage in this class
        ''' divides by it.
        ''' </summary>
        Public Property ParentSum() As Double
            Get
                Return mvarParentSum
            End Get
            Set(ByVal Value As Double)
                mvarParentSum = Value
            End Set
        End Property

        ''' <summary>
        ''' The base for every percentage below: the sum of the ranked cell values.
        ''' </summary>
        Public Property RunningSum() As Double
            Get
                Return mvarRunningSum
            End Get
            Set(ByVal Value As Double)
                mvarRunningSum = Value
            End Set
        End Property
        ''' <summary>
        ''' Assigned from outside this class. The percentage properties divide these values by
        ''' RunningSum.
        ''' </summary>
        Public Property SegmentValue_A() As Double
            Get
                Return mvarSegmentValue_A
            End Get
            Set(ByVal Value As Double)
                mvarSegmentValue_A = Value
            End Set
        End Property

        Public Property SegmentValue_B() As Double
            Get
                Return mvarSegmentValue_B
            End Get
            Set(ByVal Value As Double)
                mvarSegmentValue_B = Value
            End Set
        End Property

        Public Property SegmentValue_C() As Double
            Get
                Return mvarSegmentValue_C
            End Get
            Set(ByVal Value As Double)
                mvarSegmentValue_C = Value
            End Set
        End Property

        Public Property SegmentValue_D() As Double
            Get
                Return mvarSegmentValue_D
            End Get
            Set(ByVal Value As Double)
                mvarSegmentValue_D = Value
            End Set
        End Property

        Public Property SegmentValue_E() As Double
            Get
                Return mvarSegmentValue_E
            End Get
            Set(ByVal Value As Double)
                mvarSegmentValue_E = Value
            End Set
        End Property

        Public Property SegmentValue_F() As Double
            Get
                Return mvarSegmentValue_F
            End Get
            Set(ByVal Value As Double)
                mvarSegmentValue_F = Value
            End Set
        End Property

        ''' <summary>
        ''' Init sets 5, 15 and 80 for A to C, and SetSimulation copies these numbers from another
        ''' instance.
        ''' </summary>
        Public Property SegmentNumber_A() As Int32
            Get
                Return mvarSegmentNumber_A
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentNumber_A = Value
            End Set
        End Property

        Public Property SegmentNumber_B() As Int32
            Get
                Return mvarSegmentNumber_B
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentNumber_B = Value
            End Set
        End Property

        Public Property SegmentNumber_C() As Int32
            Get
                Return mvarSegmentNumber_C
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentNumber_C = Value
            End Set
        End Property

        Public Property SegmentNumber_D() As Int32
            Get
                Return mvarSegmentNumber_D
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentNumber_D = Value
            End Set
        End Property

        Public Property SegmentNumber_E() As Int32
            Get
                Return mvarSegmentNumber_E
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentNumber_E = Value
            End Set
        End Property

        Public Property SegmentNumber_F() As Int32
            Get
                Return mvarSegmentNumber_F
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentNumber_F = Value
            End Set
        End Property

        ''' <summary>
        ''' Whole numbers that ContributionPercentage_A reads as percent by multiplying by 0.01.
        ''' </summary>
        Public Property SegmentContribution_A() As Int32
            Get
                Return mvarSegmentContribution_A
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentContribution_A = Value
            End Set
        End Property

        Public Property SegmentContribution_B() As Int32
            Get
                Return mvarSegmentContribution_B
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentContribution_B = Value
            End Set
        End Property

        Public Property SegmentContribution_C() As Int32
            Get
                Return mvarSegmentContribution_C
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentContribution_C = Value
            End Set
        End Property

        Public Property SegmentContribution_D() As Int32
            Get
                Return mvarSegmentContribution_D
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentContribution_D = Value
            End Set
        End Property

        Public Property SegmentContribution_E() As Int32
            Get
                Return mvarSegmentContribution_E
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentContribution_E = Value
            End Set
        End Property

        Public Property SegmentContribution_F() As Int32
            Get
                Return mvarSegmentContribution_F
            End Get
            Set(ByVal Value As Int32)
                mvarSegmentContribution_F = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns an amount, not a fraction: RunningSum times contribution divided by 100.
        ''' Example: a RunningSum of 200 and SegmentContribution_A of 30 give 60. A zero sum or
        ''' contribution returns 0.
        ''' </summary>
        Public ReadOnly Property ContributionPercentage_A() As Double
            Get
                ' The early return gives exactly 0.0 for an empty sum or a zero contribution; a
                ' negative sum is not caught, so a RunningSum of -200 with a contribution of 30
                ' gives -60.
                If mvarRunningSum = 0.0 OrElse mvarSegmentContribution_A = 0 Then
                    Return 0.0
                End If
                ' Scaling by 0.01 first means a RunningSum of 1000 with a contribution of 15 gives
                ' 10 times 15, about 150. Because 0.01 has no exact binary form, results can
                ' differ from an exact hundredth in the last digits.
                Return (Me.mvarRunningSum * 0.01 * mvarSegmentContribution_A)
            End Get
        End Property

        ''' <summary>
        ''' A fraction of RunningSum, between 0 and 1 when the values are non-negative and within
        ''' the total. Example: SegmentValue_A of 50 against 100 gives 0.5. A zero RunningSum
        ''' returns 0 instead of dividing by zero, which would give NaN or infinity.
        ''' </summary>
        Public ReadOnly Property PercentageA() As Double
            Get
                ' The RunningSum test prevents the division by zero. The value test returns a
                ' plain 0.0, which also avoids the negative zero that 0 divided by a negative sum
                ' would produce.
                If mvarSegmentValue_A = 0.0 OrElse mvarRunningSum = 0.0 Then
                    Return 0.0
                End If
                ' No clamping is done: -20 against 100 gives -0.2, which the formatted property
                ' shows as "-20.00%" because negatives use a minus sign.
                Return (Me.mvarSegmentValue_A / Me.mvarRunningSum)
            End Get
        End Property
        ''' <summary>
        ''' PercentageA is read on every call, so the text follows later changes to RunningSum or
        ''' SegmentValue_A, and a zero sum shows "0.00%".
        ''' </summary>
        Public ReadOnly Property FormatedPercentageA() As String
            Get
                ' Two decimals, a leading zero, a minus sign rather than parentheses for
                ' negatives, and digit grouping. Example: 0.5 becomes "50.00%", with separators
                ' taken from the current culture.
                Return FormatNumber(Me.PercentageA * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        ''' <summary>
        ''' Same rule as PercentageA, applied to segment B.
        ''' </summary>
        Public ReadOnly Property PercentageB() As Double
            Get
                If mvarSegmentValue_B = 0.0 OrElse mvarRunningSum = 0.0 Then
                    Return 0.0
                End If
                Return (Me.mvarSegmentValue_B / Me.mvarRunningSum)
            End Get
        End Property
        ''' <summary>
        ''' Grouping matters for values well outside the total: a ratio of 12.5 becomes 1250, shown
        ''' as "1,250.00%" in a culture that groups with commas.
        ''' </summary>
        Public ReadOnly Property FormatedPercentageB() As String
            Get
                Return FormatNumber(Me.PercentageB * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        ''' <summary>
        ''' Example: SegmentValue_C of 80 against a RunningSum of 250 gives 0.32, which
        ''' FormatedPercentageC shows as "32.00%".
        ''' </summary>
        Public ReadOnly Property PercentageC() As Double
            Get
                If mvarSegmentValue_C = 0.0 OrElse mvarRunningSum = 0.0 Then
                    Return 0.0
                End If
                Return (Me.mvarSegmentValue_C / Me.mvarRunningSum)
            End Get
        End Property
        Public ReadOnly Property FormatedPercentageC() As String
            Get
                Return FormatNumber(Me.PercentageC * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        ''' <summary>
        ''' Example: 2 against 3 gives 0.6666…, and the two-decimal formatting rounds it to
        ''' "66.67%", so displayed segment percentages need not add up exactly.
        ''' </summary>
        Public ReadOnly Property PercentageD() As Double
            Get
                If mvarSegmentValue_D = 0.0 OrElse mvarRunningSum = 0.0 Then
                    Return 0.0
                End If
                Return (Me.mvarSegmentValue_D / Me.mvarRunningSum)
            End Get
        End Property

        Public ReadOnly Property FormatedPercentageD() As String
            Get
                Return FormatNumber(Me.PercentageD * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        ''' <summary>
        ''' Nothing here checks that the six segment values add up to RunningSum, so segments
        ''' totalling 120 against a sum of 100 show percentages adding to 120%.
        ''' </summary>
        Public ReadOnly Property PercentageE() As Double
            Get
                If mvarSegmentValue_E = 0.0 OrElse mvarRunningSum = 0.0 Then
                    Return 0.0
                End If
                Return (Me.mvarSegmentValue_E / Me.mvarRunningSum)
            End Get
        End Property

        Public ReadOnly Property FormatedPercentageE() As String
            Get
                Return FormatNumber(Me.PercentageE * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        ''' <summary>
        ''' The sign of the result follows the signs of the value and the sum: -30 against -60 gives
        ''' 0.5, the same as 30 against 60.
        ''' </summary>
        Public ReadOnly Property PercentageF() As Double
            Get
                If mvarSegmentValue_F = 0.0 OrElse mvarRunningSum = 0.0 Then
                    Return 0.0
                End If
                Return (Me.mvarSegmentValue_F / Me.mvarRunningSum)
            End Get
        End Property

        Public ReadOnly Property FormatedPercentageF() As String
            Get
                Return FormatNumber(Me.PercentageF * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        ''' <summary>
        ''' Constant: the whole is always 1, shown as "100.00%".
        ''' </summary>
        Public ReadOnly Property Percentage() As Double
            Get
                ' The value ignores every field, so the total still reads 1 after Reset, when each
                ' segment percentage has dropped to 0.
                Return 1.0
            End Get
        End Property

        ''' <summary>
        ''' The separators come from the current culture, so in a culture that uses a decimal comma
        ''' the text becomes "100,00%".
        ''' </summary>
        Public ReadOnly Property FormatedPercentage() As String
            Get
                Return FormatNumber(Me.Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        ''' <summary>
        ''' Clears the sums, values, numbers and contributions; SegmentMember values and the
        ''' simulation type are kept.
        ''' </summary>
        Public Sub Reset()
            ' After Reset, RunningSum is 0, so every PercentageX and ContributionPercentage_A
            ' takes its early return of 0 and each formatted segment reads "0.00%" until new
            ' values are assigned.
            mvarParentSum = 0.0
            mvarRunningSum = 0.0
            mvarSegmentValue_A = 0.0
            mvarSegmentValue_B = 0.0
            mvarSegmentValue_C = 0.0
            mvarSegmentValue_D = 0.0
            mvarSegmentValue_E = 0.0
            mvarSegmentValue_F = 0.0

            ' Segment numbers are cleared to 0 rather than restored to any starting values, so a
            ' caller reusing the instance has to set them again.
            mvarSegmentNumber_A = 0
            mvarSegmentNumber_B = 0
            mvarSegmentNumber_C = 0
            mvarSegmentNumber_D = 0
            mvarSegmentNumber_E = 0
            mvarSegmentNumber_F = 0

            ' Zeroing SegmentContribution_A on its own would already make ContributionPercentage_A
            ' return 0 through its guard, whatever RunningSum holds.
            mvarSegmentContribution_A = 0
            mvarSegmentContribution_B = 0
            mvarSegmentContribution_C = 0
            mvarSegmentContribution_D = 0
            mvarSegmentContribution_E = 0
            mvarSegmentContribution_F = 0
        End Sub

    End Class

End Namespace
