' Turns ABC segment settings into MDX query text, either one query per segment A to F or one query
' that aggregates all active segments. Callers first fill the shared state through the properties:
' running total, per-segment values, SegmentNumber gates and member shares. Each builder reads
' that state, derives cumulative percentages, puts them with the caller's member, level, measure
' and cube names into fixed templates, and returns one string whose pieces are separated by pipes.
' A segment whose SegmentNumber is zero or negative yields an empty string or is left out of the
' aggregate.
Option Explicit On
Imports GarroTix.FileLib.CommonStrings
Imports GarroTix.BIAnalysis.ABC.Definitions
Imports GarroTix.BIAnalysis.SimulationDef
Imports GarroTix.Common.Definitions

''' <summary>
''' Holds one simulation's figures in separate per-letter fields, so each A to F variant below is
''' its own method with its own copy of the template text. A change to one template or percentage
''' rule has to be repeated in every matching letter and in the aggregate builders. Value shares
''' come from SegmentValue divided by RunningSum; member shares come from SegmentMember divided by
''' 100.
''' </summary>
Public Class ABCAnalysisSimulation
#Region " Local Variables "
    ''' <summary>
    ''' Copied by Clone and zeroed by Reset. The percentage and query builders below read
    ''' RunningSum, not this field.
    ''' </summary>
    Private mvarParentSum As Double = 0
    ''' <summary>
    ''' Denominator of every value share. Each Percentage property divides its segment value by it,
    ''' and ContributionPercentage_A scales it. While it is zero or negative every value share reads
    ''' as 0, and the value-based queries then carry 0.00 as their percentage bounds.
    ''' </summary>
    Private mvarRunningSum As Double = 0

    ''' <summary>
    ''' Measure total assigned to each segment; divided by RunningSum to give its share. The
    ''' examples below use RunningSum 1000 with A 600, B 200, C 100, D 50, E 30 and F 20. That gives
    ''' shares 0.6, 0.2, 0.1, 0.05, 0.03 and 0.02 and cumulative marks of 60, 80, 90, 95, 98 and
    ''' 100.
    ''' </summary>
    Private mvarSegmentValue_A As Double = 0
    Private mvarSegmentValue_B As Double = 0
    Private mvarSegmentValue_C As Double = 0
    Private mvarSegmentValue_D As Double = 0
    Private mvarSegmentValue_E As Double = 0
    Private mvarSegmentValue_F As Double = 0

    ''' <summary>
    ''' Gate for each segment. A per-letter builder returns an empty string unless its number is
    ''' above zero, and an aggregate builder then skips that letter. The code shown uses only the
    ''' sign; the size of the number never enters a calculation.
    ''' </summary>
    Private mvarSegmentNumber_A As Integer = 0
    Private mvarSegmentNumber_B As Integer = 0
    Private mvarSegmentNumber_C As Integer = 0
    Private mvarSegmentNumber_D As Integer = 0
    Private mvarSegmentNumber_E As Integer = 0
    Private mvarSegmentNumber_F As Integer = 0

    ''' <summary>
    ''' Whole-number percentages, kept as given without range checks. Only the A entry feeds a
    ''' derived value, through ContributionPercentage_A.
    ''' </summary>
    Private mvarSegmentContribution_A As Integer = 0
    Private mvarSegmentContribution_B As Integer = 0
    Private mvarSegmentContribution_C As Integer = 0
    Private mvarSegmentContribution_D As Integer = 0
    Private mvarSegmentContribution_E As Integer = 0
    Private mvarSegmentContribution_F As Integer = 0

    ''' <summary>
    ''' Expected share of members per segment, in whole percent. The count-based builders add these
    ''' up in integers and multiply by 0.01. So A 20, B 30, C 25, D 15, E 6 and F 4 give the
    ''' cumulative factors 0.20, 0.50, 0.75, 0.90, 0.96 and 1.00 used in the member examples below.
    ''' </summary>
    Private mvarSegmentMember_A As Integer = 0
    Private mvarSegmentMember_B As Integer = 0
    Private mvarSegmentMember_C As Integer = 0
    Private mvarSegmentMember_D As Integer = 0
    Private mvarSegmentMember_E As Integer = 0
    Private mvarSegmentMember_F As Integer = 0

    ''' <summary>
    ''' Defaults to the ABC simulation type. Clone carries it over, and Reset leaves it as it was.
    ''' </summary>
    Private mvarSimulation As SimulationType = SimulationType.Simulation_ABC
#End Region

#Region " Clone Function "
    ''' <summary>
    ''' Builds a new instance and copies every field one by one. All the fields are Doubles,
    ''' Integers or an enum, so afterwards the copy and the original can be changed independently. A
    ''' field added to the class must also be added here, or the clone keeps that field's default
    ''' value.
    ''' </summary>
    Public Function Clone() As ABCAnalysisSimulation
        Dim result As New ABCAnalysisSimulation
        result.mvarParentSum = Me.mvarParentSum
        result.mvarRunningSum = Me.mvarRunningSum

        result.mvarSegmentValue_A = Me.mvarSegmentValue_A
        result.mvarSegmentValue_B = Me.mvarSegmentValue_B
        result.mvarSegmentValue_C = Me.mvarSegmentValue_C
        result.mvarSegmentValue_D = Me.mvarSegmentValue_D
        result.mvarSegmentValue_E = Me.mvarSegmentValue_E
        result.mvarSegmentValue_F = Me.mvarSegmentValue_F

        result.mvarSegmentNumber_A = Me.mvarSegmentNumber_A
        result.mvarSegmentNumber_B = Me.mvarSegmentNumber_B
        result.mvarSegmentNumber_C = Me.mvarSegmentNumber_C
        result.mvarSegmentNumber_D = Me.mvarSegmentNumber_D
        result.mvarSegmentNumber_E = Me.mvarSegmentNumber_E
        result.mvarSegmentNumber_F = Me.mvarSegmentNumber_F

        result.mvarSegmentContribution_A = Me.mvarSegmentContribution_A
        result.mvarSegmentContribution_B = Me.mvarSegmentContribution_B
        result.mvarSegmentContribution_C = Me.mvarSegmentContribution_C
        result.mvarSegmentContribution_D = Me.mvarSegmentContribution_D
        result.mvarSegmentContribution_E = Me.mvarSegmentContribution_E
        result.mvarSegmentContribution_F = Me.mvarSegmentContribution_F

        result.mvarSegmentMember_A = Me.mvarSegmentMember_A
        result.mvarSegmentMember_B = Me.mvarSegmentMember_B
        result.mvarSegmentMember_C = Me.mvarSegmentMember_C
        result.mvarSegmentMember_D = Me.mvarSegmentMember_D
        result.mvarSegmentMember_E = Me.mvarSegmentMember_E
        result.mvarSegmentMember_F = Me.mvarSegmentMember_F

        result.mvarSimulation = Me.mvarSimulation
        Return result
    End Function
#End Region

#Region " Properties "
    ''' <summary>
    ''' Whole-percent expected member share of segment A. Only the count-based Expected builders
    ''' read it, through their cumulative sums; the value-share properties never do.
    ''' </summary>
    Public Property SegmentMember_A() As Integer
        Get
            Return mvarSegmentMember_A
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentMember_A = Value
        End Set
    End Property
    Public Property SegmentMember_B() As Integer
        Get
            Return mvarSegmentMember_B
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentMember_B = Value
        End Set
    End Property
    Public Property SegmentMember_C() As Integer
        Get
            Return mvarSegmentMember_C
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentMember_C = Value
        End Set
    End Property
    Public Property SegmentMember_D() As Integer
        Get
            Return mvarSegmentMember_D
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentMember_D = Value
        End Set
    End Property
    Public Property SegmentMember_E() As Integer
        Get
            Return mvarSegmentMember_E
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentMember_E = Value
        End Set
    End Property
    Public Property SegmentMember_F() As Integer
        Get
            Return mvarSegmentMember_F
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentMember_F = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored and copied by Clone. None of the query builders in this class branches on it.
    ''' </summary>
    Public Property Simulation() As SimulationType
        Get
            Return mvarSimulation
        End Get
        Set(ByVal Value As SimulationType)
            mvarSimulation = Value
        End Set
    End Property
    Public Property ParentSum() As Double
        Get
            Return mvarParentSum
        End Get
        Set(ByVal Value As Double)
            mvarParentSum = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes every Percentage and FormatedPercentage result at once, because those
    ''' properties compute their result on each read instead of caching it.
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
    ''' Only positive values count: PercentageA returns 0 for a zero or negative value rather than a
    ''' negative share.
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

    'ABC Analysis -> number of members
    Public Property SegmentNumber_A() As Integer
        Get
            ' Returned as stored. A value above zero is what switches segment A on in every
            ' builder below.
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
    Public Property SegmentNumber_D() As Integer
        Get
            Return mvarSegmentNumber_D
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentNumber_D = Value
        End Set
    End Property
    'Added on 26 Apr 2014
    Public Property SegmentNumber_E() As Integer
        Get
            Return mvarSegmentNumber_E
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentNumber_E = Value
        End Set
    End Property
    Public Property SegmentNumber_F() As Integer
        Get
            Return mvarSegmentNumber_F
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentNumber_F = Value
        End Set
    End Property

    'ABC Analysis -> Contribution Percentage for each segment
    Public Property SegmentContribution_A() As Integer
        Get
            ' Not validated when set: values above 100 or below zero are kept as given. Only the A
            ' entry is turned into an amount, in ContributionPercentage_A.
            Return mvarSegmentContribution_A
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentContribution_A = Value
        End Set
    End Property
    Public Property SegmentContribution_B() As Integer
        Get
            Return mvarSegmentContribution_B
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentContribution_B = Value
        End Set
    End Property
    Public Property SegmentContribution_C() As Integer
        Get
            Return mvarSegmentContribution_C
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentContribution_C = Value
        End Set
    End Property
    Public Property SegmentContribution_D() As Integer
        Get
            Return mvarSegmentContribution_D
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentContribution_D = Value
        End Set
    End Property
    'Added on 26 Apr 2014     
    Public Property SegmentContribution_E() As Integer
        Get
            Return mvarSegmentContribution_E
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentContribution_E = Value
        End Set
    End Property
    Public Property SegmentContribution_F() As Integer
        Get
            Return mvarSegmentContribution_F
        End Get
        Set(ByVal Value As Integer)
            mvarSegmentContribution_F = Value
        End Set
    End Property

    'ABC Analysis -> Sum of values for each segment
    Public ReadOnly Property ContributionPercentage_A() As Double
        Get
            ' Converts the whole-percent contribution into an absolute part of RunningSum. For
            ' example, RunningSum 1000 and contribution 80 give 1000 × 0.01 × 80 = 800. If either
            ' input is zero or below, the property returns 0 instead of a zero or negative amount.
            If mvarRunningSum > 0 AndAlso mvarSegmentContribution_A > 0 Then
                Return mvarRunningSum * 0.01 * mvarSegmentContribution_A
            Else
                Return 0
            End If
        End Get
    End Property

    ' return segment percentages in range 0-1
    Public ReadOnly Property PercentageA() As Double
        Get
            ' Divides the segment value by the running total, for example 600 / 1000 = 0.6. The
            ' two guards also keep the division away from a zero denominator, so an empty
            ' simulation yields 0 instead of an infinite or undefined result.
            If mvarSegmentValue_A > 0 AndAlso mvarRunningSum > 0 Then
                Return mvarSegmentValue_A / mvarRunningSum
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property FormatedPercentageA() As String
        Get
            ' Scales the share to percent and formats it with two decimals, a forced leading digit
            ' and digit grouping, then appends a percent sign. So 0.6 becomes "60.00%" in a
            ' dot-decimal culture or "60,00%" where the decimal separator is a comma. The query
            ' builders turn the comma back into a dot and drop the sign before using the text.
            Return FormatNumber(PercentageA * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property

    Public ReadOnly Property PercentageB() As Double
        Get
            ' Same guarded division for segment B. With 200 of 1000 the result is 0.2, and the
            ' builders add it to PercentageA to get the cumulative mark 80.00.
            If mvarSegmentValue_B > 0 AndAlso mvarRunningSum > 0 Then
                Return mvarSegmentValue_B / mvarRunningSum
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property FormatedPercentageB() As String
        Get
            ' Display form of PercentageB. The builders for B and later segments do not use it;
            ' they format the cumulative sums themselves.
            Return FormatNumber(PercentageB * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property

    Public ReadOnly Property PercentageC() As Double
        Get
            ' Share of segment C. With 100 of 1000 it is 0.1, bringing the cumulative value share
            ' to 0.9.
            If mvarSegmentValue_C > 0 AndAlso mvarRunningSum > 0 Then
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

    Public ReadOnly Property PercentageD() As Double
        Get
            ' Share of segment D. With 50 of 1000 it is 0.05, so the cumulative value share
            ' reaches 0.95.
            If mvarSegmentValue_D > 0 AndAlso mvarRunningSum > 0 Then
                Return mvarSegmentValue_D / mvarRunningSum
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property FormatedPercentageD() As String
        Get
            Return FormatNumber(PercentageD * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property
    'Added on 26 Apr 2014
    Public ReadOnly Property PercentageE() As Double
        Get
            ' Share of segment E. With 30 of 1000 it is 0.03, so the cumulative value share
            ' reaches 0.98.
            If mvarSegmentValue_E > 0 AndAlso mvarRunningSum > 0 Then
                Return mvarSegmentValue_E / mvarRunningSum
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property FormatedPercentageE() As String
        Get
            Return FormatNumber(PercentageE * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property
    Public ReadOnly Property PercentageF() As Double
        Get
            ' Share of segment F. With 20 of 1000 it is 0.02, so in the example the six shares sum
            ' to exactly the whole total.
            If mvarSegmentValue_F > 0 AndAlso mvarRunningSum > 0 Then
                Return mvarSegmentValue_F / mvarRunningSum
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property FormatedPercentageF() As String
        Get
            Return FormatNumber(PercentageF * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property
    ''' <summary>
    ''' Fixed at 1, meaning the whole total, whatever the state. FormatedPercentage therefore always
    ''' reads "100.00%" in a dot-decimal culture.
    ''' </summary>
    Public ReadOnly Property Percentage() As Double
        Get
            Return 1
        End Get
    End Property
    Public ReadOnly Property FormatedPercentage() As String
        Get
            Return FormatNumber(Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property

#End Region

#Region " Public Functions "
    ''' <summary>
    ''' Zeroes the sums, values, gates and contributions so the instance can be filled again. The
    ''' member shares and the Simulation type are not touched, so count-based queries built after a
    ''' Reset still use the earlier SegmentMember values unless the caller sets them again.
    ''' </summary>
    Public Sub Reset()
        'Added on 08 Jun 2014
        mvarParentSum = 0
        mvarRunningSum = 0

        mvarSegmentValue_A = 0
        mvarSegmentValue_B = 0
        mvarSegmentValue_C = 0
        mvarSegmentValue_D = 0
        mvarSegmentValue_E = 0
        mvarSegmentValue_F = 0

        ' With every gate back at zero, each per-letter builder returns an empty string, and the
        ' aggregate builders emit no segment members until SegmentNumber values are set again.
        mvarSegmentNumber_A = 0
        mvarSegmentNumber_B = 0
        mvarSegmentNumber_C = 0
        mvarSegmentNumber_D = 0
        mvarSegmentNumber_E = 0
        mvarSegmentNumber_F = 0

        mvarSegmentContribution_A = 0
        mvarSegmentContribution_B = 0
        mvarSegmentContribution_C = 0
        mvarSegmentContribution_D = 0
        mvarSegmentContribution_E = 0
        mvarSegmentContribution_F = 0
    End Sub
#End Region


#Region " Public Shared Functions - Default Expected A " 

    ''' <summary>
    ''' Builds the value-based query for segment A: the members at the given level below the
    ''' drill-down member whose measure reaches PercentageA of the total. Returns an empty string
    ''' when SegmentNumber_A is zero or below. The ByRef strings are only read here, so the caller's
    ''' variables keep their contents.
    ''' </summary>
    Public Function GetMdxSegement_A(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        ' Starts empty and is also the result for an inactive segment, so callers can test the
        ' returned string for emptiness to tell whether segment A produced a query.
        Dim command As String = String.Empty
        ' Template whose placeholder tokens are replaced one by one below. MDX TopPercent sorts
        ' the set by the measure in descending order and keeps the leading members until their
        ' running total reaches the given percentage, written 0 to 100, of the set total.
        ' Descendants with SELF returns only the members at the named level below the drill-down
        ' member.
        Dim expression As String = "TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|, MEASURE_|)"
        ' Read before the gate check. In the example it holds "60.00%".
        Dim percentage As String = FormatedPercentageA


        ' An inactive segment ends the build here, before any text is added.
        If Me.SegmentNumber_A <= 0 Then Return command
        ' Every fragment is followed by a pipe, which separates the pieces of the returned string.
        ' The pieces are never joined with spaces or line breaks in this class.
        command &= "SELECT|"

        ' The caller's column clause is inserted verbatim ahead of the comma that introduces the
        ' row set, so any axis specification it needs has to be part of the passed text.
        command &= MyColumnClause & "|"

        ' The comma separates the caller's column part from the row set. NON EMPTY then drops rows
        ' whose cells are all empty.
        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"
        ' if we have an A segment we took the TOP percentage members
        ' top contirbution parameter expresed in percentange

        percentage = Replace(percentage, ",", ".")
        ' Strips the percent sign. The step before turned a comma decimal separator into a dot, so
        ' "60,00%" and "60.00%" both end as "60.00", the plain numeric literal MDX needs.
        percentage = Replace(percentage, "%", "")
        ' The member and level names are inserted exactly as given, with no brackets or escaping
        ' added. Each name token appears once in this template, and Replace changes every
        ' occurrence of a token anyway.
        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        ' This template holds only the bare "PERCENT_|" token, so a plain replace is enough. In
        ' the two-bound templates of later segments the longer "_SUM" and "_PREVIOUS" tokens are
        ' replaced instead. Replacing "PERCENT_|" there first would leave those suffixes stranded
        ' in the query text.
        expression = Replace(expression, "PERCENT_|", percentage)
        expression = Replace(expression, "MEASURE_|", MyMeasure)
        ' Appended without a trailing pipe, so the closing-brace fragment follows the expression
        ' directly. The B to F builders add a pipe after their expressions.
        command &= expression

        command &= "}|"

        command &= "ON AXIS(1)|"
        ' The cube name is wrapped in square brackets here, so the caller passes it without
        ' brackets.
        command &= "FROM|[" & MyCubeName & "]|"

        ' The WHERE text is appended verbatim and may be empty. In that case the query ends with
        ' the FROM fragment and a lone pipe.
        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Builds the value-based row set for segment B as a band. It takes the members needed to reach
    ''' the cumulative A+B mark and removes those needed to reach A alone. With shares 0.6 and 0.2
    ''' the set is Except(TopPercent(set, 80.00, measure), TopPercent(set, 60.00, measure)). That is
    ''' the members ranked between the 60% and 80% cumulative marks.
    ''' </summary>
    Public Function GetMdxSegement_B(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        ' Both TopPercent calls rank the same Descendants set by the same measure, so the smaller
        ' result is a prefix of the larger. Except then leaves just the band between the two
        ' cumulative marks.
        Dim expression As String = "Except( TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|_SUM, MEASURE_|),TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B As String
        Dim percentageA As String


        ' Gated on SegmentNumber_B alone. Segment A need not be active for B to be built, and
        ' PercentageA still sets B's lower bound.
        If Me.SegmentNumber_B <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' The shares are summed before scaling and formatting, which also hides floating-point
        ' noise. In binary, 0.6 + 0.2 is not exactly 0.8, but multiplied by 100 and rounded to two
        ' decimals it still prints "80.00".
        percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA = FormatedPercentageA

        ' Both bounds get the same culture clean-up. Skipping it for either one would leave a
        ' comma or a percent sign inside the MDX numeric literal.
        percentageA = Replace(percentageA, ",", ".")
        percentageA = Replace(percentageA, "%", "")

        percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
        percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        ' The cumulative A+B bound replaces the "_SUM" token and the A bound replaces "_PREVIOUS".
        ' MEASURE_| is replaced last, and that one Replace fills both measure slots.
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        ' Unlike segment A, this builder puts a pipe after the expression and before the closing
        ' brace.
        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Value band for segment C: the members between the cumulative A+B and A+B+C marks. In the
    ''' example the bounds are 80.00 and 90.00, so Except keeps the members that follow the first
    ''' 80% of the measure, up to the 90% mark.
    ''' </summary>
    Public Function GetMdxSegement_C(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|_SUM, MEASURE_|),TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C As String
        Dim percentageA_plus_B As String


        If Me.SegmentNumber_C <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Each call rebuilds the cumulative sums from the individual share properties rather than
        ' taking them from another builder, so each letter's query can be built on its own and in
        ' any order.
        percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
        percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        ' For C the outer bound is A+B+C and the inner bound is A+B. Swapped, Except would return
        ' an empty set, because the smaller TopPercent result lies wholly inside the larger.
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Value band for segment D between the A+B+C+D mark (95.00 in the example) and the A+B+C mark
    ''' (90.00). Returns an empty string when SegmentNumber_D is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_D(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|_SUM, MEASURE_|),TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D As String
        Dim percentageA_plus_B_plus_C As String


        If Me.SegmentNumber_D <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Four shares summed: 0.6 + 0.2 + 0.1 + 0.05 = 0.95, which formats as "95.00%" and is
        ' cleaned to "95.00".
        percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        ' Outer bound 95.00 and inner bound 90.00 in the example. The inner bound is the same
        ' figure that segment C uses as its outer bound, so adjacent bands meet without a gap.
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Value band for segment E between the five-share and four-share marks, 98.00 and 95.00 in the
    ''' example. Returns an empty string when SegmentNumber_E is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_E(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|_SUM, MEASURE_|),TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D_plus_E As String
        Dim percentageA_plus_B_plus_C_plus_D As String


        If Me.SegmentNumber_E <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' 0.98 × 100 formats as "98.00%". The four-share figure on the next line is computed
        ' independently from the same properties.
        percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Value band for segment F between the A to E and A to F marks. When the six segment values
    ''' add up to RunningSum, the outer bound is 100.00 and the band runs from the 98% mark to the
    ''' end of the ranked set.
    ''' </summary>
    Public Function GetMdxSegement_F(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|_SUM, MEASURE_|),TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D_plus_E_plus_F As String
        Dim percentageA_plus_B_plus_C_plus_D_plus_E As String


        If Me.SegmentNumber_F <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' In the example the six shares sum to 1.0, giving "100.00%". If the segment values sum to
        ' less than RunningSum, the outer bound stays below 100.
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE + Me.PercentageF) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        ' The five-share bound is removed from the six-share set, so F takes whatever E left below
        ' its own outer mark.
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_plus_F)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

#End Region

#Region " Public Shared Functions - Default Expected B " 

    ''' <summary>
    ''' Variant of the segment A query that takes no level name. Its row set is the children of the
    ''' drill-down member or, when MySelectionType is the Level value, every member of the level
    ''' named in MyDrilldownMember. TopPercent then keeps the leading members up to PercentageA of
    ''' the measure. Returns an empty string when SegmentNumber_A is zero or below.
    ''' </summary>
    Public Function GetMdxCommand_A(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500, _
                                     Optional ByVal MySelectionType As SelectionEnum = SelectionEnum.None) As String
        Dim command As String = String.Empty
        ' Template over the children of a single member. The Level branch below rewrites its
        ' member token as a whole.
        Dim expression As String = "TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|, MEASURE_|)"
        Dim percentageA As String


        ' Formatted before the gate, so the share is computed even for an inactive segment; the
        ' text is used only after the gate passes.
        percentageA = FormatedPercentageA

        If Me.SegmentNumber_A <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        percentageA = Replace(percentageA, ",", ".")
        percentageA = Replace(percentageA, "%", "")

        ' For a Level selection the whole "MEMBER_|_NAME.CHILDREN" token becomes the name plus
        ' ".MEMBERS", so "[Dim].[Level]" yields "[Dim].[Level].MEMBERS". Otherwise only the name
        ' token is replaced and ".CHILDREN" stays, as in "[Dim].[Level].[Item].CHILDREN". The
        ' longer token has to be matched in the Level branch, because replacing the name alone
        ' would keep ".CHILDREN".
        If MySelectionType = SelectionEnum.Level Then
            expression = Replace(expression, "MEMBER_|_NAME.CHILDREN", MyDrilldownMember & ".MEMBERS")
        Else
            expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        End If

        expression = Replace(expression, "PERCENT_|", percentageA)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        ' Appended without a trailing pipe, as in GetMdxSegement_A, so the closing-brace fragment
        ' follows the expression directly.
        command &= expression
        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function
    ''' <summary>
    ''' Segment B band over the children, or the level members, of the drill-down member: Except of
    ''' the top A+B percent and the top A percent, 80.00 and 60.00 in the example. Returns an empty
    ''' string when SegmentNumber_B is zero or below.
    ''' </summary>
    Public Function GetMdxCommand_B(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500, _
                                     Optional ByVal MySelectionType As SelectionEnum = SelectionEnum.None) As String
        Dim command As String = String.Empty
        ' Both TopPercent calls use the same children set. The one Replace call in the selection
        ' branch below rewrites both occurrences, because Replace changes every match.
        Dim expression As String = "Except( TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_SUM, MEASURE_|),TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B As String
        Dim percentageA As String


        If Me.SegmentNumber_B <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Cumulative A+B share formatted the same way as FormatedPercentageA, so both bounds carry
        ' two decimals and match in form.
        percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA = FormatedPercentageA

        percentageA = Replace(percentageA, ",", ".")
        percentageA = Replace(percentageA, "%", "")

        percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
        percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

        ' Same Level/children switch as for segment A, applied to both occurrences of the member
        ' token at once.
        If MySelectionType = SelectionEnum.Level Then
            expression = Replace(expression, "MEMBER_|_NAME.CHILDREN", MyDrilldownMember & ".MEMBERS")
        Else
            expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        End If
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function
    ''' <summary>
    ''' Segment C band over the children or level members: Except of TopPercent at the A+B+C mark
    ''' and at the A+B mark, 90.00 and 80.00 in the example. Returns an empty string when
    ''' SegmentNumber_C is zero or below.
    ''' </summary>
    Public Function GetMdxCommand_C(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500, _
                                     Optional ByVal MySelectionType As SelectionEnum = SelectionEnum.None) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_SUM, MEASURE_|),TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C As String
        Dim percentageA_plus_B As String


        If Me.SegmentNumber_C <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' 0.9 × 100 gives "90.00%" and 0.8 × 100 gives "80.00%" before the culture clean-up below.
        percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
        percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

        If MySelectionType = SelectionEnum.Level Then
            expression = Replace(expression, "MEMBER_|_NAME.CHILDREN", MyDrilldownMember & ".MEMBERS")
        Else
            expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        End If
        ' Outer bound A+B+C, inner bound A+B. Each "_SUM" and "_PREVIOUS" token appears once in
        ' the template and is replaced in full.
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function
    ''' <summary>
    ''' Segment D band over the children or level members, between the 95.00 and 90.00 marks in the
    ''' example. Returns an empty string when SegmentNumber_D is zero or below.
    ''' </summary>
    Public Function GetMdxCommand_D(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500, _
                                     Optional ByVal MySelectionType As SelectionEnum = SelectionEnum.None) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_SUM, MEASURE_|),TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D As String
        Dim percentageA_plus_B_plus_C As String


        If Me.SegmentNumber_D <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' 0.95 and 0.9 scaled to percent; the three-share bound matches the outer bound of
        ' GetMdxCommand_C, so the two bands meet.
        percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

        If MySelectionType = SelectionEnum.Level Then
            expression = Replace(expression, "MEMBER_|_NAME.CHILDREN", MyDrilldownMember & ".MEMBERS")
        Else
            expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        End If
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function
    ''' <summary>
    ''' Segment E band over the children or level members, between the 98.00 and 95.00 marks in the
    ''' example. Returns an empty string when SegmentNumber_E is zero or below.
    ''' </summary>
    Public Function GetMdxCommand_E(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500, _
                                     Optional ByVal MySelectionType As SelectionEnum = SelectionEnum.None) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_SUM, MEASURE_|),TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D_plus_E As String
        Dim percentageA_plus_B_plus_C_plus_D As String


        If Me.SegmentNumber_E <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Five shares sum to 0.98 and four to 0.95 in the example, formatted as "98.00%" and
        ' "95.00%".
        percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

        If MySelectionType = SelectionEnum.Level Then
            expression = Replace(expression, "MEMBER_|_NAME.CHILDREN", MyDrilldownMember & ".MEMBERS")
        Else
            expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        End If
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function
    ''' <summary>
    ''' Segment F band over the children or level members, between the six-share and five-share
    ''' marks, 100.00 and 98.00 in the example. Returns an empty string when SegmentNumber_F is zero
    ''' or below.
    ''' </summary>
    Public Function GetMdxCommand_F(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500, _
                                     Optional ByVal MySelectionType As SelectionEnum = SelectionEnum.None) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_SUM, MEASURE_|),TopPercent({MEMBER_|_NAME.CHILDREN}, PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D_plus_E_plus_F As String
        Dim percentageA_plus_B_plus_C_plus_D_plus_E As String


        If Me.SegmentNumber_F <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' With the six value shares covering the whole running total, the outer bound formats as
        ' "100.00%"; a smaller total of segment values leaves it below 100.
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE + Me.PercentageF) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, "%", "")

        If MySelectionType = SelectionEnum.Level Then
            expression = Replace(expression, "MEMBER_|_NAME.CHILDREN", MyDrilldownMember & ".MEMBERS")
        Else
            expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        End If
        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_plus_F)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        ' The result follows the same fragment order as every other single-segment builder:
        ' SELECT, columns, comma, NON EMPTY, braced row set, AXIS(1), FROM and WHERE.
        Return command

    End Function

#End Region

#Region " Public Shared Functions - A Found - B Found - C Found - ... "

    ''' <summary>
    ''' Builds one query whose rows are up to six calculated members, [A-found] to [F-found], on the
    ''' caller's hierarchy. Each member aggregates the measure over its segment's value band. The
    ''' names of the active segments are joined with commas as the row set, and their definitions go
    ''' into a WITH section placed before SELECT. Each band is cut from the top MyMaxMembers members
    ''' only, so its percentage is taken of that capped set's total, not of the whole level.
    ''' </summary>
    Public Function GetMdxSegement_Aggregate_Found(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    ByRef MyDrilldownHeirarchy As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        ' command collects the SELECT text, withCommand the calculated-member definitions, and
        ' myOnAxis the comma-joined list of defined member names.
        Dim command, withCommand, Calculations, CalculationMember, myOnAxis As String
        command = ""
        withCommand = ""
        myOnAxis = ""

        ' The SELECT part is started before any segment is examined. The WITH part is known only
        ' afterwards and is placed in front at the end.
        command &= "SELECT|"
        command &= MyColumnClause & "|"
        command &= ",|"
        command &= "NON EMPTY|"
        command &= "{|"

        ' Segment A is the only single-bound block: TopPercent over the capped TopCount set, with
        ' no Except.
        If SegmentNumber_A > 0 Then
            '                   Top define percentage
            Calculations = "TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|, MEASURE_|)"
            ' Holds "60.00%" in the example and is cleaned to "60.00" next.
            Dim percentageA As String = FormatedPercentageA
            CalculationMember = ""

            ' Format percentages 
            percentageA = Replace(percentageA, ",", ".")
            percentageA = Replace(percentageA, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)

            ' MyMaxMembers goes in as an integer literal. With the default of 500, TopCount keeps
            ' the 500 members with the highest measure values, and TopPercent then takes its share
            ' of their total.
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|", percentageA)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            ' Assembles "MEMBER <hierarchy>.[A-found] AS 'AGGREGATE({set})'" as pipe-separated
            ' fragments. The single quotes enclose the calculated expression, in the quoted form
            ' that MDX WITH syntax allows.
            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[A-found]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            ' Each definition gets an extra pipe after its closing quote, so consecutive
            ' definitions are separated by an empty fragment.
            withCommand = withCommand & CalculationMember & "|"

            ' A comma is added only before the second and later names, so the row list never
            ' starts or ends with one. With A and C active it reads "<h>.[A-found],<h>.[C-found]".
            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[A-found]"
        End If

        ' The B block runs whether or not A was added, and its lower bound still comes from
        ' PercentageA.
        If SegmentNumber_B > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA, percentageA_plus_B As String

            ' 80.00 and 60.00 in the example, each formatted like FormatedPercentageA.
            percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA = FormatedPercentageA
            CalculationMember = ""


            percentageA = Replace(percentageA, ",", ".")
            percentageA = Replace(percentageA, "%", "")

            percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
            percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)

            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            ' The longer tokens are replaced, so no "_SUM" or "_PREVIOUS" suffix is left behind.
            ' The capped set appears twice in the template and both copies get the same cap and
            ' names.
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[B-found]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[B-found]"
        End If

        ' Defines [C-found] over the band from the 80.00 to the 90.00 mark of the capped set's
        ' total in the example.
        If SegmentNumber_C > 0 Then

            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C, percentageA_plus_B As String

            percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            ' Format percentage A+B and A+B+C
            percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
            percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")


            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)

            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[C-found]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"

            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[C-found]"
        End If

        ' Defines [D-found] over the band from the 90.00 to the 95.00 mark in the example. Its
        ' definition and name are appended after those of any active earlier segments, so the rows
        ' stay in A to F order.
        If SegmentNumber_D > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C_plus_D, percentageA_plus_B_plus_C As String

            percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[D-found]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[D-found]"
        End If

        ' Defines [E-found] over the band from the 95.00 to the 98.00 mark in the example.
        If SegmentNumber_E > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C_plus_D_plus_E, percentageA_plus_B_plus_C_plus_D As String

            percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[E-found]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[E-found]"
        End If
        ' Defines [F-found] over the band from the 98.00 mark to the six-share mark, which is
        ' 100.00 when the segment values cover the whole running total.
        If SegmentNumber_F > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, percentageA_plus_B_plus_C_plus_D_plus_E As String

            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE + Me.PercentageF) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_plus_F)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_plus_E)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[F-found]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[F-found]"
        End If

        ' With no segment active, myOnAxis is empty and the row braces enclose nothing;
        ' withCommand also stays empty, so no WITH section is added.
        command &= myOnAxis & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        ' The WITH keyword is added only when at least one member was defined. The definitions
        ' then precede SELECT, as the MDX WITH clause requires.
        If withCommand <> "" Then
            withCommand = "WITH|" & withCommand
            command = withCommand & "|" & command
        End If

        Return command

    End Function


    ''' <summary>
    ''' Per-segment counterpart of the A block in GetMdxSegement_Aggregate_Found. It returns the
    ''' segment A members themselves as rows instead of one aggregated member. The members come from
    ''' the top MyMaxMembers of the level, so the percentage is of those members' total. Returns an
    ''' empty string when SegmentNumber_A is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_A_Found(ByRef MyColumnClause As String, _
                                      ByRef MyWhereClause As String, _
                                      ByRef MyDrilldownMember As String, _
                                      ByRef MyDrilldownLevel As String, _
                                      ByRef MyMeasure As String, _
                                      ByRef MyCubeName As String, _
                                      Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        ' TopCount caps the level at MyMaxMembers before TopPercent applies the share, the same
        ' nesting the aggregate builder uses for [A-found].
        Dim expression As String = "TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|, MEASURE_|)"
        Dim percentageA As String


        ' Formatted before the gate check, so the share is computed even when the method returns
        ' early.
        percentageA = FormatedPercentageA

        If Me.SegmentNumber_A <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        percentageA = Replace(percentageA, ",", ".")
        percentageA = Replace(percentageA, "%", "")


        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)

        ' With the default cap of 500 and 60.00, the rows are the leading members of the top 500
        ' whose measure reaches 60% of those 500 members' total.
        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        expression = Replace(expression, "PERCENT_|", percentageA)
        expression = Replace(expression, "MEASURE_|", MyMeasure)
        ' No trailing pipe here, so the closing-brace fragment follows the expression directly, as
        ' in the other single-bound A builders.
        command &= expression

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Segment B members from the capped set: Except of TopPercent at 80.00 and at 60.00 of the
    ''' capped total in the example. Returns an empty string when SegmentNumber_B is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_B_Found(ByRef MyColumnClause As String, _
                                       ByRef MyWhereClause As String, _
                                       ByRef MyDrilldownMember As String, _
                                       ByRef MyDrilldownLevel As String, _
                                       ByRef MyMeasure As String, _
                                       ByRef MyCubeName As String, _
                                       Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B As String
        Dim percentageA As String


        If Me.SegmentNumber_B <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA = FormatedPercentageA

        percentageA = Replace(percentageA, ",", ".")
        percentageA = Replace(percentageA, "%", "")

        percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
        percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)

        ' The cap appears in both TopCount calls, and this single Replace fills both, so both
        ' TopPercent calls rank the same capped set.
        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)

        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Segment C members from the capped set, between the 80.00 and 90.00 marks of its total in the
    ''' example. Returns an empty string when SegmentNumber_C is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_C_Found(ByRef MyColumnClause As String, _
                                      ByRef MyWhereClause As String, _
                                      ByRef MyDrilldownMember As String, _
                                       ByRef MyDrilldownLevel As String, _
                                      ByRef MyMeasure As String, _
                                      ByRef MyCubeName As String, _
                                      Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C As String
        Dim percentageA_plus_B As String


        If Me.SegmentNumber_C <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' The A+B+C bound becomes the outer TopPercent and the A+B bound the inner one that Except
        ' removes.
        percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
        percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)

        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)

        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Segment D members from the capped set, between the 90.00 and 95.00 marks in the example.
    ''' Returns an empty string when SegmentNumber_D is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_D_Found(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D As String
        Dim percentageA_plus_B_plus_C As String


        If Me.SegmentNumber_D <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Four-share and three-share marks, 95.00 and 90.00 in the example, formatted to two
        ' decimals before the clean-up.
        percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
        percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)

        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)

        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Segment E members from the capped set, between the 95.00 and 98.00 marks in the example.
    ''' Returns an empty string when SegmentNumber_E is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_E_Found(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D_plus_E As String
        Dim percentageA_plus_B_plus_C_plus_D As String


        If Me.SegmentNumber_E <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Five-share and four-share marks, 98.00 and 95.00 in the example.
        percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
        percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")


        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)

        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)

        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Segment F members from the capped set, between the 98.00 mark and the six-share mark.
    ''' Returns an empty string when SegmentNumber_F is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_F_Found(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
        Dim percentageA_plus_B_plus_C_plus_D_plus_E_plus_F As String
        Dim percentageA_plus_B_plus_C_plus_D_plus_E As String


        If Me.SegmentNumber_F <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' The six shares sum to 1.0 in the example, so the outer TopPercent asks for 100.00 of the
        ' capped total.
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE + Me.PercentageF) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)

        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)

        expression = Replace(expression, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_plus_F)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        ' Same fragment order as the other single-segment builders; the capped TopCount is the
        ' only difference from GetMdxSegement_F.
        Return command

    End Function

#End Region

#Region " Public Shared functions - Expected Members - Expected A - B - C - ... "
    ''' <summary>
    ''' Builds one query whose rows are calculated members [A-expected] to [F-expected], each
    ''' aggregating a slice of members chosen by rank count rather than by value. A named set,
    ''' [CP-ABC-EXPECTED-Members], holds the top MyMaxMembers non-empty members. Each segment takes
    ''' the ranks between the previous and the current cumulative SegmentMember share of that set's
    ''' size. With 500 members and shares 20, 30, 25, 15, 6 and 4, the slices are ranks 1–100,
    ''' 101–250, 251–375, 376–450, 451–480 and 481–500.
    ''' </summary>
    Public Function GetMdxSegement_Aggregate_Expected(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    ByRef MyDrilldownHeirarchy As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        ' SetCommand gathers every named set and calculated member for the WITH section; myOnAxis
        ' collects the calculated member names that form the rows.
        Dim command, Calculations, CalculationMember, myOnAxis, SetCommand As String
        command = ""
        myOnAxis = ""
        SetCommand = ""

        command &= "SELECT|"
        command &= MyColumnClause & "|"
        command &= ",|"
        command &= "NON EMPTY|"
        command &= "{|"

        ' FILTER drops members whose measure is empty before TopCount ranks the rest. The set
        ' size, and with it every slice size, therefore counts only members that have data, up to
        ' MyMaxMembers.
        Calculations = "TopCount(FILTER({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},NOT IsEmpty(MEASURE_|)),MAX_|_MEMBERS,MEASURE_|)"
        Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
        Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)

        Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

        ' This set definition is written without a condition, so SetCommand is never empty and the
        ' query always gets a WITH section, even when no segment is active.
        SetCommand &= "SET|"
        SetCommand &= "[CP-ABC-EXPECTED-Members]|"
        SetCommand &= "AS|"
        SetCommand &= "'|"
        SetCommand = SetCommand & Calculations & "|"
        SetCommand &= "'|"


        ' Segment A is the top slice and needs only one TopCount on the base set, without helper
        ' sets.
        If Me.SegmentNumber_A > 0 Then

            Dim percentageA_Member As String
            Calculations = ""


            ' 20 × 0.01 = 0.2, which formats as "0.20%" because the leading digit is forced, and
            ' is cleaned to the factor "0.20".
            percentageA_Member = FormatNumber(Me.SegmentMember_A * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            ' Format percentages 
            percentageA_Member = Replace(percentageA_Member, ",", ".")
            percentageA_Member = Replace(percentageA_Member, "%", "")

            ' The count of the named set times the share gives the number of top members to keep,
            ' 500 × 0.20 = 100 in the example.
            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|", percentageA_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[A-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            ' The A member is appended right after the base set definition, so the set it
            ' references is defined first.
            SetCommand = SetCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[A-expected]"


        End If

        ' Segment B uses two helper named sets, the top A+B share and the top A share of the base
        ' set, and aggregates their difference.
        If Me.SegmentNumber_B > 0 Then

            Dim percentageA_plus_B_Member, percentageA_Member As String
            Calculations = ""

            ' (20 + 30) × 0.01 = 0.50 and 20 × 0.01 = 0.20. The shares are added as integers
            ' before the multiply, so no rounding builds up across segments.
            percentageA_plus_B_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_Member = FormatNumber(Me.SegmentMember_A * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""


            ' Format percentges A-B and A
            percentageA_Member = Replace(percentageA_Member, ",", ".")
            percentageA_Member = Replace(percentageA_Member, "%", "")

            percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, ",", ".")
            percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, "%", "")

            ' [CP-ABC-EXPECTED-A-B] holds the top 250 of 500 members in the example.
            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)
            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-A-B]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            ' Despite its name, [CP-ABC-EXPECTED-B] holds the top A share, 100 members in the
            ' example, which is the part the Except below removes.
            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-B]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            ' Except of the A+B set and the A-share set leaves ranks 101–250. The fragment carries
            ' pipes inside the braces of the aggregate, so the set text itself spans several
            ' pieces of the result.
            Calculations = ""
            Calculations &= "Except(|"
            Calculations &= "[CP-ABC-EXPECTED-A-B]"
            Calculations &= ",|"
            Calculations &= "[CP-ABC-EXPECTED-B]"
            Calculations &= ")|"

            ' The helper sets are written before the member that uses them, in the same string, so
            ' within the WITH section each set is defined ahead of its first reference.
            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[B-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            SetCommand = SetCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[B-expected]"

        End If

        ' Helper sets [CP-ABC-EXPECTED-A-B-C] (top 0.75, 375 of 500) and [CP-ABC-EXPECTED-C] (top
        ' 0.50, 250 of 500) give ranks 251–375 for [C-expected]. Each segment uses its own helper
        ' set names, so activating several segments never defines the same set twice.
        If Me.SegmentNumber_C > 0 Then

            Dim percentageA_plus_B_plus_C_Member, percentageA_plus_B_Member As String
            Calculations = ""

            ' (20 + 30 + 25) × 0.01 = 0.75 and (20 + 30) × 0.01 = 0.50 in the example.
            percentageA_plus_B_plus_C_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""
            ' Format percentages 
            percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, ",", ".")
            percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, "%", "")

            percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, ",", ".")
            percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, "%", "")


            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)
            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-A-B-C]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)
            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-C]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            Calculations = ""

            Calculations &= "Except(|"
            Calculations &= "[CP-ABC-EXPECTED-A-B-C]"
            Calculations &= ",|"
            Calculations &= "[CP-ABC-EXPECTED-C]"
            Calculations &= ")|"

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[C-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"

            SetCommand = SetCommand & CalculationMember & "|"


            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[C-expected]"

        End If

        ' [D-expected] is the top 0.90 (450 members) minus the top 0.75 (375), that is ranks
        ' 376–450 of the base set.
        If Me.SegmentNumber_D > 0 Then

            Dim percentageA_plus_B_plus_C_plus_D_Member, percentageA_plus_B_plus_C_Member As String
            Calculations = ""

            percentageA_plus_B_plus_C_plus_D_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"

            CalculationMember = ""
            ' Format percentages 
            percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, ",", ".")
            percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, "%", "")

            percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, ",", ".")
            percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, "%", "")

            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-A-B-C-D]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)
            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-D]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            Calculations = ""

            Calculations &= "Except(|"
            Calculations &= "[CP-ABC-EXPECTED-A-B-C-D]"
            Calculations &= ",|"
            Calculations &= "[CP-ABC-EXPECTED-D]"
            Calculations &= ")|"

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[D-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"

            SetCommand = SetCommand & CalculationMember & "|"


            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[D-expected]"

        End If

        ' [E-expected] is the top 0.96 (480 members) minus the top 0.90 (450), that is ranks
        ' 451–480.
        If Me.SegmentNumber_E > 0 Then

            Dim percentageA_plus_B_plus_C_plus_D_plus_E_Member, percentageA_plus_B_plus_C_plus_D_Member As String
            Calculations = ""

            percentageA_plus_B_plus_C_plus_D_plus_E_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C_plus_D_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"

            ' Format percentages 
            CalculationMember = ""
            percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, ",", ".")
            percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, "%", "")

            percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, "%", "")


            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-A-B-C-D-E]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)
            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-E]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"


            Calculations = ""

            Calculations &= "Except(|"
            Calculations &= "[CP-ABC-EXPECTED-A-B-C-D-E]"
            Calculations &= ",|"
            Calculations &= "[CP-ABC-EXPECTED-E]"
            Calculations &= ")|"

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[E-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"

            SetCommand = SetCommand & CalculationMember & "|"


            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[E-expected]"

        End If

        ' [F-expected] is the top 1.00 (500 members) minus the top 0.96 (480), that is ranks
        ' 481–500. When the six shares add up to 100, the outer helper set is the whole base set.
        If Me.SegmentNumber_F > 0 Then

            Dim percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member, percentageA_plus_B_plus_C_plus_D_plus_E_Member As String
            Calculations = ""

            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E + Me.SegmentMember_F) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C_plus_D_plus_E_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""
            ' Format percentages 
            percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, "%", "")

            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member, "%", "")

            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-A-B-C-D-E-F]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            Calculations = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_plus_E_Member)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "SET|"
            CalculationMember &= "[CP-ABC-EXPECTED-F]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember = CalculationMember & Calculations & "|"
            CalculationMember &= "'|"

            Calculations = ""

            Calculations &= "Except(|"
            Calculations &= "[CP-ABC-EXPECTED-A-B-C-D-E-F]"
            Calculations &= ",|"
            Calculations &= "[CP-ABC-EXPECTED-F]"
            Calculations &= ")|"


            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[F-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"

            SetCommand = SetCommand & CalculationMember & "|"


            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[F-expected]"

        End If


        ' The rows are assembled as in the Found aggregate. With no segment active the braces
        ' enclose nothing, but the WITH section still carries the base set.
        command &= myOnAxis & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"


        ' Always true here, because the base set definition was added without a condition.
        If SetCommand <> "" Then
            SetCommand = "WITH|" & SetCommand
            command = SetCommand & "|" & command
        End If

        Return command

    End Function
    ''' <summary>
    ''' Per-segment form of the count-based slice for A. It defines the base set and a top-share set
    ''' in a WITH section and returns the members of [CP-ABC-EXPECTED-A] themselves as rows. Returns
    ''' an empty string when SegmentNumber_A is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_A_Expected(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim percentageA_Member As String
        Dim SetSegmentMember, CalculationSegment, CalculationMember As String
        Dim WithCommand As String
        SetSegmentMember = ""
        CalculationSegment = ""
        WithCommand = ""
        CalculationMember = ""
        ' Checked after the locals are initialised but before any text is built, so an inactive
        ' segment returns the still-empty command.
        If Me.SegmentNumber_A <= 0 Then Return command

        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Same capped, non-empty base set as in GetMdxSegement_Aggregate_Expected, so this slice
        ' matches the [A-expected] member.
        CalculationSegment = "TopCount(FILTER({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},NOT IsEmpty(MEASURE_|)),MAX_|_MEMBERS,MEASURE_|)"
        percentageA_Member = FormatNumber(Me.SegmentMember_A * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        ' Format percentages 
        percentageA_Member = Replace(percentageA_Member, ",", ".")
        percentageA_Member = Replace(percentageA_Member, "%", "")

        CalculationSegment = Replace(CalculationSegment, "MEMBER_|_NAME", MyDrilldownMember)
        CalculationSegment = Replace(CalculationSegment, "LEVEL_|_NAME", MyDrilldownLevel)
        CalculationSegment = Replace(CalculationSegment, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|", percentageA_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        ' The base set and the segment set are chained in this one string, base set first, so the
        ' second set can reference it.
        SetSegmentMember = ""
        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-Members]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        ' Top 0.20 of the base set, 100 of 500 members in the example.
        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|", percentageA_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)
        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-A]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"
        WithCommand = WithCommand & SetSegmentMember & "|"

        ' Only the set name goes into the row braces; its definition lives in the WITH part
        ' prepended below.
        CalculationMember &= "[CP-ABC-EXPECTED-A]"
        command &= CalculationMember & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        ' WithCommand is always filled by this point, so both checks pass and the WITH section is
        ' placed in front, with a pipe between it and SELECT.
        If WithCommand <> "" Then WithCommand = "WITH|" & WithCommand
        If WithCommand <> "" Then command = WithCommand & "|" & command

        Return command

    End Function
    ''' <summary>
    ''' Returns the members of slice B directly: Except of the top A+B share and the top A share of
    ''' the capped non-empty set, ranks 101–250 of 500 in the example. Returns an empty string when
    ''' SegmentNumber_B is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_B_Expected(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim percentageA_plus_B_Member, percentageA_Member As String
        Dim CalculationMember, CalculationSegment, SetSegmentMember As String
        Dim WithCommand As String
        WithCommand = ""
        CalculationMember = ""
        CalculationSegment = ""
        SetSegmentMember = ""
        ' Gate on SegmentNumber_B only. SegmentMember_A still sets the lower edge of the slice
        ' even when segment A is inactive.
        If Me.SegmentNumber_B <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"
        CalculationSegment = "TopCount(FILTER({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},NOT IsEmpty(MEASURE_|)),MAX_|_MEMBERS,MEASURE_|)"
        percentageA_plus_B_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_Member = FormatNumber(Me.SegmentMember_A * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        ' Format percentges A-B and A
        percentageA_Member = Replace(percentageA_Member, ",", ".")
        percentageA_Member = Replace(percentageA_Member, "%", "")

        percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, ",", ".")
        percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, "%", "")

        CalculationSegment = Replace(CalculationSegment, "MEMBER_|_NAME", MyDrilldownMember)
        CalculationSegment = Replace(CalculationSegment, "LEVEL_|_NAME", MyDrilldownLevel)

        CalculationSegment = Replace(CalculationSegment, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember = ""
        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-Members]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        ' Top 0.50 of the base set, 250 of 500 members in the example.
        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_SUM", percentageA_plus_B_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-A-B]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        ' [CP-ABC-EXPECTED-B] again holds the top A share, 0.20 of the base set, which is the part
        ' removed from the A+B set.
        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_PREVIOUS", percentageA_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-B]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"
        WithCommand = WithCommand & SetSegmentMember & "|"

        CalculationMember = ""
        ' The Except expression goes straight into the row braces instead of into a calculated
        ' member, so the rows are individual members rather than one aggregate.
        CalculationMember &= "Except(|"
        CalculationMember &= "[CP-ABC-EXPECTED-A-B]"
        CalculationMember &= ",|"
        CalculationMember &= "[CP-ABC-EXPECTED-B]"
        CalculationMember &= ")|"

        command &= CalculationMember & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        ' As in the A variant, WithCommand is always filled here, and the WITH section is
        ' prepended.
        If WithCommand <> "" Then WithCommand = "WITH|" & WithCommand
        If WithCommand <> "" Then command = WithCommand & "|" & command

        Return command

    End Function
    ''' <summary>
    ''' Returns the members of slice C: Except of the top A+B+C share and the top A+B share of the
    ''' base set, ranks 251–375 of 500 in the example. Returns an empty string when SegmentNumber_C
    ''' is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_C_Expected(ByRef MyColumnClause As String, _
                                   ByRef MyWhereClause As String, _
                                   ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                   ByRef MyMeasure As String, _
                                   ByRef MyCubeName As String, _
                                   Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim percentageA_plus_B_plus_C_Member, percentageA_plus_B_Member As String
        Dim CalculationMember, CalculationSegment, SetSegmentMember As String
        Dim WithCommand As String
        WithCommand = ""
        CalculationMember = ""
        CalculationSegment = ""
        SetSegmentMember = ""

        If Me.SegmentNumber_C <= 0 Then Return command

        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        CalculationSegment = "TopCount(FILTER({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},NOT IsEmpty(MEASURE_|)),MAX_|_MEMBERS,MEASURE_|)"
        ' Factors 0.75 and 0.50 in the example, from (20 + 30 + 25) and (20 + 30) whole percents.
        percentageA_plus_B_plus_C_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        ' Format percentages
        percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, ",", ".")
        percentageA_plus_B_Member = Replace(percentageA_plus_B_Member, "%", "")

        percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, ",", ".")
        percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, "%", "")

        CalculationSegment = Replace(CalculationSegment, "MEMBER_|_NAME", MyDrilldownMember)
        CalculationSegment = Replace(CalculationSegment, "LEVEL_|_NAME", MyDrilldownLevel)
        CalculationSegment = Replace(CalculationSegment, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember = ""
        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-Members]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_SUM", percentageA_plus_B_plus_C_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-A-B-C]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_PREVIOUS", percentageA_plus_B_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-C]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"
        WithCommand = WithCommand & SetSegmentMember & "|"

        ' [CP-ABC-EXPECTED-C] holds the top A+B share, so Except removes ranks 1–250 from the
        ' 375-member set.
        CalculationMember = ""
        CalculationMember &= "Except(|"
        CalculationMember &= "[CP-ABC-EXPECTED-A-B-C]"
        CalculationMember &= ",|"
        CalculationMember &= "[CP-ABC-EXPECTED-C]"
        CalculationMember &= ")|"

        command &= CalculationMember & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        If WithCommand <> "" Then WithCommand = "WITH|" & WithCommand
        If WithCommand <> "" Then command = WithCommand & "|" & command

        Return command

    End Function
    ''' <summary>
    ''' Returns the members of slice D: top 0.90 minus top 0.75 of the base set, ranks 376–450 of
    ''' 500 in the example. Returns an empty string when SegmentNumber_D is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_D_Expected(ByRef MyColumnClause As String, _
                                   ByRef MyWhereClause As String, _
                                   ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                   ByRef MyMeasure As String, _
                                   ByRef MyCubeName As String, _
                                   Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim percentageA_plus_B_plus_C_plus_D_Member, percentageA_plus_B_plus_C_Member As String
        Dim CalculationMember, CalculationSegment, SetSegmentMember As String
        Dim WithCommand As String
        WithCommand = ""
        CalculationMember = ""
        CalculationSegment = ""
        SetSegmentMember = ""

        If Me.SegmentNumber_D <= 0 Then Return command

        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        CalculationSegment = "TopCount(FILTER({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},NOT IsEmpty(MEASURE_|)),MAX_|_MEMBERS,MEASURE_|)"
        ' Four-share and three-share factors, 0.90 and 0.75 in the example.
        percentageA_plus_B_plus_C_plus_D_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        ' Format percentages
        percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, ",", ".")
        percentageA_plus_B_plus_C_Member = Replace(percentageA_plus_B_plus_C_Member, "%", "")

        percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, ",", ".")
        percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, "%", "")

        CalculationSegment = Replace(CalculationSegment, "MEMBER_|_NAME", MyDrilldownMember)
        CalculationSegment = Replace(CalculationSegment, "LEVEL_|_NAME", MyDrilldownLevel)
        CalculationSegment = Replace(CalculationSegment, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember = ""
        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-Members]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-A-B-C-D]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-D]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"
        WithCommand = WithCommand & SetSegmentMember & "|"

        CalculationMember = ""
        CalculationMember &= "Except(|"
        CalculationMember &= "[CP-ABC-EXPECTED-A-B-C-D]"
        CalculationMember &= ",|"
        CalculationMember &= "[CP-ABC-EXPECTED-D]"
        CalculationMember &= ")|"

        command &= CalculationMember & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        If WithCommand <> "" Then WithCommand = "WITH|" & WithCommand
        If WithCommand <> "" Then command = WithCommand & "|" & command

        Return command

    End Function
    ''' <summary>
    ''' Returns the members of slice E: top 0.96 minus top 0.90 of the base set, ranks 451–480 of
    ''' 500 in the example. Returns an empty string when SegmentNumber_E is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_E_Expected(ByRef MyColumnClause As String, _
                                   ByRef MyWhereClause As String, _
                                   ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                   ByRef MyMeasure As String, _
                                   ByRef MyCubeName As String, _
                                   Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty

        Dim percentageA_plus_B_plus_C_plus_D_plus_E_Member, percentageA_plus_B_plus_C_plus_D_Member As String
        Dim CalculationMember, CalculationSegment, SetSegmentMember As String
        Dim WithCommand As String
        WithCommand = ""
        CalculationMember = ""
        CalculationSegment = ""
        SetSegmentMember = ""

        If Me.SegmentNumber_E <= 0 Then Return command

        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        CalculationSegment = "TopCount(FILTER({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},NOT IsEmpty(MEASURE_|)),MAX_|_MEMBERS,MEASURE_|)"
        ' Five-share and four-share factors, 0.96 and 0.90 in the example.
        percentageA_plus_B_plus_C_plus_D_plus_E_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        ' Format percentages
        percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, ",", ".")
        percentageA_plus_B_plus_C_plus_D_Member = Replace(percentageA_plus_B_plus_C_plus_D_Member, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, "%", "")

        CalculationSegment = Replace(CalculationSegment, "MEMBER_|_NAME", MyDrilldownMember)
        CalculationSegment = Replace(CalculationSegment, "LEVEL_|_NAME", MyDrilldownLevel)
        CalculationSegment = Replace(CalculationSegment, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember = ""
        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-Members]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-A-B-C-D-E]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-E]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"
        WithCommand = WithCommand & SetSegmentMember & "|"

        CalculationMember = ""
        CalculationMember &= "Except(|"
        CalculationMember &= "[CP-ABC-EXPECTED-A-B-C-D-E]"
        CalculationMember &= ",|"
        CalculationMember &= "[CP-ABC-EXPECTED-E]"
        CalculationMember &= ")|"

        command &= CalculationMember & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        If WithCommand <> "" Then WithCommand = "WITH|" & WithCommand
        If WithCommand <> "" Then command = WithCommand & "|" & command

        Return command

    End Function
    ''' <summary>
    ''' Returns the members of slice F: the full six-share set minus the top 0.96, ranks 481–500 of
    ''' 500 in the example. Returns an empty string when SegmentNumber_F is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_F_Expected(ByRef MyColumnClause As String, _
                                   ByRef MyWhereClause As String, _
                                   ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                   ByRef MyMeasure As String, _
                                   ByRef MyCubeName As String, _
                                   Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member As String
        Dim percentageA_plus_B_plus_C_plus_D_plus_E_Member As String
        Dim CalculationMember, CalculationSegment, SetSegmentMember As String
        Dim WithCommand As String
        WithCommand = ""
        CalculationMember = ""
        CalculationSegment = ""
        SetSegmentMember = ""

        If Me.SegmentNumber_F <= 0 Then Return command

        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        CalculationSegment = "TopCount(FILTER({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},NOT IsEmpty(MEASURE_|)),MAX_|_MEMBERS,MEASURE_|)"
        ' With the example shares adding to 100, the six-share factor is 1.00 and the outer set is
        ' the whole base set.
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E + Me.SegmentMember_F) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        percentageA_plus_B_plus_C_plus_D_plus_E_Member = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        ' Format percentages
        percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_Member, "%", "")

        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member, ",", ".")
        percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member, "%", "")

        CalculationSegment = Replace(CalculationSegment, "MEMBER_|_NAME", MyDrilldownMember)
        CalculationSegment = Replace(CalculationSegment, "LEVEL_|_NAME", MyDrilldownLevel)
        CalculationSegment = Replace(CalculationSegment, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember = ""
        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-Members]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_SUM,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_plus_F_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-A-B-C-D-E-F]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"

        CalculationSegment = "TopCount([CP-ABC-EXPECTED-Members],Count([CP-ABC-EXPECTED-Members])*PERCENT_|_PREVIOUS,MEASURE_|)"
        CalculationSegment = Replace(CalculationSegment, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_plus_E_Member)
        CalculationSegment = Replace(CalculationSegment, "MEASURE_|", MyMeasure)

        SetSegmentMember &= "SET|"
        SetSegmentMember &= "[CP-ABC-EXPECTED-F]|"
        SetSegmentMember &= "AS|"
        SetSegmentMember &= "'|"
        SetSegmentMember = SetSegmentMember & CalculationSegment & "|"
        SetSegmentMember &= "'|"
        WithCommand = WithCommand & SetSegmentMember & "|"

        ' [CP-ABC-EXPECTED-F] holds the A to E share, so only the members past rank 480 remain.
        CalculationMember = ""
        CalculationMember &= "Except(|"
        CalculationMember &= "[CP-ABC-EXPECTED-A-B-C-D-E-F]"
        CalculationMember &= ",|"
        CalculationMember &= "[CP-ABC-EXPECTED-F]"
        CalculationMember &= ")|"

        command &= CalculationMember & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        If WithCommand <> "" Then WithCommand = "WITH|" & WithCommand
        If WithCommand <> "" Then command = WithCommand & "|" & command

        Return command

    End Function
#End Region

#Region " Public Shared Functions - Default Expected A " 

    ''' <summary>
    ''' Same structure as the Found aggregate: value bands of the top MyMaxMembers members, defined
    ''' as calculated members in a WITH section, but named [A-expected] to [F-expected]. The bands
    ''' come from the value-share properties, not from the SegmentMember counts. In the example they
    ''' are cut at 60.00, 80.00, 90.00, 95.00, 98.00 and 100.00 of the capped set's total.
    ''' </summary>
    Public Function GetMdxSegement_Aggregate_Expected1(ByRef MyColumnClause As String, _
                                    ByRef MyWhereClause As String, _
                                    ByRef MyDrilldownMember As String, _
                                    ByRef MyDrilldownLevel As String, _
                                    ByRef MyMeasure As String, _
                                    ByRef MyCubeName As String, _
                                    ByRef MyDrilldownHeirarchy As String, _
                                    Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command, withCommand, Calculations, CalculationMember, myOnAxis As String
        command = ""
        withCommand = ""
        myOnAxis = ""

        command &= "SELECT|"
        command &= MyColumnClause & "|"
        command &= ",|"
        command &= "NON EMPTY|"
        command &= "{|"

        ' Segment A keeps the single-bound TopPercent over the capped set, with no Except.
        If SegmentNumber_A > 0 Then
            '                   Top define percentage
            Calculations = "TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|, MEASURE_|)"
            Dim percentageA As String = FormatedPercentageA
            CalculationMember = ""

            ' Format percentages 
            percentageA = Replace(percentageA, ",", ".")
            percentageA = Replace(percentageA, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)

            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|", percentageA)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            ' The member is named "-expected" although its band comes from PercentageA, exactly as
            ' for [A-found].
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[A-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[A-expected]"
        End If

        ' Band 60.00 to 80.00 of the capped total in the example, defined as [B-expected].
        If SegmentNumber_B > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA, percentageA_plus_B As String

            percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA = FormatedPercentageA
            CalculationMember = ""


            percentageA = Replace(percentageA, ",", ".")
            percentageA = Replace(percentageA, "%", "")

            percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
            percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)

            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[B-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[B-expected]"
        End If

        ' Band 80.00 to 90.00 in the example, defined as [C-expected].
        If SegmentNumber_C > 0 Then

            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C, percentageA_plus_B As String

            percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B = FormatNumber((Me.PercentageA + Me.PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            ' Format percentage A+B and A+B+C
            percentageA_plus_B = Replace(percentageA_plus_B, ",", ".")
            percentageA_plus_B = Replace(percentageA_plus_B, "%", "")

            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")


            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)

            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[C-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"

            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[C-expected]"
        End If

        ' Band 90.00 to 95.00 in the example, defined as [D-expected].
        If SegmentNumber_D > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C_plus_D, percentageA_plus_B_plus_C As String

            percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, ",", ".")
            percentageA_plus_B_plus_C = Replace(percentageA_plus_B_plus_C, "%", "")

            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)
            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[D-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[D-expected]"
        End If

        ' Band 95.00 to 98.00 in the example, defined as [E-expected].
        If SegmentNumber_E > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C_plus_D_plus_E, percentageA_plus_B_plus_C_plus_D As String

            percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C_plus_D = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, ",", ".")
            percentageA_plus_B_plus_C_plus_D = Replace(percentageA_plus_B_plus_C_plus_D, "%", "")

            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[E-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[E-expected]"
        End If
        ' Band 98.00 to 100.00 when the segment values cover the whole running total, defined as
        ' [F-expected].
        If SegmentNumber_F > 0 Then
            '                   Top define percentage
            Calculations = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, percentageA_plus_B_plus_C_plus_D_plus_E As String

            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE + Me.PercentageF) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            percentageA_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.PercentageA + Me.PercentageB + Me.PercentageC + Me.PercentageD + Me.PercentageE) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            CalculationMember = ""

            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E = Replace(percentageA_plus_B_plus_C_plus_D_plus_E, "%", "")

            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, ",", ".")
            percentageA_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(percentageA_plus_B_plus_C_plus_D_plus_E_plus_F, "%", "")

            Calculations = Replace(Calculations, "MEMBER_|_NAME", MyDrilldownMember)
            Calculations = Replace(Calculations, "LEVEL_|_NAME", MyDrilldownLevel)
            Calculations = Replace(Calculations, "MAX_|_MEMBERS", MyMaxMembers.ToString)
            Calculations = Replace(Calculations, "PERCENT_|_SUM", percentageA_plus_B_plus_C_plus_D_plus_E_plus_F)
            Calculations = Replace(Calculations, "PERCENT_|_PREVIOUS", percentageA_plus_B_plus_C_plus_D_plus_E)
            Calculations = Replace(Calculations, "MEASURE_|", MyMeasure)

            CalculationMember &= "MEMBER|"
            CalculationMember = CalculationMember & MyDrilldownHeirarchy & ".[F-expected]|"
            CalculationMember &= "AS|"
            CalculationMember &= "'|"
            CalculationMember &= "AGGREGATE|"
            CalculationMember &= "(|"
            CalculationMember = CalculationMember & "{" & Calculations & "}|"
            CalculationMember &= ")|"
            CalculationMember &= "'|"
            withCommand = withCommand & CalculationMember & "|"

            If myOnAxis <> "" Then myOnAxis &= ","
            myOnAxis = myOnAxis & MyDrilldownHeirarchy & ".[F-expected]"
        End If

        command &= myOnAxis & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        ' WITH is added only if at least one segment defined a member, because this builder has no
        ' unconditional base set.
        If withCommand <> "" Then
            withCommand = "WITH|" & withCommand
            command = withCommand & "|" & command
        End If

        Return command

    End Function

    ''' <summary>
    ''' Count-based slice for A without named sets. It uses TopCount over all descendants at the
    ''' level, with the count taken from the size of the capped top-MyMaxMembers set times the
    ''' member share. With 500 capped members and SegmentMember_A 20, it asks for 500 × 0.20 = 100
    ''' top members. Returns an empty string when SegmentNumber_A is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_A_Expected1(ByRef MyColumnClause As String, _
                                      ByRef MyWhereClause As String, _
                                      ByRef MyDrilldownMember As String, _
                                      ByRef MyDrilldownLevel As String, _
                                      ByRef MyMeasure As String, _
                                      ByRef MyCubeName As String, _
                                      Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        ' Count(TopCount(set, cap, measure)) is the smaller of the cap and the number of members
        ' at the level, so the share is applied to that size. The share is parenthesised so the
        ' literal reads as one factor.
        Dim expression As String = "TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|),MEASURE_|)"
        Dim expectedMember As String


        ' Formatted before the gate check, so the share is computed even when the method returns
        ' early.
        expectedMember = FormatNumber(Me.SegmentMember_A * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"

        ' An inactive segment returns the empty command before any text is added.
        If Me.SegmentNumber_A <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"


        expectedMember = Replace(expectedMember, ",", ".")
        expectedMember = Replace(expectedMember, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)

        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        ' The factor replaces the bare "PERCENT_|" token, the only percent token in this template.
        expression = Replace(expression, "PERCENT_|", expectedMember)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        ' Appended without a trailing pipe, as in the other single-bound A builders.
        command &= expression

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Count-based slice for B without named sets: Except of two TopCount calls on the full level,
    ''' for the top A+B share and the top A share of the capped count. That is ranks 101–250 when
    ''' 500 members are available. Returns an empty string when SegmentNumber_B is zero or below.
    ''' </summary>
    Public Function GetMdxSegement_B_Expected1(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                     ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        ' The capped count appears twice in the template, and each "_SUM" and "_PREVIOUS" factor
        ' sits in parentheses next to it.
        Dim expression As String = "Except(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_SUM),MEASURE_|),TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_PREVIOUS),MEASURE_|))"
        Dim expectedMember_B_plus_A As String
        Dim expectedMember_A As String


        If Me.SegmentNumber_B <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Factors 0.50 and 0.20 in the example, summed as integers before scaling.
        expectedMember_B_plus_A = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        expectedMember_A = FormatNumber(Me.SegmentMember_A * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"


        expectedMember_A = Replace(expectedMember_A, ",", ".")
        expectedMember_A = Replace(expectedMember_A, "%", "")

        expectedMember_B_plus_A = Replace(expectedMember_B_plus_A, ",", ".")
        expectedMember_B_plus_A = Replace(expectedMember_B_plus_A, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        expression = Replace(expression, "PERCENT_|_SUM", expectedMember_B_plus_A)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", expectedMember_A)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Count-based slice for C without named sets: top 0.75 minus top 0.50 of the capped count,
    ''' ranks 251–375 of 500 in the example. Returns an empty string when SegmentNumber_C is zero or
    ''' below.
    ''' </summary>
    Public Function GetMdxSegement_C_Expected1(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                      ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_SUM),MEASURE_|),TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_PREVIOUS),MEASURE_|))"
        Dim expectedMember_A_plus_B_plus_C As String
        Dim expectedMember_A_plus_B As String


        If Me.SegmentNumber_C <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Three-share and two-share factors, 0.75 and 0.50 in the example.
        expectedMember_A_plus_B_plus_C = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        expectedMember_A_plus_B = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"

        expectedMember_A_plus_B = Replace(expectedMember_A_plus_B, ",", ".")
        expectedMember_A_plus_B = Replace(expectedMember_A_plus_B, "%", "")

        expectedMember_A_plus_B_plus_C = Replace(expectedMember_A_plus_B_plus_C, ",", ".")
        expectedMember_A_plus_B_plus_C = Replace(expectedMember_A_plus_B_plus_C, "%", "")


        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        expression = Replace(expression, "PERCENT_|_SUM", expectedMember_A_plus_B_plus_C)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", expectedMember_A_plus_B)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Count-based slice for D without named sets: top 0.90 minus top 0.75 of the capped count,
    ''' ranks 376–450 of 500 in the example. Returns an empty string when SegmentNumber_D is zero or
    ''' below.
    ''' </summary>
    Public Function GetMdxSegement_D_Expected1(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                      ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_SUM),MEASURE_|),TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_PREVIOUS),MEASURE_|))"
        Dim expectedMember_A_plus_B_plus_C_plus_D As String
        Dim expectedMember_A_plus_B_plus_C As String


        If Me.SegmentNumber_D <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Four-share and three-share factors, 0.90 and 0.75 in the example.
        expectedMember_A_plus_B_plus_C_plus_D = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        expectedMember_A_plus_B_plus_C = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"

        expectedMember_A_plus_B_plus_C = Replace(expectedMember_A_plus_B_plus_C, ",", ".")
        expectedMember_A_plus_B_plus_C = Replace(expectedMember_A_plus_B_plus_C, "%", "")

        expectedMember_A_plus_B_plus_C_plus_D = Replace(expectedMember_A_plus_B_plus_C_plus_D, ",", ".")
        expectedMember_A_plus_B_plus_C_plus_D = Replace(expectedMember_A_plus_B_plus_C_plus_D, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        expression = Replace(expression, "PERCENT_|_SUM", expectedMember_A_plus_B_plus_C_plus_D)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", expectedMember_A_plus_B_plus_C)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Count-based slice for E without named sets: top 0.96 minus top 0.90 of the capped count,
    ''' ranks 451–480 of 500 in the example. Returns an empty string when SegmentNumber_E is zero or
    ''' below.
    ''' </summary>
    Public Function GetMdxSegement_E_Expected1(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                      ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_SUM),MEASURE_|),TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_PREVIOUS),MEASURE_|))"
        Dim expectedMember_A_plus_B_plus_C_plus_D_plus_E As String
        Dim expectedMember_A_plus_B_plus_C_plus_D As String


        If Me.SegmentNumber_E <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' Five-share and four-share factors, 0.96 and 0.90 in the example.
        expectedMember_A_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        expectedMember_A_plus_B_plus_C_plus_D = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"

        expectedMember_A_plus_B_plus_C_plus_D = Replace(expectedMember_A_plus_B_plus_C_plus_D, ",", ".")
        expectedMember_A_plus_B_plus_C_plus_D = Replace(expectedMember_A_plus_B_plus_C_plus_D, "%", "")

        expectedMember_A_plus_B_plus_C_plus_D_plus_E = Replace(expectedMember_A_plus_B_plus_C_plus_D_plus_E, ",", ".")
        expectedMember_A_plus_B_plus_C_plus_D_plus_E = Replace(expectedMember_A_plus_B_plus_C_plus_D_plus_E, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        expression = Replace(expression, "PERCENT_|_SUM", expectedMember_A_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", expectedMember_A_plus_B_plus_C_plus_D)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        Return command

    End Function

    ''' <summary>
    ''' Count-based slice for F without named sets: top 1.00 minus top 0.96 of the capped count,
    ''' ranks 481–500 of 500 in the example. Returns an empty string when SegmentNumber_F is zero or
    ''' below.
    ''' </summary>
    Public Function GetMdxSegement_F_Expected1(ByRef MyColumnClause As String, _
                                     ByRef MyWhereClause As String, _
                                     ByRef MyDrilldownMember As String, _
                                      ByRef MyDrilldownLevel As String, _
                                     ByRef MyMeasure As String, _
                                     ByRef MyCubeName As String, _
                                     Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim command As String = String.Empty
        Dim expression As String = "Except(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_SUM),MEASURE_|),TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},Count(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|))*(PERCENT_|_PREVIOUS),MEASURE_|))"
        Dim expectedMember_A_plus_B_plus_C_plus_D_plus_E_plus_F As String
        Dim expectedMember_A_plus_B_plus_C_plus_D_plus_E As String


        If Me.SegmentNumber_F <= 0 Then Return command
        command &= "SELECT|"

        command &= MyColumnClause & "|"

        command &= ",|"
        command &= "NON EMPTY|"

        command &= "{|"

        ' With the example shares adding to 100, the six-share factor is 1.00, so the outer
        ' TopCount asks for the full capped count.
        expectedMember_A_plus_B_plus_C_plus_D_plus_E_plus_F = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E + Me.SegmentMember_F) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"
        expectedMember_A_plus_B_plus_C_plus_D_plus_E = FormatNumber((Me.SegmentMember_A + Me.SegmentMember_B + Me.SegmentMember_C + Me.SegmentMember_D + Me.SegmentMember_E) * 0.01, 2, TriState.True, TriState.False, TriState.True) & "%"

        expectedMember_A_plus_B_plus_C_plus_D_plus_E = Replace(expectedMember_A_plus_B_plus_C_plus_D_plus_E, ",", ".")
        expectedMember_A_plus_B_plus_C_plus_D_plus_E = Replace(expectedMember_A_plus_B_plus_C_plus_D_plus_E, "%", "")

        expectedMember_A_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(expectedMember_A_plus_B_plus_C_plus_D_plus_E_plus_F, ",", ".")
        expectedMember_A_plus_B_plus_C_plus_D_plus_E_plus_F = Replace(expectedMember_A_plus_B_plus_C_plus_D_plus_E_plus_F, "%", "")

        expression = Replace(expression, "MEMBER_|_NAME", MyDrilldownMember)
        expression = Replace(expression, "LEVEL_|_NAME", MyDrilldownLevel)
        expression = Replace(expression, "MAX_|_MEMBERS", MyMaxMembers.ToString)
        expression = Replace(expression, "PERCENT_|_SUM", expectedMember_A_plus_B_plus_C_plus_D_plus_E_plus_F)
        expression = Replace(expression, "PERCENT_|_PREVIOUS", expectedMember_A_plus_B_plus_C_plus_D_plus_E)
        expression = Replace(expression, "MEASURE_|", MyMeasure)

        command &= expression & "|"

        command &= "}|"

        command &= "ON AXIS(1)|"
        command &= "FROM|[" & MyCubeName & "]|"

        command &= MyWhereClause & "|"

        ' Same fragment layout as the other Expected1 builders; only the two factors differ
        ' between the letters.
        Return command

    End Function


#End Region


End Class
