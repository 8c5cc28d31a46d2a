' Holds the totals for an ABC split of one measure. Callers set RunningSum, the per-segment value
' totals and the per-segment cell counts, then read the A, B and C shares and their percent
' strings. The shares are worked out from the current fields on every read and are never stored.
' Nothing here makes the three segment totals add up to RunningSum; it only divides whatever was
' set. Reset clears every field so one instance can serve another pass.
Option Explicit On

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Class to hold the different values of a measure
''' </summary>
Public Class ABCAnalysisSummary

    ' Local copy of property values
    Private mvarParentSum As Double

    ''' <summary>
    ''' Segment percentages divide by RunningSum, not ParentSum.
    ''' </summary>
    Private mvarRunningSum As Double

    Private mvarSegmentValue_A As Double

    Private mvarSegmentValue_B As Double

    Private mvarSegmentValue_C As Double


    ''' <summary>
    ''' Counts of cells per segment, kept apart from the segment value totals.
    ''' </summary>
    Private mvarSegmentNumber_A As Integer

    Private mvarSegmentNumber_B As Integer

    Private mvarSegmentNumber_C As Integer


    ''' <summary>
    ''' ParentSum is only stored and read back; no share or percentage in this class uses it.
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
    ''' RunningSum is the single divisor for all three shares, so it must be set before reading
    ''' PercentageA to PercentageC.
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
    ''' Segment value totals are the share numerators. Negative or oversized values pass through
    ''' unchanged, so a share can fall below 0 or exceed 1.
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


    ''' <summary>
    ''' The counts feed no calculation here, so the shares are weighted by value, not by cell count.
    ''' </summary>
    Public Property SegmentNumber_A() As Integer
        Get
            Return mvarSegmentNumber_A

        End Get
        Set(ByVal Value As Integer)
            mvarSegmentNumber_A = Value

        End Set

    End Property

    Public Property SegmentNumber_B() As Integer
        Get
            Return mvarSegmentNumber_B

        End Get
        Set(ByVal Value As Integer)
            mvarSegmentNumber_B = Value

        End Set

    End Property

    Public Property SegmentNumber_C() As Integer
        Get
            Return mvarSegmentNumber_C

        End Get
        Set(ByVal Value As Integer)
            mvarSegmentNumber_C = Value

        End Set

    End Property


    ''' <summary>
    ''' Segment A total as a share of RunningSum; 0 when either is zero. A of 800 with RunningSum
    ''' 1000 gives 0.8, formatted "80.00%".
    ''' </summary>
    Public ReadOnly Property PercentageA() As Double
        Get
            ' The RunningSum test stops a Double division by zero, which would yield Infinity or
            ' NaN rather than throw. A zero segment total would give 0 anyway, so that test only
            ' skips the division.
            If mvarSegmentValue_A <> 0 AndAlso _
                mvarRunningSum <> 0 Then

                Return mvarSegmentValue_A / mvarRunningSum

            Else
                Return 0

            End If

        End Get

    End Property

    Public ReadOnly Property FormatedPercentageA() As String
        Get
            ' FormatNumber gives two decimals, a leading zero, a minus sign instead of
            ' parentheses, and digit grouping. So 0.1234 reads "12.34%", -0.05 reads "-5.00%", and
            ' 12.5 reads "1,250.00%".
            Return FormatNumber(PercentageA * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        End Get

    End Property


    Public ReadOnly Property PercentageB() As Double
        Get
            ' Uses the same zero guards as PercentageA, applied to segment B.
            If mvarSegmentValue_B <> 0 AndAlso _
                mvarRunningSum <> 0 Then

                Return mvarSegmentValue_B / mvarRunningSum

            Else
                Return 0

            End If

        End Get

    End Property

    Public ReadOnly Property FormatedPercentageB() As String
        Get
            Return FormatNumber(PercentageB * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        End Get

    End Property


    Public ReadOnly Property PercentageC() As Double
        Get
            ' Uses the same zero guards as PercentageA, applied to segment C.
            If mvarSegmentValue_C <> 0 AndAlso _
                mvarRunningSum <> 0 Then

                Return mvarSegmentValue_C / mvarRunningSum

            Else
                Return 0

            End If

        End Get

    End Property

    Public ReadOnly Property FormatedPercentageC() As String
        Get
            Return FormatNumber(PercentageC * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        End Get

    End Property


    ''' <summary>
    ''' Always 1, so FormatedPercentage always reads "100.00%".
    ''' </summary>
    Public ReadOnly Property Percentage() As Double
        Get
            Return 1

        End Get

    End Property

    Public ReadOnly Property FormatedPercentage() As String
        Get
            ' Since Percentage is constant, this string ignores every field, even after Reset.
            Return FormatNumber(Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        End Get

    End Property


    ''' <summary>
    ''' Returns every total and count to zero, the same state as a new instance.
    ''' </summary>
    Public Sub Reset()
        mvarParentSum = 0
        mvarRunningSum = 0

        mvarSegmentValue_A = 0
        mvarSegmentValue_B = 0
        mvarSegmentValue_C = 0

        ' Clearing the counts together with the totals stops a count from an earlier pass from
        ' outliving its zeroed total.
        mvarSegmentNumber_A = 0
        mvarSegmentNumber_B = 0
        mvarSegmentNumber_C = 0

    End Sub


End Class
End Namespace
