''' <summary>This class shows summary information on the result after processing the ABC analysis.</summary>
''' <remarks>The values that create the segmentation will be stored in this class.</remarks>
Public Class ABCAnalysisSummary

    ''' <summary>
    ''' Holds a total that is only stored and handed back through ParentSum. None of the percentage
    ''' or MDX code in this class reads it.
    ''' </summary>
    Private mvarParentSum As Double = 0
    ''' <summary>
    ''' Denominator for PercentageA, PercentageB and PercentageC. While it is zero or negative, each
    ''' of those shares reports 0 instead of dividing.
    ''' </summary>
    Private mvarRunningSum As Double = 0
    ''' <summary>
    ''' Measure totals assigned to each segment. Each is divided by the running sum to give that
    ''' segment's share, so the three shares add up to 1 only when the three values add up to the
    ''' running sum.
    ''' </summary>
    Private mvarSegmentValue_A As Double = 0
    Private mvarSegmentValue_B As Double = 0
    Private mvarSegmentValue_C As Double = 0
    ''' <summary>
    ''' Member counts per segment. A count of zero or less makes the matching MDX builders return an
    ''' empty string. The counts also set the start and length of the Subset windows in the
    ''' GetMdxCommand functions.
    ''' </summary>
    Private mvarSegmentNumber_A As Integer = 0
    Private mvarSegmentNumber_B As Integer = 0
    Private mvarSegmentNumber_C As Integer = 0
    ''' <summary>
    ''' Not cleared by Reset, so it keeps its value from one analysis to the next.
    ''' </summary>
    Private mvarSimulation As SimulationType

    Public Property Simulation() As SimulationType
        Get
            Return mvarSimulation
        End Get
        Set(ByVal value As SimulationType)
            mvarSimulation = value
        End Set
    End Property

    Public Property ParentSum() As Double
        Get
            Return mvarParentSum
        End Get
        Set(ByVal value As Double)
            mvarParentSum = value
        End Set
    End Property

    Public Property RunningSum() As Double
        Get
            Return mvarRunningSum
        End Get
        Set(ByVal value As Double)
            mvarRunningSum = value
        End Set
    End Property

    Public Property SegmentValue_A() As Double
        Get
            Return mvarSegmentValue_A
        End Get
        Set(ByVal value As Double)
            mvarSegmentValue_A = value
        End Set
    End Property

    Public Property SegmentValue_B() As Double
        Get
            Return mvarSegmentValue_B
        End Get
        Set(ByVal value As Double)
            mvarSegmentValue_B = value
        End Set
    End Property

    Public Property SegmentValue_C() As Double
        Get
            Return mvarSegmentValue_C
        End Get
        Set(ByVal value As Double)
            mvarSegmentValue_C = value
        End Set
    End Property

    Public Property SegmentNumber_A() As Integer
        Get
            Return mvarSegmentNumber_A
        End Get
        Set(ByVal value As Integer)
            mvarSegmentNumber_A = value
        End Set
    End Property

    Public Property SegmentNumber_B() As Integer
        Get
            Return mvarSegmentNumber_B
        End Get
        Set(ByVal value As Integer)
            mvarSegmentNumber_B = value
        End Set
    End Property

    Public Property SegmentNumber_C() As Integer
        Get
            Return mvarSegmentNumber_C
        End Get
        Set(ByVal value As Integer)
            mvarSegmentNumber_C = value
        End Set
    End Property

    ''' <summary>
    ''' Share of segment A as a fraction of the running sum. For example, a segment value of 800
    ''' against a running sum of 1000 gives 0.8. A non-positive value or sum yields 0.
    ''' </summary>
    Public ReadOnly Property PercentageA() As Double
        Get
            If mvarSegmentValue_A > 0 AndAlso mvarRunningSum > 0 Then
                Return mvarSegmentValue_A / mvarRunningSum
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Scales the share to percent with two decimals, a leading zero, no parentheses for negatives
    ''' and digit grouping, all in the current culture. So 0.8 becomes "80.00%" or "80,00%",
    ''' depending on the decimal separator.
    ''' </summary>
    Public ReadOnly Property FormatedPercentageA() As String
        Get
            Return FormatNumber(PercentageA * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        End Get
    End Property

    ''' <summary>
    ''' Same rule as PercentageA, applied to segment B's value.
    ''' </summary>
    Public ReadOnly Property PercentageB() As Double
        Get
            If mvarSegmentValue_B > 0 AndAlso mvarRunningSum > 0 Then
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


    ''' <summary>
    ''' Same rule as PercentageA, applied to segment C's value.
    ''' </summary>
    Public ReadOnly Property PercentageC() As Double
        Get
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

    ''' <summary>
    ''' Fixed at 1, so FormatedPercentage always shows the whole as 100 percent, whatever the
    ''' segment values are.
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

    ''' <summary>
    ''' Builds an MDX SELECT whose row axis holds the members of the drill-down level that together
    ''' make up segment A's share of the measure. Each fragment is followed by a pipe character. The
    ''' caller's column clause, where clause, member, level, measure and cube name are pasted in as
    ''' given, and none of the ByRef arguments is reassigned.
    ''' </summary>
    Public Function GetMdxSegement_A(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyDrilldownLevel As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        Dim MyChartSQL As String = "TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|, MEASURE_|)"
        Dim MyPercentageA As String = FormatedPercentageA
        ' With no A members there is no query: the caller gets an empty string rather than a
        ' SELECT over an empty set.
        If SegmentNumber_A <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        ' The row axis follows after a comma, so the column clause must be a complete first-axis
        ' specification, including its own ON part.
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        ' FormatNumber follows the current culture, but TopPercent needs a plain number with a dot
        ' as decimal separator. So "80,00%" becomes "80.00", and the percent sign is dropped.
        ' Shares stay at or below a few hundred percent, so digit grouping adds no comma and only
        ' a decimal comma is affected.
        MyPercentageA = Replace(MyPercentageA, ",", ".")
        MyPercentageA = Replace(MyPercentageA, "%", "")
        ' The drill-down member and level feed Descendants with SELF, so the candidate set is the
        ' members of that level under the given member.
        MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
        MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|", MyPercentageA)
        MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
        MDX &= MyChartSQL
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        ' The where clause is appended as given after the cube, so it must carry its own WHERE
        ' keyword or be empty.
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    Public Function GetMdxSegement_B(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyDrilldownLevel As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        ' Segment B is the band between two cumulative cut-offs: the members inside the top A+B
        ' percent, minus those already inside the top A percent. The full tokens PERCENT_|_SUM and
        ' PERCENT_|_PREVIOUS are replaced, not a shorter prefix, so each cut-off lands in its own
        ' place.
        Dim MyChartSQL As String = "Except( TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|_SUM, MEASURE_|),TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},PERCENT_|_PREVIOUS, MEASURE_|) )"
        ' Cumulative cut-off. With shares 0.80 for A and 0.15 for B, this formats to "95.00%"
        ' while MyPercentageA stays "80.00%". Except then keeps the members lying between the 80
        ' and 95 percent marks.
        Dim MyPercentageB As String = FormatNumber((PercentageA + PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        Dim MyPercentageA As String = FormatedPercentageA
        If SegmentNumber_B <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        MyPercentageA = Replace(MyPercentageA, ",", ".")
        MyPercentageA = Replace(MyPercentageA, "%", "")
        MyPercentageB = Replace(MyPercentageB, ",", ".")
        MyPercentageB = Replace(MyPercentageB, "%", "")
        MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
        MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_SUM", MyPercentageB)
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_PREVIOUS", MyPercentageA)
        MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
        MDX &= MyChartSQL & "|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    ''' <summary>
    ''' Same construction as GetMdxSegement_B, shifted by one segment: the upper cut-off is A+B+C
    ''' and the lower one is A+B.
    ''' </summary>
    Public Function GetMdxSegement_C(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyDrilldownLevel As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        Dim MyChartSQL As String = "Except( TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)}, PERCENT_|_SUM, MEASURE_|),TopPercent({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},PERCENT_|_PREVIOUS, MEASURE_|) )"
        ' Example: shares 0.80, 0.15 and 0.05 give "100.00%" and "95.00%". The set is then the
        ' members above the 95 percent mark, up to the full total.
        Dim MyPercentageC As String = FormatNumber((PercentageA + PercentageB + PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        Dim MyPercentageB As String = FormatNumber((PercentageA + PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        ' Both cut-offs are formatted before this check but only used when segment C has members.
        If SegmentNumber_C <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        MyPercentageB = Replace(MyPercentageB, ",", ".")
        MyPercentageB = Replace(MyPercentageB, "%", "")
        MyPercentageC = Replace(MyPercentageC, ",", ".")
        MyPercentageC = Replace(MyPercentageC, "%", "")
        MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
        MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_SUM", MyPercentageC)
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_PREVIOUS", MyPercentageB)
        MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
        MDX &= MyChartSQL & "|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    ''' <summary>
    ''' Zeroes all sums, values and counts so the object can take a new analysis. Afterwards every
    ''' percentage is 0 and every MDX builder returns an empty string.
    ''' </summary>
    Public Sub Reset()
        mvarParentSum = 0
        mvarRunningSum = 0
        mvarSegmentValue_A = 0
        mvarSegmentValue_B = 0
        mvarSegmentValue_C = 0
        mvarSegmentNumber_A = 0
        mvarSegmentNumber_B = 0
        mvarSegmentNumber_C = 0
    End Sub

    ''' <summary>
    ''' Selects segments by rank position instead of by percentage. TopCount ranks at most
    ''' MyMaxMembers children of the drill-down member by the measure, and Subset cuts a window out
    ''' of that ranked list.
    ''' </summary>
    Public Function GetMdxCommand_A(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        Dim MyChartSQL As String = "TopPercent({MEMBER_NAME.CHILDREN}, PERCENT, MEASURE)"
        If SegmentNumber_A <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        ' Subset takes the ranked set, a zero-based start index and a member count.
        MDX &= "Subset|"
        MDX &= "(|"
        MDX &= "{|"
        MDX &= "TopCount|"
        MDX &= "(|"
        MDX &= "{|"
        MDX &= MyDrilldownMember & ".CHILDREN|"
        MDX &= "}|"
        MDX &= ",|"
        MDX &= MyMaxMembers.ToString & "|"
        MDX &= ",|"
        MDX &= MyMeasure & "|"
        MDX &= ")|"
        MDX &= "}|"
        MDX &= ",|"
        MDX &= "0|"
        MDX &= ",|"
        ' The window starts at index 0 and takes SegmentNumber_A + 1 members. With SegmentNumber_A
        ' = 3, that is ranks 0 to 3.
        MDX &= (SegmentNumber_A + 1).ToString & "|"
        MDX &= ")|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    ''' <summary>
    ''' Selects segment B as the window directly after segment A in the same TopCount ranking.
    ''' </summary>
    Public Function GetMdxCommand_B(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        If SegmentNumber_B <= 0 Then
            Return MDX
        End If
        Dim MyChartSQL As String = "Except( TopPercent({MEMBER_NAME.CHILDREN}, PERCENTSUM, MEASURE),TopPercent({MEMBER_NAME.CHILDREN}, PERCENTPREVIOUS, MEASURE) )"
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        MDX &= "Subset|"
        MDX &= "(|"
        MDX &= "{|"
        MDX &= "TopCount|"
        MDX &= "(|"
        MDX &= "{|"
        MDX &= MyDrilldownMember & ".CHILDREN|"
        MDX &= "}|"
        MDX &= ",|"
        MDX &= MyMaxMembers.ToString & "|"
        MDX &= ",|"
        MDX &= MyMeasure & "|"
        MDX &= ")|"
        MDX &= "}|"
        MDX &= ",|"
        ' Starts where the window of GetMdxCommand_A ends. With SegmentNumber_A = 3 the A query
        ' covers ranks 0 to 3, so B starts at rank 4.
        MDX &= (SegmentNumber_A + 1).ToString & "|"
        MDX &= ",|"
        ' Takes SegmentNumber_B members; with SegmentNumber_B = 5 this is ranks 4 to 8.
        MDX &= SegmentNumber_B.ToString & "|"
        MDX &= ")|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    ''' <summary>
    ''' Selects segment C as the window that follows the A and B windows in the same ranking.
    ''' </summary>
    Public Function GetMdxCommand_C(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        If SegmentNumber_C <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        MDX &= "Subset|"
        MDX &= "(|"
        MDX &= "{|"
        MDX &= "TopCount|"
        MDX &= "(|"
        MDX &= "{|"
        MDX &= MyDrilldownMember & ".CHILDREN|"
        MDX &= "}|"
        MDX &= ",|"
        MDX &= MyMaxMembers.ToString & "|"
        MDX &= ",|"
        MDX &= MyMeasure & "|"
        MDX &= ")|"
        MDX &= "}|"
        MDX &= ",|"
        ' Skips both earlier windows. With counts 3 and 5 the start is 9, and with SegmentNumber_C
        ' = 10 the window covers ranks 9 to 18. If the ranking holds fewer members than that,
        ' Subset returns only those that exist.
        MDX &= (SegmentNumber_A + SegmentNumber_B + 1).ToString & "|"
        MDX &= ",|"
        MDX &= SegmentNumber_C.ToString & "|"
        MDX &= ")|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    ''' <summary>
    ''' Builds one query whose rows are calculated members, one per non-empty segment, each the
    ''' AGGREGATE of that segment's members, so each segment appears as a single total row. Member
    ''' definitions collect in MySetCalcSQL and row names in MyAggregate, while the segments are
    ''' visited in A, B, C order.
    ''' </summary>
    Public Function GetMdxSegement_Aggregate_ABC(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyDrilldownLevel As String, ByRef MyMeasure As String, ByRef MyCubeName As String, ByRef MyDrilldownHeirarchy As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        Dim MySetCalcSQL As String = ""
        Dim MyAggregate As String = ""
        ' Returns empty only when all three segments are empty; any single non-empty segment is
        ' enough to produce a query.
        If SegmentNumber_A <= 0 AndAlso SegmentNumber_B <= 0 AndAlso SegmentNumber_C <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        If SegmentNumber_A > 0 Then
            ' Unlike GetMdxSegement_A, the descendants are first capped by TopCount on the
            ' measure. TopPercent then applies the cut-off to at most MyMaxMembers members.
            Dim MyChartSQL As String = "TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|, MEASURE_|)"
            Dim MyPercentageA As String = FormatedPercentageA
            Dim A_Segement_MDX As String = ""
            MyPercentageA = Replace(MyPercentageA, ",", ".")
            MyPercentageA = Replace(MyPercentageA, "%", "")
            MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
            MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
            MyChartSQL = Replace(MyChartSQL, "MAX_|_MEMBERS", MyMaxMembers.ToString())
            MyChartSQL = Replace(MyChartSQL, "PERCENT_|", MyPercentageA)
            MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
            ' Defines a calculated member named [A-Segment] on the given hierarchy. Its expression
            ' sits between single quotes, a form that MDX accepts for WITH MEMBER definitions.
            A_Segement_MDX &= "MEMBER|"
            A_Segement_MDX &= MyDrilldownHeirarchy & ".[A-Segment]|"
            A_Segement_MDX &= "AS|"
            A_Segement_MDX &= "'|"
            A_Segement_MDX &= "AGGREGATE|"
            A_Segement_MDX &= "(|"
            A_Segement_MDX &= "{" & MyChartSQL & "}|"
            A_Segement_MDX &= ")|"
            A_Segement_MDX &= "'|"
            MySetCalcSQL &= A_Segement_MDX & "|"
            ' Adds a comma only when an earlier segment already wrote a name. So when B is empty,
            ' the row set still lists the A and C members separated by a single comma.
            If Not MyAggregate = "" Then
                MyAggregate &= ","
            End If
            MyAggregate &= MyDrilldownHeirarchy & ".[A-Segment]"
        End If
        If SegmentNumber_B > 0 Then
            ' Same band logic as GetMdxSegement_B_ABC: members within the A+B cut-off minus those
            ' within the A cut-off, both taken from the TopCount-capped descendants.
            Dim MyChartSQL As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            Dim MyPercentageB As String = FormatNumber((PercentageA + PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            Dim MyPercentageA As String = FormatedPercentageA
            Dim B_Segement_MDX As String = ""
            MyPercentageA = Replace(MyPercentageA, ",", ".")
            MyPercentageA = Replace(MyPercentageA, "%", "")
            MyPercentageB = Replace(MyPercentageB, ",", ".")
            MyPercentageB = Replace(MyPercentageB, "%", "")
            MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
            MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
            MyChartSQL = Replace(MyChartSQL, "MAX_|_MEMBERS", MyMaxMembers.ToString())
            MyChartSQL = Replace(MyChartSQL, "PERCENT_|_SUM", MyPercentageB)
            MyChartSQL = Replace(MyChartSQL, "PERCENT_|_PREVIOUS", MyPercentageA)
            MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
            B_Segement_MDX &= "MEMBER|"
            B_Segement_MDX &= MyDrilldownHeirarchy & ".[B-Segment]|"
            B_Segement_MDX &= "AS|"
            B_Segement_MDX &= "'|"
            B_Segement_MDX &= "AGGREGATE|"
            B_Segement_MDX &= "(|"
            B_Segement_MDX &= "{" & MyChartSQL & "}|"
            B_Segement_MDX &= ")|"
            B_Segement_MDX &= "'|"
            MySetCalcSQL &= B_Segement_MDX & "|"
            If Not MyAggregate = "" Then
                MyAggregate &= ","
            End If
            MyAggregate &= MyDrilldownHeirarchy & ".[B-Segment]"
        End If
        If SegmentNumber_C > 0 Then
            Dim MyChartSQL As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
            ' The upper cut-off is the cumulative A+B+C share and the lower one is A+B, as in
            ' GetMdxSegement_C_ABC.
            Dim MyPercentageC As String = FormatNumber((PercentageA + PercentageB + PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            Dim MyPercentageB As String = FormatNumber((PercentageA + PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            Dim C_Segement_MDX As String = ""
            MyPercentageB = Replace(MyPercentageB, ",", ".")
            MyPercentageB = Replace(MyPercentageB, "%", "")
            MyPercentageC = Replace(MyPercentageC, ",", ".")
            MyPercentageC = Replace(MyPercentageC, "%", "")
            MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
            MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
            MyChartSQL = Replace(MyChartSQL, "MAX_|_MEMBERS", MyMaxMembers.ToString())
            MyChartSQL = Replace(MyChartSQL, "PERCENT_|_SUM", MyPercentageC)
            MyChartSQL = Replace(MyChartSQL, "PERCENT_|_PREVIOUS", MyPercentageB)
            MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
            C_Segement_MDX &= "MEMBER|"
            C_Segement_MDX &= MyDrilldownHeirarchy & ".[C-Segment]|"
            C_Segement_MDX &= "AS|"
            C_Segement_MDX &= "'|"
            C_Segement_MDX &= "AGGREGATE|"
            C_Segement_MDX &= "(|"
            C_Segement_MDX &= "{" & MyChartSQL & "}|"
            C_Segement_MDX &= ")|"
            C_Segement_MDX &= "'|"
            MySetCalcSQL &= C_Segement_MDX & "|"
            If Not MyAggregate = "" Then
                MyAggregate &= ","
            End If
            MyAggregate &= MyDrilldownHeirarchy & ".[C-Segment]"
        End If
        ' The row axis lists only the calculated member names collected above, not the members
        ' inside each segment.
        MDX &= MyAggregate & "|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        ' The cube name is wrapped in square brackets here, so callers pass it without them.
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        ' The WITH block is prepended at the end because the member definitions are known only
        ' after all three segments were visited. Since the early return requires at least one
        ' non-empty segment, this block holds at least one definition whenever it is reached.
        If Not MySetCalcSQL = "" Then
            MySetCalcSQL = "WITH|" & MySetCalcSQL
            MDX = MySetCalcSQL & "|" & MDX
        End If
        Return MDX
    End Function

    ''' <summary>
    ''' Returns segment A's members as individual rows, like GetMdxSegement_A but with the
    ''' descendants first capped to MyMaxMembers by TopCount on the measure.
    ''' </summary>
    Public Function GetMdxSegement_A_ABC(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyDrilldownLevel As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        Dim MyChartSQL As String = "TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|, MEASURE_|)"
        Dim MyPercentageA As String = FormatedPercentageA
        If SegmentNumber_A <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        MyPercentageA = Replace(MyPercentageA, ",", ".")
        MyPercentageA = Replace(MyPercentageA, "%", "")
        MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
        MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
        ' MyMaxMembers is inserted as text; the default of 500 applies when the caller omits it.
        MyChartSQL = Replace(MyChartSQL, "MAX_|_MEMBERS", MyMaxMembers.ToString())
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|", MyPercentageA)
        MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
        MDX &= MyChartSQL
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    ''' <summary>
    ''' Returns segment B's members as individual rows from the capped candidate set. The cut-offs
    ''' are the cumulative A+B share and the A share.
    ''' </summary>
    Public Function GetMdxSegement_B_ABC(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyDrilldownLevel As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        Dim MyChartSQL As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
        ' Example: shares 0.6 and 0.25 give "85.00%" here and "60.00%" from FormatedPercentageA.
        ' After normalising, these become 85.00 and 60.00.
        Dim MyPercentageB As String = FormatNumber((PercentageA + PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        Dim MyPercentageA As String = FormatedPercentageA
        If SegmentNumber_B <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        MyPercentageA = Replace(MyPercentageA, ",", ".")
        MyPercentageA = Replace(MyPercentageA, "%", "")
        MyPercentageB = Replace(MyPercentageB, ",", ".")
        MyPercentageB = Replace(MyPercentageB, "%", "")
        MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
        MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
        MyChartSQL = Replace(MyChartSQL, "MAX_|_MEMBERS", MyMaxMembers.ToString())
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_SUM", MyPercentageB)
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_PREVIOUS", MyPercentageA)
        MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
        MDX &= MyChartSQL & "|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

    ''' <summary>
    ''' Returns segment C's members as individual rows from the capped candidate set, between the
    ''' A+B and A+B+C cut-offs.
    ''' </summary>
    Public Function GetMdxSegement_C_ABC(ByRef MyColumnClause As String, ByRef MyWhereClause As String, ByRef MyDrilldownMember As String, ByRef MyDrilldownLevel As String, ByRef MyMeasure As String, ByRef MyCubeName As String, Optional ByVal MyMaxMembers As Integer = 500) As String
        Dim MDX As String = String.Empty
        Dim MyChartSQL As String = "Except( TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|), PERCENT_|_SUM, MEASURE_|),TopPercent(TopCount({Descendants(MEMBER_|_NAME,LEVEL_|_NAME,SELF)},MAX_|_MEMBERS,MEASURE_|),PERCENT_|_PREVIOUS, MEASURE_|) )"
        ' When the three segment values add up to the running sum, this is "100.00%" and C runs up
        ' to the full total. Otherwise the upper cut-off stops below it.
        Dim MyPercentageC As String = FormatNumber((PercentageA + PercentageB + PercentageC) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        Dim MyPercentageB As String = FormatNumber((PercentageA + PercentageB) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
        If SegmentNumber_C <= 0 Then
            Return MDX
        End If
        MDX &= "SELECT|"
        MDX &= MyColumnClause & "|"
        MDX &= ",|"
        MDX &= "NON EMPTY|"
        MDX &= "{|"
        MyPercentageB = Replace(MyPercentageB, ",", ".")
        MyPercentageB = Replace(MyPercentageB, "%", "")
        MyPercentageC = Replace(MyPercentageC, ",", ".")
        MyPercentageC = Replace(MyPercentageC, "%", "")
        MyChartSQL = Replace(MyChartSQL, "MEMBER_|_NAME", MyDrilldownMember)
        MyChartSQL = Replace(MyChartSQL, "LEVEL_|_NAME", MyDrilldownLevel)
        MyChartSQL = Replace(MyChartSQL, "MAX_|_MEMBERS", MyMaxMembers.ToString())
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_SUM", MyPercentageC)
        MyChartSQL = Replace(MyChartSQL, "PERCENT_|_PREVIOUS", MyPercentageB)
        MyChartSQL = Replace(MyChartSQL, "MEASURE_|", MyMeasure)
        MDX &= MyChartSQL & "|"
        MDX &= "}|"
        MDX &= "ON AXIS(1)|"
        MDX &= "FROM|" & "[" & MyCubeName & "]|"
        MDX &= MyWhereClause & "|"
        Return MDX
    End Function

End Class
