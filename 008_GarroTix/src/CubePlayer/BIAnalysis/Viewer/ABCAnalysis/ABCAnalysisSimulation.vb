' Stores the figures of one ABC analysis run. The caller fills RunningSum and the per-segment
' values, numbers and contribution settings through setters, then reads shares and display strings
' that are recomputed from those fields on every read. RunningSum should therefore be set before
' any share is read; until it is non-zero, every PercentageX and ContributionPercentage_A returns
' 0. Clone gives a separate instance carrying the same field values, and Reset zeroes the numeric
' inputs so the instance can be refilled for another run.
Imports GarroTix.BIAnalysis.ABC
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Holds one ABC run as running totals plus six segments (A to F), each with a value, an item
''' count, a contribution setting and a member count. Percentages are derived from these on demand,
''' not stored.
''' </summary>
Public Class ABCAnalysisSimulation
  ''' <summary>
  ''' The 0.0F literals are Single zeros widened to Double, so the start value is exactly 0.
  ''' </summary>
  Dim mvarParentSum As Double = 0.0F
  ''' <summary>
  ''' RunningSum is the one denominator for all six segment shares and the base for
  ''' ContributionPercentage_A, so every derived number in the class depends on it.
  ''' </summary>
  Dim mvarRunningSum As Double = 0.0F

  ''' <summary>
  ''' Segment values are the numerators of the shares. Nothing caps them or checks that they sum to
  ''' RunningSum, so 1500 over a RunningSum of 1000 gives a share of 1.5, shown as "150.00%".
  ''' </summary>
  Dim mvarSegmentValue_A As Double = 0.0F
  Dim mvarSegmentValue_B As Double = 0.0F
  Dim mvarSegmentValue_C As Double = 0.0F
  Dim mvarSegmentValue_D As Double = 0.0F
  Dim mvarSegmentValue_E As Double = 0.0F
  Dim mvarSegmentValue_F As Double = 0.0F

  ''' <summary>
  ''' The segment numbers are stored for callers only. Each is set and read back as given, copied by
  ''' Clone and zeroed by Reset.
  ''' </summary>
  Dim mvarSegmentNumber_A As Integer = 0
  Dim mvarSegmentNumber_B As Integer = 0
  Dim mvarSegmentNumber_C As Integer = 0
  Dim mvarSegmentNumber_D As Integer = 0
  Dim mvarSegmentNumber_E As Integer = 0
  Dim mvarSegmentNumber_F As Integer = 0

  ''' <summary>
  ''' Contribution settings are whole-number percentages with no range check. Only the A setting
  ''' feeds a derived value here, so a setting of 150 makes ContributionPercentage_A one and a half
  ''' times RunningSum.
  ''' </summary>
  Dim mvarSegmentContribution_A As Integer = 0
  Dim mvarSegmentContribution_B As Integer = 0
  Dim mvarSegmentContribution_C As Integer = 0
  Dim mvarSegmentContribution_D As Integer = 0
  Dim mvarSegmentContribution_E As Integer = 0
  Dim mvarSegmentContribution_F As Integer = 0

  ''' <summary>
  ''' The member counts have getters but no setters. Within this class they change only when Clone
  ''' copies them into a new instance, and Reset leaves them as they are.
  ''' </summary>
  Dim mvarSegmentMember_A As Integer = 0
  Dim mvarSegmentMember_B As Integer = 0
  Dim mvarSegmentMember_C As Integer = 0
  Dim mvarSegmentMember_D As Integer = 0
  Dim mvarSegmentMember_E As Integer = 0
  Dim mvarSegmentMember_F As Integer = 0

  ''' <summary>
  ''' Starts as Nothing, the default for its type. The property passes it through unchanged, and no
  ''' percentage getter or Reset reads or changes it.
  ''' </summary>
  Private mvarSimulation As SimulationType = Nothing

  ''' <summary>
  ''' Copies field by field, so any new field must be added here as well as in Reset to survive a
  ''' clone.
  ''' </summary>
  Public Function Clone() As ABCAnalysisSimulation
    ' The new instance starts with the field initializers' zeros and Nothing. A field left out
    ' below would therefore come back as that default, not as the source's value.
    Dim myABCAnalysisSimulation = New ABCAnalysisSimulation()
    With myABCAnalysisSimulation
      .mvarParentSum = Me.mvarParentSum
      .mvarRunningSum = Me.mvarRunningSum

      .mvarSegmentValue_A = Me.mvarSegmentValue_A
      .mvarSegmentValue_B = Me.mvarSegmentValue_B
      .mvarSegmentValue_C = Me.mvarSegmentValue_C
      .mvarSegmentValue_D = Me.mvarSegmentValue_D
      .mvarSegmentValue_E = Me.mvarSegmentValue_E
      .mvarSegmentValue_F = Me.mvarSegmentValue_F

      .mvarSegmentNumber_A = Me.mvarSegmentNumber_A
      .mvarSegmentNumber_B = Me.mvarSegmentNumber_B
      .mvarSegmentNumber_C = Me.mvarSegmentNumber_C
      .mvarSegmentNumber_D = Me.mvarSegmentNumber_D
      .mvarSegmentNumber_E = Me.mvarSegmentNumber_E
      .mvarSegmentNumber_F = Me.mvarSegmentNumber_F

      .mvarSegmentContribution_A = Me.mvarSegmentContribution_A
      .mvarSegmentContribution_B = Me.mvarSegmentContribution_B
      .mvarSegmentContribution_C = Me.mvarSegmentContribution_C
      .mvarSegmentContribution_D = Me.mvarSegmentContribution_D
      .mvarSegmentContribution_E = Me.mvarSegmentContribution_E
      .mvarSegmentContribution_F = Me.mvarSegmentContribution_F

      .mvarSegmentMember_A = Me.mvarSegmentMember_A
      .mvarSegmentMember_B = Me.mvarSegmentMember_B
      .mvarSegmentMember_C = Me.mvarSegmentMember_C
      .mvarSegmentMember_D = Me.mvarSegmentMember_D
      .mvarSegmentMember_E = Me.mvarSegmentMember_E
      .mvarSegmentMember_F = Me.mvarSegmentMember_F

      .mvarSimulation = Me.mvarSimulation
    End With
    ' The sums, values and counts are Double and Integer value types. Later setter calls or a
    ' Reset on either instance leave the other instance's numbers unchanged.
    Return myABCAnalysisSimulation
  End Function

  Public ReadOnly Property SegmentMember_A() As Integer
    Get
      Return Me.mvarSegmentMember_A
    End Get
  End Property

  Public ReadOnly Property SegmentMember_B() As Integer
    Get
      Return Me.mvarSegmentMember_B
    End Get
  End Property

  Public ReadOnly Property SegmentMember_C() As Integer
    Get
      Return Me.mvarSegmentMember_C
    End Get
  End Property

  Public ReadOnly Property SegmentMember_D() As Integer
    Get
      Return Me.mvarSegmentMember_D
    End Get
  End Property

  Public ReadOnly Property SegmentMember_E() As Integer
    Get
      Return Me.mvarSegmentMember_E
    End Get
  End Property

  Public ReadOnly Property SegmentMember_F() As Integer
    Get
      Return Me.mvarSegmentMember_F
    End Get
  End Property

  ''' <summary>
  ''' These getters, and the ones below them, return by assigning to the property name. In Visual
  ''' Basic that sets the value returned when Get ends.
  ''' </summary>
  Public Property Simulation() As SimulationType
    Get
      Simulation = Me.mvarSimulation
    End Get
    Set(ByVal Value As SimulationType)
      Me.mvarSimulation = Value
    End Set
  End Property

  Public Property ParentSum() As Double
    Get
      ParentSum = Me.mvarParentSum
    End Get
    Set(ByVal Value As Double)
      Me.mvarParentSum = Value
    End Set
  End Property

  ''' <summary>
  ''' No share or string is cached, so setting RunningSum moves all of them at once. For example,
  ''' raising it from 1000 to 2000 halves PercentageA from 0.3 to 0.15.
  ''' </summary>
  Public Property RunningSum() As Double
    Get
      RunningSum = Me.mvarRunningSum
    End Get
    Set(ByVal Value As Double)
      Me.mvarRunningSum = Value
    End Set
  End Property

  Public Property SegmentValue_A() As Double
    Get
      SegmentValue_A = Me.mvarSegmentValue_A
    End Get
    Set(ByVal Value As Double)
      Me.mvarSegmentValue_A = Value
    End Set
  End Property

  Public Property SegmentValue_B() As Double
    Get
      SegmentValue_B = Me.mvarSegmentValue_B
    End Get
    Set(ByVal Value As Double)
      Me.mvarSegmentValue_B = Value
    End Set
  End Property

  Public Property SegmentValue_C() As Double
    Get
      SegmentValue_C = Me.mvarSegmentValue_C
    End Get
    Set(ByVal Value As Double)
      Me.mvarSegmentValue_C = Value
    End Set
  End Property

  Public Property SegmentValue_D() As Double
    Get
      SegmentValue_D = Me.mvarSegmentValue_D
    End Get
    Set(ByVal Value As Double)
      Me.mvarSegmentValue_D = Value
    End Set
  End Property

  Public Property SegmentValue_E() As Double
    Get
      SegmentValue_E = Me.mvarSegmentValue_E
    End Get
    Set(ByVal Value As Double)
      Me.mvarSegmentValue_E = Value
    End Set
  End Property

  Public Property SegmentValue_F() As Double
    Get
      SegmentValue_F = Me.mvarSegmentValue_F
    End Get
    Set(ByVal Value As Double)
      Me.mvarSegmentValue_F = Value
    End Set
  End Property

  Public Property SegmentNumber_A() As Integer
    Get
      SegmentNumber_A = Me.mvarSegmentNumber_A
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentNumber_A = Value
    End Set
  End Property

  Public Property SegmentNumber_B() As Integer
    Get
      SegmentNumber_B = Me.mvarSegmentNumber_B
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentNumber_B = Value
    End Set
  End Property

  Public Property SegmentNumber_C() As Integer
    Get
      SegmentNumber_C = Me.mvarSegmentNumber_C
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentNumber_C = Value
    End Set
  End Property

  Public Property SegmentNumber_D() As Integer
    Get
      SegmentNumber_D = Me.mvarSegmentNumber_D
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentNumber_D = Value
    End Set
  End Property

  Public Property SegmentNumber_E() As Integer
    Get
      SegmentNumber_E = Me.mvarSegmentNumber_E
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentNumber_E = Value
    End Set
  End Property

  Public Property SegmentNumber_F() As Integer
    Get
      SegmentNumber_F = Me.mvarSegmentNumber_F
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentNumber_F = Value
    End Set
  End Property

  Public Property SegmentContribution_A() As Integer
    Get
      SegmentContribution_A = Me.mvarSegmentContribution_A
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentContribution_A = Value
    End Set
  End Property

  Public Property SegmentContribution_B() As Integer
    Get
      SegmentContribution_B = Me.mvarSegmentContribution_B
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentContribution_B = Value
    End Set
  End Property

  Public Property SegmentContribution_C() As Integer
    Get
      SegmentContribution_C = Me.mvarSegmentContribution_C
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentContribution_C = Value
    End Set
  End Property

  Public Property SegmentContribution_D() As Integer
    Get
      SegmentContribution_D = Me.mvarSegmentContribution_D
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentContribution_D = Value
    End Set
  End Property

  Public Property SegmentContribution_E() As Integer
    Get
      SegmentContribution_E = Me.mvarSegmentContribution_E
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentContribution_E = Value
    End Set
  End Property

  Public Property SegmentContribution_F() As Integer
    Get
      SegmentContribution_F = Me.mvarSegmentContribution_F
    End Get
    Set(ByVal Value As Integer)
      Me.mvarSegmentContribution_F = Value
    End Set
  End Property

  ''' <summary>
  ''' The result is RunningSum scaled by the integer setting, read as a percentage. For example,
  ''' RunningSum 1000 and SegmentContribution_A 30 give 1000 * 0.01 * 30 = 300.
  ''' </summary>
  Public ReadOnly Property ContributionPercentage_A() As Double
    Get
      ' A zero total or a zero setting returns 0 without multiplying.
      If (Me.mvarRunningSum <> 0) AndAlso (Me.mvarSegmentContribution_A <> 0) Then
        ' RunningSum is multiplied by 0.01 first, and the Integer setting is widened to Double for
        ' the second multiplication. A negative setting is not rejected: RunningSum 1000 with a
        ' setting of -10 returns -100.
        Return Me.mvarRunningSum * 0.01 * Me.mvarSegmentContribution_A
      Else
        Return 0.0F
      End If
    End Get
  End Property
  ''' <summary>
  ''' Returns the contribution ratio towards the contribution base of segment A
  ''' </summary>
  ''' <value>Double value totaling 1</value>
  ''' <remarks>Simulation result based Once the ABC Analysis is finished</remarks>
  Public ReadOnly Property PercentageA() As Double
    Get
      ' Checking both operands for zero keeps a missing total from dividing by zero and returns 0
      ' instead. For example, SegmentValue_A 300 over RunningSum 1000 gives 0.3.
      If (Me.mvarSegmentValue_A <> 0) AndAlso (Me.mvarRunningSum <> 0) Then
        ' The share is returned unrounded, and only the Formated strings round it. Negative inputs
        ' pass through the zero check, so SegmentValue_A -50 over RunningSum 1000 gives -0.05,
        ' which displays as "-5.00%".
        Return Me.mvarSegmentValue_A / Me.mvarRunningSum
      Else
        Return 0.0F
      End If
    End Get
  End Property

  Public ReadOnly Property FormatedPercentageA() As String
    Get
      ' The arguments give two decimals, a leading zero, a minus sign instead of parentheses, and
      ' digit grouping in the current culture. For example, 0.3 becomes "30.00%".
      Return FormatNumber(PercentageA * 100, 2, vbTrue, vbFalse, vbTrue) & "%"
    End Get
  End Property

  ''' <summary>
  ''' Follows the same zero rule as PercentageA. The A to C shares add up to 1 only when their
  ''' segment values add up to RunningSum.
  ''' </summary>
  Public ReadOnly Property PercentageB() As Double
    Get
      If (Me.mvarSegmentValue_B <> 0) AndAlso (Me.mvarRunningSum <> 0) Then
        Return Me.mvarSegmentValue_B / Me.mvarRunningSum
      Else
        Return 0.0F
      End If
    End Get
  End Property

  Public ReadOnly Property FormatedPercentageB() As String
    Get
      ' Rounding happens only here. PercentageB keeps full precision, so a value of 1 over a
      ' RunningSum of 3 reads back as 0.333… but displays as "33.33%".
      Return FormatNumber(PercentageB * 100, 2, vbTrue, vbFalse, vbTrue) & "%"
    End Get
  End Property

  ''' <summary>
  ''' C to F repeat the PercentageA rule with their own segment value. A change to how shares are
  ''' derived has to be made in all six getters to keep them consistent.
  ''' </summary>
  Public ReadOnly Property PercentageC() As Double
    Get
      If (Me.mvarSegmentValue_C <> 0) AndAlso (Me.mvarRunningSum <> 0) Then
        Return Me.mvarSegmentValue_C / Me.mvarRunningSum
      Else
        Return 0.0F
      End If
    End Get
  End Property

  Public ReadOnly Property FormatedPercentageC() As String
    Get
      ' Digit grouping is switched on, so a share above 10 gets separators. A share of 12.5 shows
      ' as "1,250.00%" in a culture that groups with commas.
      Return FormatNumber(PercentageC * 100, 2, vbTrue, vbFalse, vbTrue) & "%"
    End Get
  End Property

  Public ReadOnly Property PercentageD() As Double
    Get
      If (Me.mvarSegmentValue_D <> 0) AndAlso (Me.mvarRunningSum <> 0) Then
        Return Me.mvarSegmentValue_D / Me.mvarRunningSum
      Else
        Return 0.0F
      End If
    End Get
  End Property

  Public ReadOnly Property FormatedPercentageD() As String
    Get
      Return FormatNumber(PercentageD * 100, 2, vbTrue, vbFalse, vbTrue) & "%"
    End Get
  End Property

  Public ReadOnly Property PercentageE() As Double
    Get
      If (Me.mvarSegmentValue_E <> 0) AndAlso (Me.mvarRunningSum <> 0) Then
        Return Me.mvarSegmentValue_E / Me.mvarRunningSum
      Else
        Return 0.0F
      End If
    End Get
  End Property

  Public ReadOnly Property FormatedPercentageE() As String
    Get
      Return FormatNumber(PercentageE * 100, 2, vbTrue, vbFalse, vbTrue) & "%"
    End Get
  End Property

  ''' <summary>
  ''' F follows the same zero rule. With RunningSum 0 it returns 0 even when SegmentValue_F is set,
  ''' and so FormatedPercentageF shows "0.00%".
  ''' </summary>
  Public ReadOnly Property PercentageF() As Double
    Get
      If (Me.mvarSegmentValue_F <> 0) AndAlso (Me.mvarRunningSum <> 0) Then
        Return Me.mvarSegmentValue_F / Me.mvarRunningSum
      Else
        Return 0.0F
      End If
    End Get
  End Property

  Public ReadOnly Property FormatedPercentageF() As String
    Get
      Return FormatNumber(PercentageF * 100, 2, vbTrue, vbFalse, vbTrue) & "%"
    End Get
  End Property

  ''' <summary>
  ''' Fixed at 1, the whole of RunningSum, so FormatedPercentage always shows "100.00%".
  ''' </summary>
  Public ReadOnly Property Percentage() As Double
    Get
      ' The Integer literal is widened to Double. Because this property never reads RunningSum, it
      ' stays at 1 even when RunningSum is 0 and every segment share is 0.
      Return 1
    End Get
  End Property

  Public ReadOnly Property FormatedPercentage() As String
    Get
      Return FormatNumber(Percentage * 100, 2, vbTrue, vbFalse, vbTrue) & "%"
    End Get
  End Property

  ''' <summary>
  ''' Clears the sums, values, counts and contributions. Simulation and the SegmentMember fields are
  ''' left as they are.
  ''' </summary>
  Public Sub Reset()
    ' Once RunningSum is back at 0, the zero checks make every PercentageX and
    ' ContributionPercentage_A return 0 until it is set again, while FormatedPercentage still
    ' shows "100.00%".
    Me.mvarParentSum = 0.0F
    Me.mvarRunningSum = 0.0F

    Me.mvarSegmentValue_A = 0.0F
    Me.mvarSegmentValue_B = 0.0F
    Me.mvarSegmentValue_C = 0.0F
    Me.mvarSegmentValue_D = 0.0F
    Me.mvarSegmentValue_E = 0.0F
    Me.mvarSegmentValue_F = 0.0F

    Me.mvarSegmentNumber_A = 0
    Me.mvarSegmentNumber_B = 0
    Me.mvarSegmentNumber_C = 0
    Me.mvarSegmentNumber_D = 0
    Me.mvarSegmentNumber_E = 0
    Me.mvarSegmentNumber_F = 0

    ' The contribution settings are cleared too, so a reused instance needs its settings entered
    ' again before ContributionPercentage_A can return anything other than 0.
    Me.mvarSegmentContribution_A = 0
    Me.mvarSegmentContribution_B = 0
    Me.mvarSegmentContribution_C = 0
    Me.mvarSegmentContribution_D = 0
    Me.mvarSegmentContribution_E = 0
    Me.mvarSegmentContribution_F = 0

  End Sub

End Class
End Namespace
