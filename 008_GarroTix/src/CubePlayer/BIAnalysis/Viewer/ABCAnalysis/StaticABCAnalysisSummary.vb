' Holds the totals of one ABC analysis: a parent sum, a running sum, and, for each of the segments
' A, B and C, a summed value and an item count, all set from outside. A segment's share is its
' value divided by the running sum, and the Formated properties turn a share into a percent
' string. Reset zeroes every field so the same object can be filled again.
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class StaticABCAnalysisSummary

        ''' <summary>
        ''' ParentSum takes no part in any share computed here; only RunningSum is the divisor.
        ''' </summary>
        Private mvarParentSum As Double = 0.0#
        Private mvarRunningSum As Double = 0.0#

        Private mvarSegmentValue_A As Double = 0.0#
        Private mvarSegmentValue_B As Double = 0.0#
        Private mvarSegmentValue_C As Double = 0.0#

        ''' <summary>
        ''' The segment counts are only stored and returned; no property here computes anything from
        ''' them.
        ''' </summary>
        Private mvarSegmentNumber_A As Integer = 0
        Private mvarSegmentNumber_B As Integer = 0
        Private mvarSegmentNumber_C As Integer = 0

        Property ParentSum() As Double
            Get
                Return mvarParentSum
            End Get
            Set(ByVal value As Double)
                mvarParentSum = value
            End Set
        End Property

        Property RunningSum() As Double
            Get
                Return mvarRunningSum
            End Get
            Set(ByVal value As Double)
                mvarRunningSum = value
            End Set
        End Property


        Property SegmentValue_A() As Double
            Get
                Return mvarSegmentValue_A
            End Get
            Set(ByVal value As Double)
                mvarSegmentValue_A = value
            End Set
        End Property

        Property SegmentValue_B() As Double
            Get
                Return mvarSegmentValue_B
            End Get
            Set(ByVal value As Double)
                mvarSegmentValue_B = value
            End Set
        End Property

        Property SegmentValue_C() As Double
            Get
                Return mvarSegmentValue_C
            End Get
            Set(ByVal value As Double)
                mvarSegmentValue_C = value
            End Set
        End Property


        Property SegmentNumber_A() As Integer
            Get
                Return mvarSegmentNumber_A
            End Get
            Set(ByVal value As Integer)
                mvarSegmentNumber_A = value
            End Set
        End Property

        Property SegmentNumber_B() As Integer
            Get
                Return mvarSegmentNumber_B
            End Get
            Set(ByVal value As Integer)
                mvarSegmentNumber_B = value
            End Set
        End Property

        Property SegmentNumber_C() As Integer
            Get
                Return mvarSegmentNumber_C
            End Get
            Set(ByVal value As Integer)
                mvarSegmentNumber_C = value
            End Set
        End Property


        ''' <summary>
        ''' Returns 0 when the segment value or the running sum is 0, which also avoids a Double
        ''' division by zero that would give NaN or Infinity. Otherwise the result is value divided
        ''' by running sum, with no clamping: 250 over 1000 gives 0.25, and 1500 over 1000 gives
        ''' 1.5.
        ''' </summary>
        ReadOnly Property PercentageA() As Double

            Get

                If mvarSegmentValue_A = 0.0# Or mvarRunningSum = 0.0# Then
                    Return 0.0#
                Else
                    Return mvarSegmentValue_A / mvarRunningSum
                End If

            End Get

        End Property

        ''' <summary>
        ''' Multiplies the share by 100 and formats it with two decimals, a leading zero, no
        ''' parentheses for negatives and digit grouping in the current culture, then appends "%". A
        ''' share of 0.25 gives "25.00%", and 12.3456 gives "1,234.56%" where comma grouping
        ''' applies.
        ''' </summary>
        ReadOnly Property FormatedPercentageA() As String

            Get

                Return (FormatNumber(PercentageA * 100.0#, 2, TriState.True, TriState.False, TriState.True)) & "%"

            End Get

        End Property

        ''' <summary>
        ''' Same rule as PercentageA, applied to segment B and the running sum.
        ''' </summary>
        ReadOnly Property PercentageB() As Double

            Get

                If mvarSegmentValue_B = 0.0# Or mvarRunningSum = 0.0# Then
                    Return 0.0#
                Else
                    Return mvarSegmentValue_B / mvarRunningSum
                End If

            End Get

        End Property

        ''' <summary>
        ''' Same format as FormatedPercentageA, applied to PercentageB.
        ''' </summary>
        ReadOnly Property FormatedPercentageB() As String

            Get

                Return (FormatNumber(PercentageB * 100.0#, 2, TriState.True, TriState.False, TriState.True)) & "%"

            End Get

        End Property


        ''' <summary>
        ''' Same rule as PercentageA, applied to segment C and the running sum.
        ''' </summary>
        ReadOnly Property PercentageC() As Double

            Get

                If mvarSegmentValue_C = 0.0# Or mvarRunningSum = 0.0# Then
                    Return 0.0#
                Else
                    Return mvarSegmentValue_C / mvarRunningSum
                End If

            End Get

        End Property


        ''' <summary>
        ''' Same format as FormatedPercentageA, applied to PercentageC.
        ''' </summary>
        ReadOnly Property FormatedPercentageC() As String

            Get

                Return (FormatNumber(PercentageC * 100.0#, 2, TriState.True, TriState.False, TriState.True)) & "%"

            End Get

        End Property


        ''' <summary>
        ''' Fixed at 1 for the whole, so FormatedPercentage always reads 100 with two decimals,
        ''' whatever the three segment shares add up to.
        ''' </summary>
        ReadOnly Property Percentage() As Double
            Get
                Return 1.0#
            End Get
        End Property

        ReadOnly Property FormatedPercentage() As String
            Get
                Return (FormatNumber(Percentage * 100.0#, 2, TriState.True, TriState.False, TriState.True)) & "%"
            End Get
        End Property

        ''' <summary>
        ''' Puts every sum, value and count back to 0, the same state as a new instance, so every
        ''' segment percentage reads 0 until the running sum and segment values are set again.
        ''' </summary>
        Public Sub Reset()

            mvarParentSum = 0.0#
            mvarRunningSum = 0.0#

            mvarSegmentValue_A = 0.0#
            mvarSegmentValue_B = 0.0#
            mvarSegmentValue_C = 0.0#

            mvarSegmentNumber_A = 0
            mvarSegmentNumber_B = 0
            mvarSegmentNumber_C = 0

        End Sub

    End Class

End Namespace
