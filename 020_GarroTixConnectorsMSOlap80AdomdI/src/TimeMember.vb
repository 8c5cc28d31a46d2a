' Builds MDX text for a time-dimension member, combining the wrapped member with its
' parallel-period and periods-to-date collections into set expressions, calculated-member names
' and WITH MEMBER definitions. GetMdx and GetParallelPeriodsMdx walk the collections and record in
' mvarCPOption whether the last parallel period seen was Single or Aggregate. The PP*1 and
' PPAggregateUniqueName properties read that recorded option, so they only emit aggregate text
' after one of those two builders has run. The WITH MEMBER builders join tokens with "|" rather
' than spaces, and ShortTooltip caches a summary that ResetToolTip clears.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.GarroTixAdomdConstants
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.CommonRoutines


''' <summary>
''' Wraps one Member and attaches parallel-period and periods-to-date settings to it.
''' </summary>
Public Class TimeMember
    Inherits CPFunctionMember

    ''' <summary>
    ''' Wrapped member; almost every property dereferences it without a check, so only
    ''' PPAggregateName and PTDAggregateName cope with it being Nothing.
    ''' </summary>
    Private mvarMember As Member
    Private mvarCPParallelPeriods As CPParallelPeriods
    Private mvarCPPeriodsToDates As CPPeriodsToDates
    ''' <summary>
    ''' Option of the last parallel period processed by GetMdx or GetParallelPeriodsMdx; the
    ''' aggregate-name and WITH MEMBER builders branch on it.
    ''' </summary>
    Private mvarCPOption As CPParallelPeriod.CPOption
    ''' <summary>
    ''' Separate from mvarCPOption: this drives Caption and ShortTooltip, not MDX generation.
    ''' </summary>
    Private mvarDefaultAction As CPParallelPeriod.CPOption
    Private MCPBase As CPMember
    ''' <summary>
    ''' Both flags default to True and are only stored here; nothing in this class reads them.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Private mvarVisible As Boolean = True

    '**********************************************************
    Sub New(ByRef MyMember As Member, Optional ByVal MCP As CPMember = Nothing)
        mvarMember = MyMember
        ' Inherited tooltip caches; ShortTooltip rebuilds only while the short one is empty.
        mvarShortTooltip = ""
        mvarLongTooltip = ""
        mvarCPParallelPeriods = New CPParallelPeriods
        mvarCPPeriodsToDates = New CPPeriodsToDates
        mvarCPOption = CPParallelPeriod.CPOption.CPOption_Single
        mvarDefaultAction = CPParallelPeriod.CPOption.CPOption_Single
        MCPBase = MCP
    End Sub

    Property IsIncluded As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property

    Property IsVisible As Boolean
        Get
            Return mvarVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Strips the hierarchy prefix and brackets from DefaultAggregateName, e.g.
    ''' "[Time].[Calendar].[PP_2004]" with hierarchy "[Time].[Calendar]" becomes "PP_2004]" and then
    ''' "PP_2004"; brackets inside the name are removed as well.
    ''' </summary>
    ReadOnly Property DefaultAggregateCaption() As String
        Get
            Dim MyDefaultAggregateCaption As String
            MyDefaultAggregateCaption = DefaultAggregateName
            If MyDefaultAggregateCaption <> "" Then
                MyDefaultAggregateCaption = Replace(MyDefaultAggregateCaption, Me.Member.Heirarchy.UniqueName & ".[", "")
                MyDefaultAggregateCaption = Replace(MyDefaultAggregateCaption, "]", "")
            End If
            Return MyDefaultAggregateCaption
        End Get
    End Property

    Property MCPBaseElement() As CPMember
        Get
            Return MCPBase
        End Get
        Set(ByVal value As CPMember)
            MCPBase = value
        End Set
    End Property

    ''' <summary>
    ''' Prefers a non-empty DefaultAggregateName held by the parallel-period collection, but only
    ''' when that collection has entries; otherwise falls back to the generated PP_ name.
    ''' </summary>
    ReadOnly Property DefaultAggregateName() As String
        Get
            ' Reads through the lazy property, which recreates an empty collection, so this
            ' Nothing test does not fire after the getter runs.
            If Me.CPParallelPeriods Is Nothing Then Return PPAggregateName
            If Me.CPParallelPeriods.Count <= 0 Then Return PPAggregateName
            If Me.CPParallelPeriods.DefaultAggregateName <> "" Then Return Me.CPParallelPeriods.DefaultAggregateName

            Return PPAggregateName
        End Get
    End Property

    Property DefaultAction() As CPParallelPeriod.CPOption
        Get
            Return mvarDefaultAction
        End Get
        Set(ByVal value As CPParallelPeriod.CPOption)
            mvarDefaultAction = value
        End Set
    End Property
    '**********************************************************
    ReadOnly Property CPParallelPeriodOption() As CPParallelPeriod.CPOption
        Get
            Return mvarCPOption
        End Get
    End Property

    ''' <summary>
    ''' Lazy getter: a Nothing collection is replaced by a new empty one, so callers indexing (0)
    ''' still need at least one entry.
    ''' </summary>
    Property CPPeriodsToDates() As CPPeriodsToDates
        Get
            If Not mvarCPPeriodsToDates Is Nothing Then Return mvarCPPeriodsToDates
            mvarCPPeriodsToDates = New CPPeriodsToDates
            Return mvarCPPeriodsToDates
        End Get
        Set(ByVal value As CPPeriodsToDates)
            mvarCPPeriodsToDates = value
        End Set
    End Property

    Property CPParallelPeriods() As CPParallelPeriods
        Get
            If Not mvarCPParallelPeriods Is Nothing Then Return mvarCPParallelPeriods
            mvarCPParallelPeriods = New CPParallelPeriods
            Return mvarCPParallelPeriods
        End Get
        Set(ByVal value As CPParallelPeriods)
            mvarCPParallelPeriods = value
        End Set
    End Property

    ReadOnly Property Member() As Member
        Get
            Return mvarMember
        End Get
    End Property

    ''' <summary>
    ''' True only for a member that has a level and belongs to a time dimension; the PTD and PP WITH
    ''' MEMBER builders return an empty string otherwise.
    ''' </summary>
    ReadOnly Property IsValid() As Boolean
        Get
            If mvarMember Is Nothing Then Return False
            If mvarMember.Level Is Nothing Then Return False
            If Not mvarMember.Dimension.IsTimeDimension Then Return False
            Return True
        End Get
    End Property
    '**********************************************************
    Public Overrides Property UniqueName() As String
        Get
            Return mvarMember.UniqueName
        End Get
        Set(ByVal Value As String)
            ' The unique name always comes from the wrapped member, so assignment is rejected with
            ' an exception.
            Throw New Exception("Set on TimeMember.UniqueName is not supported.")
        End Set
    End Property

    ''' <summary>
    ''' Default property combining both collections. With no entries in either it returns the
    ''' member's unique name, and with only parallel periods it delegates to GetParallelPeriodsMdx.
    ''' With periods-to-date entries but no parallel periods neither branch runs, so the result is
    ''' the member's unique name when requested and "" otherwise.
    ''' </summary>
    Default Public ReadOnly Property GetMdx(ByVal MyIncludeMemberMdx As Boolean, ByVal MyArrangeParallePeriods As Boolean) As String
        Get
            Dim tmpMDX As String = ""
            Dim MyCPPeriodsToDates As CPPeriodsToDate
            Dim MyCPParallelPeriod As CPParallelPeriod
            Dim MyCPOption As CPParallelPeriod.CPOption

            If mvarCPPeriodsToDates Is Nothing AndAlso mvarCPParallelPeriods Is Nothing Then Return UniqueName
            If mvarCPPeriodsToDates.Count <= 0 AndAlso mvarCPParallelPeriods.Count <= 0 Then Return UniqueName

            If mvarCPPeriodsToDates.Count = 0 Then Return GetParallelPeriodsMdx(MyIncludeMemberMdx, MyArrangeParallePeriods)

            ' Reset so the recorded option reflects only this pass.
            mvarCPOption = CPParallelPeriod.CPOption.CPOption_Single

            If mvarCPPeriodsToDates.Count > 0 AndAlso mvarCPParallelPeriods.Count > 0 Then
                ' Each periods-to-date entry gets one PeriodsToDate call per parallel period,
                ' followed by its own single MDX; results for several entries are separated by a
                ' comma and newline.
                For Each MyCPPeriodsToDates In mvarCPPeriodsToDates
                    If tmpMDX <> "" Then tmpMDX &= "," & vbNewLine

                    ' Reorders the shared collection by descending Lag before it is walked, so the
                    ' order change persists after this call.
                    If MyArrangeParallePeriods Then ArrangeParallelPeriods()
                    For Each MyCPParallelPeriod In mvarCPParallelPeriods
                        Select Case MyCPParallelPeriod.CPParallelPeriodOption
                            Case CPParallelPeriod.CPOption.CPOption_Single
                                ' The EndsWith test avoids a second comma when the outer loop has
                                ' just appended one.
                                If tmpMDX <> "" AndAlso Not tmpMDX.EndsWith(vbNewLine) Then tmpMDX &= "," & vbNewLine
                                tmpMDX &= "PeriodsToDate ( " & MyCPPeriodsToDates.Level.UniqueName & " ,  " & MyCPParallelPeriod.GetSingleMDX & " )"
                                mvarCPOption = CPParallelPeriod.CPOption.CPOption_Single
                            Case CPParallelPeriod.CPOption.CPOption_Aggregate
                                ' An Aggregate entry discards everything built so far, including
                                ' output from earlier periods-to-date entries, leaving the
                                ' aggregate to be expressed through the PP aggregate names
                                ' instead.
                                tmpMDX = ""
                                mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate
                        End Select
                    Next
                    ' The entry's own MDX is appended only if Single entries produced text, so an
                    ' all-Aggregate pass yields nothing here.
                    If tmpMDX <> "" Then
                        tmpMDX &= "," & vbNewLine
                        tmpMDX &= MyCPPeriodsToDates.GetSingleMDX
                    End If
                Next
            End If

            ' Member appended last, after " , " plus newline when other text exists.
            If MyIncludeMemberMdx Then
                If tmpMDX <> "" Then tmpMDX &= " , " & vbNewLine
                tmpMDX &= mvarMember.UniqueName
            End If

            Return tmpMDX
        End Get
    End Property
    '*****************************************************************************************************************************
    Public ReadOnly Property PPAggregateUniqueName1(ByVal MyIncludeMemberMdx As Boolean) As String
        Get
            Dim MyCount As Integer
            Dim tmpMDX As String = ""
            Dim MyCPParallelPeriod As CPParallelPeriod
            MyCount = 1
            If mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                MyCount = mvarCPParallelPeriods.Count
                For Each MyCPParallelPeriod In mvarCPParallelPeriods
                    If tmpMDX <> "" Then tmpMDX &= "," & vbNewLine
                    tmpMDX &= mvarMember.Heirarchy.UniqueName
                    tmpMDX &= "."
                    tmpMDX &= "["
                    If MyCPParallelPeriod.Name <> "" Then
                        tmpMDX &= MyCPParallelPeriod.Name
                    Else
                        tmpMDX &= "PP_"
                        tmpMDX &= MyCount.ToString & "_"
                        tmpMDX &= Replace(mvarMember.MemberCaption, "]", "]]")
                    End If
                    tmpMDX &= "]"
                    MyCount -= 1
                Next
            End If

            ' Here the trailing name is the default aggregate name rather than the member itself.
            If MyIncludeMemberMdx Then
                If tmpMDX <> "" Then tmpMDX &= " , " & vbNewLine
                tmpMDX &= Me.DefaultAggregateName
            End If

            Return tmpMDX
        End Get
    End Property


    ''' <summary>
    ''' Produces the same name list as PPAggregateUniqueName1 and differs only in the trailing
    ''' member text.
    ''' </summary>
    Public ReadOnly Property PPAggregateName1(ByVal MyIncludeMemberMdx As Boolean) As String
        Get
            Dim MyCount As Integer
            Dim tmpMDX As String = ""
            Dim MyCPParallelPeriod As CPParallelPeriod
            MyCount = 1
            If mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                MyCount = mvarCPParallelPeriods.Count
                For Each MyCPParallelPeriod In mvarCPParallelPeriods
                    If tmpMDX <> "" Then tmpMDX &= "," & vbNewLine
                    tmpMDX &= mvarMember.Heirarchy.UniqueName
                    tmpMDX &= "."
                    tmpMDX &= "["
                    If MyCPParallelPeriod.Name <> "" Then
                        tmpMDX &= MyCPParallelPeriod.Name
                    Else
                        tmpMDX &= "PP_"
                        tmpMDX &= MyCount.ToString & "_"
                        tmpMDX &= Replace(mvarMember.MemberCaption, "]", "]]")
                    End If
                    tmpMDX &= "]"
                    MyCount -= 1
                Next
            End If

            If MyIncludeMemberMdx Then
                If tmpMDX <> "" Then tmpMDX &= " , " & vbNewLine
                ' A member derived from an aggregate origin is referenced by the origin's
                ' aggregate name, otherwise by the origin's unique name; with no origin, the
                ' member's own unique name is used.
                If mvarMember.CPMemberOrigin IsNot Nothing Then
                    If mvarMember.CPMemberOrigin.CPMemberOption = CPMember.CPOption.CPOption_Aggregate Then
                        tmpMDX &= mvarMember.CPMemberOrigin.AggregateName
                    Else
                        tmpMDX &= mvarMember.CPMemberOrigin.UniqueName
                    End If
                Else
                    tmpMDX &= mvarMember.UniqueName
                End If
            End If

            Return tmpMDX
        End Get
    End Property

    ''' <summary>
    ''' Builds "|"-separated WITH MEMBER definitions, one per parallel period, using the same
    ''' PP_&lt;n&gt;_ naming as the name lists. With periods-to-date entries, each definition
    ''' aggregates PeriodsToDate at the first entry's level over that period. A final member under
    ''' DefaultAggregateName then aggregates PeriodsToDate over this member. Without periods-to-date
    ''' entries, each definition aggregates the period's single MDX directly.
    ''' </summary>
    Public ReadOnly Property PPWithMemberExpression1() As String
        Get
            Dim MyCount As Integer
            Dim tmpMDX As String = ""
            Dim MyCPParallelPeriod As CPParallelPeriod
            MyCount = 1
            If mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                ' Only the first periods-to-date entry's level is used, whatever the count.
                If mvarCPPeriodsToDates.Count > 0 Then
                    MyCount = mvarCPParallelPeriods.Count
                    For Each MyCPParallelPeriod In mvarCPParallelPeriods
                        tmpMDX &= "MEMBER|"
                        tmpMDX &= mvarMember.Heirarchy.UniqueName
                        tmpMDX &= "."
                        tmpMDX &= "["
                        If MyCPParallelPeriod.Name <> "" Then
                            tmpMDX &= MyCPParallelPeriod.Name
                        Else
                            tmpMDX &= "PP_"
                            tmpMDX &= MyCount.ToString & "_"
                            tmpMDX &= Replace(mvarMember.MemberCaption, "]", "]]")
                        End If
                        tmpMDX &= "]|"
                        tmpMDX &= "AS|"
                        tmpMDX &= "'|"
                        tmpMDX &= "AGGREGATE|"
                        tmpMDX &= "(|"
                        tmpMDX &= "{|"
                        tmpMDX &= "PeriodsToDate ( " & mvarCPPeriodsToDates(0).Level.UniqueName & " ,  " & MyCPParallelPeriod.GetSingleMDX & " )|"
                        tmpMDX &= "}|"
                        tmpMDX &= ")|"
                        tmpMDX &= "'|"
                        MyCount -= 1
                    Next
                    ' Added only when at least one per-period definition was written.
                    If tmpMDX <> "" Then
                        tmpMDX &= "MEMBER|"
                        tmpMDX &= DefaultAggregateName & "|"
                        tmpMDX &= "AS|"
                        tmpMDX &= "'|"
                        tmpMDX &= "AGGREGATE|"
                        tmpMDX &= "(|"
                        tmpMDX &= "{|"
                        tmpMDX &= "PeriodsToDate ( " & mvarCPPeriodsToDates(0).Level.UniqueName & " ,  " & UniqueName & " )|"
                        tmpMDX &= "}|"
                        tmpMDX &= ")|"
                        tmpMDX &= "'|"
                    End If
                Else
                    MyCount = mvarCPParallelPeriods.Count
                    For Each MyCPParallelPeriod In mvarCPParallelPeriods
                        tmpMDX &= "MEMBER|"
                        tmpMDX &= mvarMember.Heirarchy.UniqueName
                        tmpMDX &= "."
                        tmpMDX &= "["
                        If MyCPParallelPeriod.Name <> "" Then
                            tmpMDX &= MyCPParallelPeriod.Name
                        Else
                            tmpMDX &= "PP_"
                            tmpMDX &= MyCount.ToString & "_"
                            tmpMDX &= Replace(mvarMember.MemberCaption, "]", "]]")
                        End If
                        tmpMDX &= "]|"
                        tmpMDX &= "AS|"
                        tmpMDX &= "'|"
                        tmpMDX &= "AGGREGATE|"
                        tmpMDX &= "(|"
                        tmpMDX &= "{|"
                        tmpMDX &= MyCPParallelPeriod.GetSingleMDX & "|"
                        tmpMDX &= "}|"
                        tmpMDX &= ")|"
                        tmpMDX &= "'|"
                        MyCount -= 1
                    Next
                End If
            End If

            ' An aggregate origin member's own definition is appended even when no parallel-period
            ' definitions were produced.
            If Not mvarMember.CPMemberOrigin Is Nothing Then
                If mvarMember.CPMemberOrigin.CPMemberOption = CPMember.CPOption.CPOption_Aggregate Then
                    tmpMDX &= vbNewLine & "|" & mvarMember.CPMemberOrigin.AggregateMemberExpression
                End If
            End If

            Return tmpMDX
        End Get
    End Property

    ''' <summary>
    ''' When the recorded option is Aggregate, wraps the PP_ aggregate name in PeriodsToDate at the
    ''' first periods-to-date level and appends that entry's single MDX; this indexes (0), so it
    ''' needs at least one periods-to-date entry in that case.
    ''' </summary>
    Public ReadOnly Property PPAggregateUniqueName(ByVal MyIncludeMemberMdx As Boolean) As String
        Get
            Dim tmpMDX As String = ""
            If mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                tmpMDX = "PeriodsToDate ( " & CPPeriodsToDates(0).Level.UniqueName & " ,  " & PPAggregateName & " )"
            End If
            If tmpMDX <> "" Then
                tmpMDX &= "," & vbNewLine
                tmpMDX &= CPPeriodsToDates(0).GetSingleMDX
            End If

            If MyIncludeMemberMdx Then
                If tmpMDX <> "" Then tmpMDX &= " , " & vbNewLine
                tmpMDX &= mvarMember.UniqueName
            End If

            Return tmpMDX
        End Get
    End Property

    '*****************************************************************************************************************************
    ReadOnly Property PPAggregateName() As String
        Get
            If mvarMember Is Nothing Then Return ""
            Return mvarMember.Heirarchy.UniqueName & ".[" & "PP_" & Replace(mvarMember.MemberCaption, "]", "]]") & "]"
        End Get
    End Property

    ''' <summary>
    ''' Like PPAggregateName but adds the first periods-to-date level's caption, e.g.
    ''' "[Time].[PTD_Year_2004]"; that entry must exist.
    ''' </summary>
    ReadOnly Property PTDAggregateName() As String
        Get
            If mvarMember Is Nothing Then Return ""
            Return mvarMember.Heirarchy.UniqueName & ".[" & "PTD_" & CPPeriodsToDates(0).Level.Caption & "_" & Replace(mvarMember.MemberCaption, "]", "]]") & "]"
        End Get
    End Property

    ''' <summary>
    ''' A single WITH MEMBER definition under PTDAggregateName that aggregates the first
    ''' periods-to-date entry's MDX, tokens joined by "|".
    ''' </summary>
    ReadOnly Property PTDWithMemberExpression() As String
        Get
            Dim tmpMDX As String = String.Empty
            If Not IsValid() Then Return tmpMDX

            tmpMDX &= "MEMBER|"
            tmpMDX &= PTDAggregateName & "|"
            tmpMDX &= "AS|"
            tmpMDX &= "'|"
            tmpMDX &= "AGGREGATE|"
            tmpMDX &= "(|"
            tmpMDX &= "{|" & CPPeriodsToDates(0).GetSingleMDX & "|}|"
            tmpMDX &= ")|"
            tmpMDX &= "'|"

            Return tmpMDX
        End Get
    End Property

    ''' <summary>
    ''' Defines the PP_ aggregate member over the full parallel-period set plus the member. Calling
    ''' GetParallelPeriodsMdx here reorders the collection and updates the recorded option as a side
    ''' effect.
    ''' </summary>
    ReadOnly Property PPWithMemberExpression() As String
        Get
            Dim tmpMDX As String = String.Empty
            If Not IsValid() Then Return tmpMDX

            tmpMDX &= "MEMBER|"
            tmpMDX &= PPAggregateName & "|"
            tmpMDX &= "AS|"
            tmpMDX &= "'|"
            tmpMDX &= "AGGREGATE|"
            tmpMDX &= "(|"
            tmpMDX &= "{" & GetParallelPeriodsMdx(True, True) & "}|"
            tmpMDX &= ")|"
            tmpMDX &= "'|"

            Return tmpMDX
        End Get
    End Property

    ''' <summary>
    ''' Joins every periods-to-date entry's single MDX with commas and newlines, falling back to the
    ''' member's unique name when there are none.
    ''' </summary>
    Public ReadOnly Property GetPeriodsToDateMdx(ByVal MyIncludeMemberMdx As Boolean) As String
        Get
            Dim tmpMDX As String = ""
            Dim MyCPPeriodsToDates As CPPeriodsToDate
            If mvarCPPeriodsToDates Is Nothing Then Return UniqueName
            If mvarCPPeriodsToDates.Count <= 0 Then Return UniqueName

            For Each MyCPPeriodsToDates In mvarCPPeriodsToDates
                If tmpMDX <> "" Then tmpMDX &= "," & vbNewLine
                tmpMDX &= MyCPPeriodsToDates.GetSingleMDX
            Next

            If MyIncludeMemberMdx Then
                If tmpMDX <> "" Then tmpMDX &= " , " & vbNewLine
                tmpMDX &= mvarMember.UniqueName
            End If

            Return tmpMDX
        End Get
    End Property

    ''' <summary>
    ''' Lists each parallel period's single MDX. Single and Aggregate entries produce the same text,
    ''' so after the loop the recorded option is simply the option of the last entry. That value is
    ''' what the aggregate-name builders later branch on.
    ''' </summary>
    Public ReadOnly Property GetParallelPeriodsMdx(ByVal MyIncludeMemberMdx As Boolean, ByVal MyArrangeParallePeriods As Boolean) As String
        Get
            Dim tmpMDX As String = ""
            Dim MyCPParallelPeriods As CPParallelPeriod
            Dim MyCPOption As CPParallelPeriod.CPOption

            If mvarCPParallelPeriods Is Nothing Then Return UniqueName
            If mvarCPParallelPeriods.Count <= 0 Then Return UniqueName

            ' Sorting first makes the last entry, and so the recorded option, the one with the
            ' smallest Lag.
            If MyArrangeParallePeriods Then ArrangeParallelPeriods()
            For Each MyCPParallelPeriods In mvarCPParallelPeriods
                Select Case MyCPParallelPeriods.CPParallelPeriodOption
                    Case CPParallelPeriod.CPOption.CPOption_Single
                        If tmpMDX <> "" Then tmpMDX &= "," & vbNewLine
                        tmpMDX &= MyCPParallelPeriods.GetSingleMDX
                        mvarCPOption = CPParallelPeriod.CPOption.CPOption_Single
                    Case CPParallelPeriod.CPOption.CPOption_Aggregate
                        If tmpMDX <> "" Then tmpMDX &= "," & vbNewLine
                        tmpMDX &= MyCPParallelPeriods.GetSingleMDX
                        mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate
                End Select
            Next

            If MyIncludeMemberMdx Then
                If tmpMDX <> "" Then tmpMDX &= " , " & vbNewLine
                ' For an aggregate origin the origin's full member expression is inserted instead
                ' of a unique name.
                If mvarMember.CPMemberOrigin IsNot Nothing Then
                    If mvarMember.CPMemberOrigin.CPMemberOption = CPMember.CPOption.CPOption_Aggregate Then
                        tmpMDX &= mvarMember.CPMemberOrigin.AggregateMemberExpression
                    Else
                        tmpMDX &= mvarMember.UniqueName
                    End If
                Else
                    tmpMDX &= mvarMember.UniqueName
                End If
            End If

            Return tmpMDX
        End Get
    End Property

    Private Function SortParallelPeriods() As CPParallelPeriods
        Dim Index1 As Integer, Index2 As Integer, HoldLag As Integer
        Dim LagValues() As Integer
        Dim MyCPParallelPeriod As CPParallelPeriod
        Dim MyCPParallelPeriods As New CPParallelPeriods

        If mvarCPParallelPeriods Is Nothing Then Return MyCPParallelPeriods
        If mvarCPParallelPeriods.Count <= 1 Then Return MyCPParallelPeriods

        ReDim LagValues(0 To mvarCPParallelPeriods.Count - 1)
        For Index1 = 0 To mvarCPParallelPeriods.Count - 1
            LagValues(Index1) = mvarCPParallelPeriods(Index1).Lag
        Next
        For Index1 = LagValues.GetLowerBound(0) To LagValues.GetUpperBound(0) - 1
            For Index2 = Index1 + 1 To LagValues.GetUpperBound(0)
                If LagValues(Index1) < LagValues(Index2) Then
                    HoldLag = LagValues(Index1)
                    LagValues(Index1) = LagValues(Index2)
                    LagValues(Index2) = HoldLag
                End If
            Next Index2
        Next Index1

        MyCPParallelPeriods = New CPParallelPeriods
        For Index1 = LagValues.GetLowerBound(0) To LagValues.GetUpperBound(0)
            MyCPParallelPeriod = mvarCPParallelPeriods.GetLevelByDepth(LagValues(Index1))
            If Not MyCPParallelPeriod Is Nothing Then MyCPParallelPeriods.Add(MyCPParallelPeriod)
        Next

        If MyCPParallelPeriods.Count > 0 AndAlso MyCPParallelPeriods.Count = mvarCPParallelPeriods.Count Then Return MyCPParallelPeriods

        Return mvarCPParallelPeriods
    End Function

    ''' <summary>
    ''' Exchange-sorts the Lag values in descending order, e.g. {1, 3, 2} becomes {3, 2, 1}. It then
    ''' rebuilds the collection by looking each value up with GetLevelByDepth. The rebuilt
    ''' collection replaces the current one only when every lookup returned an entry, so a failed
    ''' lookup leaves the order unchanged.
    ''' </summary>
    Public Sub ArrangeParallelPeriods()
        Dim Index1 As Integer, Index2 As Integer, HoldLag As Integer
        Dim LagValues() As Integer
        Dim MyCPParallelPeriod As CPParallelPeriod
        Dim MyCPParallelPeriods As CPParallelPeriods

        If mvarCPParallelPeriods Is Nothing Then Return
        ' Zero or one entry is already in order.
        If mvarCPParallelPeriods.Count <= 1 Then Return

        ReDim LagValues(0 To mvarCPParallelPeriods.Count - 1)
        For Index1 = 0 To mvarCPParallelPeriods.Count - 1
            LagValues(Index1) = mvarCPParallelPeriods(Index1).Lag
        Next
        For Index1 = LagValues.GetLowerBound(0) To LagValues.GetUpperBound(0) - 1
            For Index2 = Index1 + 1 To LagValues.GetUpperBound(0)
                If LagValues(Index1) < LagValues(Index2) Then
                    HoldLag = LagValues(Index1)
                    LagValues(Index1) = LagValues(Index2)
                    LagValues(Index2) = HoldLag
                End If
            Next Index2
        Next Index1

        MyCPParallelPeriods = New CPParallelPeriods
        ' Copied so the default aggregate name survives the replacement.
        MyCPParallelPeriods.DefaultAggregateName = mvarCPParallelPeriods.DefaultAggregateName
        For Index1 = LagValues.GetLowerBound(0) To LagValues.GetUpperBound(0)
            MyCPParallelPeriod = mvarCPParallelPeriods.GetLevelByDepth(LagValues(Index1))
            If Not MyCPParallelPeriod Is Nothing Then MyCPParallelPeriods.Add(MyCPParallelPeriod)
        Next

        ' A replaced collection is a new object, so references taken from the CPParallelPeriods
        ' property beforehand still see the old order.
        If MyCPParallelPeriods IsNot Nothing AndAlso MyCPParallelPeriods.Count = mvarCPParallelPeriods.Count Then mvarCPParallelPeriods = MyCPParallelPeriods
    End Sub
    '*****************************************************************************************************************************

    Public Overrides Property Caption() As String
        Get
            ' In aggregate mode, shows the collection's default aggregate caption when one exists
            ' with entries; otherwise appends a suffix, e.g. "2004" becomes "2004, Aggregate".
            Dim tmpCaption As String = ""
            tmpCaption = mvarMember.MemberCaption
            If mvarDefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                If mvarCPParallelPeriods.Count > 0 AndAlso mvarCPParallelPeriods.DefaultAggregateCaption <> "" Then
                    tmpCaption = mvarCPParallelPeriods.DefaultAggregateCaption
                Else
                    tmpCaption &= ", Aggregate"
                End If
            End If
            Return tmpCaption
        End Get
        Set(ByVal Value As String)
            ' The caption is derived from the member and settings, so assignment is rejected with
            ' an exception.
            Throw New Exception("Can't set Caption on TimeMember.")
        End Set
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return "TimeMember"
        End Get
    End Property

    Public Overrides ReadOnly Property AssemblyName() As String
        Get
            Return "GarroTix.Connectors.MSOlap80.AdomdInterop.Server"
        End Get
    End Property

    ReadOnly Property Level() As Level
        Get
            Return mvarMember.Level
        End Get
    End Property

    ''' <summary>
    ''' These navigation properties all go through the member's level, so they need a member with a
    ''' level, as IsValid checks.
    ''' </summary>
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarMember.Level.Heirarchy
        End Get
    End Property

    ReadOnly Property Dimension() As Dimension
        Get
            Return mvarMember.Level.Dimension
        End Get
    End Property

    ReadOnly Property Cube() As Cube
        Get
            Return mvarMember.Level.Cube
        End Get
    End Property

    ReadOnly Property Database() As Database
        Get
            Return mvarMember.Level.Database
        End Get
    End Property

    ReadOnly Property Server() As Server
        Get
            Return mvarMember.Level.Server
        End Get
    End Property

    ReadOnly Property Client() As Client
        Get
            Return mvarMember.Level.Client
        End Get
    End Property

    ''' <summary>
    ''' Clears the cache so the next ShortTooltip read rebuilds it, e.g. after DefaultAction or the
    ''' collections change.
    ''' </summary>
    Public Sub ResetToolTip()
        mvarShortTooltip = ""
    End Sub
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' Built only while the cache is empty; later reads return the cached text even if
            ' settings change, until ResetToolTip runs.
            If mvarShortTooltip = "" Then
                mvarShortTooltip &= "Name          : " & Caption & vbNewLine
                mvarShortTooltip &= "Dimension   : " & Dimension.Name & vbNewLine
                mvarShortTooltip &= "Hierarchy    : " & Heirarchy.Name & vbNewLine
                mvarShortTooltip &= "Level           : " & Level.Name & vbNewLine
                ' Trim removes the trailing newline before the optional aggregate section is
                ' added.
                mvarShortTooltip = mvarShortTooltip.Trim
                If DefaultAction = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                    mvarShortTooltip &= vbNewLine
                    mvarShortTooltip &= "-----------------------------------------------"
                    mvarShortTooltip &= vbNewLine

                    ' With parallel periods, the tooltip shows their WITH MEMBER text; otherwise
                    ' it falls back to the periods-to-date definition.
                    If Me.CPParallelPeriods.Count > 0 Then
                        mvarShortTooltip &= "Type                 : Aggregate" & vbNewLine
                        mvarShortTooltip &= "ParallelPeriods : " & Me.CPParallelPeriods.Count.ToString & vbNewLine
                        mvarShortTooltip &= "Expression : " & vbNewLine
                        ' Expressions longer than 500 characters are cut to 500 and end with
                        ' "...".
                        If PPWithMemberExpression1.Length > 500 Then
                            mvarShortTooltip &= PPWithMemberExpression1.Substring(0, System.Math.Min(500, PPWithMemberExpression1.Length)) & "..."
                        Else
                            mvarShortTooltip &= PPWithMemberExpression1
                        End If
                        mvarShortTooltip = CommonRoutines.OptimizeMdxCommand(mvarShortTooltip)
                    Else
                        mvarShortTooltip &= "Type           : Aggregate" & vbNewLine

                        mvarShortTooltip &= "Expression : " & vbNewLine
                        ' With no periods-to-date entries, no expression text follows the label.
                        If Me.CPPeriodsToDates.Count = 0 Then
                        ElseIf PTDWithMemberExpression.Length > 500 Then
                            mvarShortTooltip &= PTDWithMemberExpression.Substring(0, System.Math.Min(500, PTDWithMemberExpression.Length)) & "..."
                        Else
                            mvarShortTooltip &= PTDWithMemberExpression
                        End If
                        mvarShortTooltip = CommonRoutines.OptimizeMdxCommand(mvarShortTooltip)

                    End If
                Else

                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectID() As String
        Get
            Return mvarMember.ObjectID
        End Get
    End Property

    ''' <summary>
    ''' Holds the same sets as PPWithMemberExpression1 without the MEMBER/AS/AGGREGATE wrappers:
    ''' each set in "{|...}|", separated by ",|". With periods-to-date entries, a set for the member
    ''' itself is added at the end, and the whole list is wrapped once more in braces.
    ''' </summary>
    Public ReadOnly Property PPWithMemberExpression1Only() As String
        Get
            Dim tmpMDX As String = ""
            Dim MyCPParallelPeriod As CPParallelPeriod
            If mvarCPOption = CPParallelPeriod.CPOption.CPOption_Aggregate Then
                If mvarCPPeriodsToDates.Count > 0 Then
                    For Each MyCPParallelPeriod In mvarCPParallelPeriods
                        If tmpMDX <> "" Then tmpMDX &= ",|"
                        tmpMDX &= "{|"
                        tmpMDX &= "PeriodsToDate ( " & mvarCPPeriodsToDates(0).Level.UniqueName & " ,  " & MyCPParallelPeriod.GetSingleMDX & " )|"
                        tmpMDX &= "}|"
                    Next
                    If tmpMDX <> "" Then
                        tmpMDX &= ",|"
                        tmpMDX &= "{|"
                        tmpMDX &= "PeriodsToDate ( " & mvarCPPeriodsToDates(0).Level.UniqueName & " ,  " & UniqueName & " )|"
                        tmpMDX &= "}|"
                    End If
                Else
                    For Each MyCPParallelPeriod In mvarCPParallelPeriods
                        If tmpMDX <> "" Then tmpMDX &= ",|"
                        tmpMDX &= "{|"
                        tmpMDX &= MyCPParallelPeriod.GetSingleMDX & "|"
                        tmpMDX &= "}|"
                    Next
                End If
            End If

            If tmpMDX <> "" Then tmpMDX = "{|" & tmpMDX & "}|"

            Return tmpMDX
        End Get
    End Property

    ''' <summary>
    ''' Only the first periods-to-date entry's MDX in braces, or "" for an invalid member.
    ''' </summary>
    Public ReadOnly Property PTDWithMemberExpressionOnly() As String
        Get
            Dim tmpMDX As String = String.Empty
            If Not IsValid() Then Return tmpMDX

            tmpMDX &= "{|" & CPPeriodsToDates(0).GetSingleMDX & "|}|"

            Return tmpMDX
        End Get
    End Property

End Class 'TimeMember
