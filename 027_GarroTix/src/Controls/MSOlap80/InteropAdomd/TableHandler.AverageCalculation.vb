' Builds an MDX command that adds averaged members to the row axis of a pivot query; on any
' failure it hands back the MDX it was given. OnAverageBottom_Only reads one entry from the
' QueryTableResult's operation list, takes the column and row axis strings from its axis objects,
' and writes a WITH block with one named row set and the Avg members. It then assembles SELECT,
' FROM and WHERE from those parts. The text is built as "|"-separated tokens and then passed
' through GetWithMdx and CommonRoutines.OptimizeMdxCommand. Across calls it shares CProwSetCreated
' and CProwSetCreatedName, so the row set is defined once and reused afterwards. It also replaces
' mvarQueryInternalBase with a MeasureAverage history entry.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle
#Region "Average Calculation"

#Region "Average On Group"
        ''' <summary>
        ''' Returns either a complete new MDX command or the unchanged mdx argument; every early
        ''' exit and the Catch return mdx. sender and e are accepted but the result depends only on
        ''' qtr, mdx and the instance state.
        ''' </summary>
        Public Function OnAverageBottom_Only(ByVal sender As Object, ByVal e As System.EventArgs, _
                                                          ByVal qtr As QueryTableResult, _
                                                          ByVal mdx As String) As String
            Dim myUniq As String = ""
            Dim myColObject As String = ""
            Dim myHierachy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
            Dim myAxisNumber As TableAxisIndexEnum = -1
            Dim queryLine As String

            Try

                ' A Nothing qtr falls back to the control's own QueryTableResult, so callers can
                ' pass Nothing to mean the current grid query.
                If qtr Is Nothing Then
                    qtr = Me.QueryTableResult
                End If

                ' With no recorded table operation there is nothing to average, so the caller's
                ' MDX passes through untouched.
                If qtr.TableOperationsList Is Nothing Then
                    Return mdx
                End If
                If qtr.TableOperationsList.Count < 1 Then
                    Return mdx
                End If

                ' The entry is chosen by IndexKK and holds "||||"-separated fields. Fields 1 to 4
                ' are read below, so an entry with fewer than five fields throws an index
                ' exception, which the Catch turns into returning mdx.
                queryLine = qtr.TableOperationsList(IndexKK)

                Dim queryLineContent() As String

                queryLineContent = Split(queryLine, "||||")
                If queryLineContent.Length > 0 Then
                    ' Field 1 is kept for the history entry's names built near the end of the
                    ' method.
                    myUniq = queryLineContent(1)
                    myColObject = queryLineContent(2)
                    ' Field 3 is resolved to a hierarchy object that the row case compares against
                    ' each row hierarchy to find where per-measure averages belong.
                    myHierachy = mvarCurrentCube.GetHeirarchyFromString(queryLineContent(3))
                    ' The axis starts at 0 and changes only when field 4 exactly matches one of
                    ' the three axis names. An axis value handled by neither case of the Select
                    ' below leaves the column line empty, so mdx is returned.
                    myAxisNumber = 0
                    If queryLineContent(4) = "AxisIndexColumn" Then
                        myAxisNumber = QueryAxisEnum.AxisIndexColumn
                    ElseIf queryLineContent(4) = "AxisIndexRow" Then
                        myAxisNumber = QueryAxisEnum.AxisIndexRow
                    ElseIf queryLineContent(4) = "AxisIndexFilter" Then
                        myAxisNumber = QueryAxisEnum.AxisIndexFilter
                    End If
                End If

                Dim Row_String As String = ""
                Dim Row_DimensionPropertiesString As String = ""

                Dim Column_String As String = ""
                Dim Column_DimensionPropertiesString As String = ""


                ' Axis object 0 supplies the column axis and axis object 1 the row axis. Each is
                ' split into its set expression and its DIMENSION PROPERTIES list, so the
                ' properties can be re-attached after the set is rewritten.
                If qtr.QueryAxisObjects.Count > 0 Then
                    Column_String = qtr.QueryAxisObjects(0).NoDimensionPropertiesString
                    Column_DimensionPropertiesString = Column_DimensionPropertiesString & qtr.QueryAxisObjects(0).DimensionPropertiesString(True)
                End If
                If qtr.QueryAxisObjects.Count > 1 Then
                    Row_String = qtr.QueryAxisObjects(1).NoDimensionPropertiesString
                    Row_DimensionPropertiesString = Row_DimensionPropertiesString & qtr.QueryAxisObjects(1).DimensionPropertiesString(True)
                End If

                Dim mdxAverageLine As String = ""
                Dim mdxAverageLine_RowPart As String = ""
                Dim mdxWith As String = ""

                Dim mdxWithMemberPart As String = ""
                Dim mdxWithSetPart As String = ""


                ' Both cases rebuild the row axis as the original rows unioned with average
                ' members, and keep the column axis as it was. They differ only in how a row
                ' hierarchy that matches the operation's hierarchy is treated.
                Select Case myAxisNumber
                    Case QueryAxisEnum.AxisIndexColumn
                        '== Overrided Row must be provided additionaly and both row and column axis over writed
                        ' Column Region Part
                        If Not Row_String = "" Then
                            ' New Code Block 17.06.2008
                            Dim Rows As New CPStrings
                            Dim SetName As String = ""
                            Dim RowSet As String = ""
                            Dim RowSetCP As New CPStrings
                            Dim Uniq As String = ""

                            ' Rows receives the unique names of the hierarchies on the row axis.
                            ' Each of them gets one average member below, and the count decides
                            ' the CrossJoin shape.
                            qtr.ExtractRowDimensions(Rows, True)
                            Dim Report As String = ""

                            For ii = 0 To Rows.Count - 1
                                If Not Rows(ii) = measuresHUn Then
                                    Report = Report & Rows(ii) & ", "
                                End If
                            Next
                            If Report.Length > 2 Then
                                Report = Report.Substring(0, Report.Length - 2)
                            End If

                            '11.05.2010
                            Dim IsSetCreated As Boolean = False

                            '11.05.2010
                            If Not Rows Is Nothing AndAlso Rows.Count > 0 Then

                                ' After an earlier call has emitted the set definition, the stored
                                ' name is reused and no SET clause is written again. IsSetCreated
                                ' then makes the Union use the literal row expression instead of
                                ' the set name.
                                If CProwSetCreated = True Then
                                    RowSet = CProwSetCreatedName
                                    Uniq = ""
                                    IsSetCreated = True
                                Else
                                    ' The base name is made unique against the query by
                                    ' GetSetUniqueName; an empty result means no name could be
                                    ' produced, and the method gives up.
                                    RowSet = RowSet & "CubePlayerΣRowSet"
                                    RowSet = GetSetUniqueName(RowSet, qtr)
                                    If RowSet = "" Then Return mdx
                                    ' The name is stored before any member is built. The flag is
                                    ' set only once a command defining the set has been built.
                                    CProwSetCreatedName = RowSet

                                    ' Produces the tokens SET|name|AS|'|rows|'|, which name the
                                    ' current row expression so the Avg members can refer to it by
                                    ' name.
                                    Uniq = Uniq & "SET" & "|"
                                    Uniq = Uniq & RowSet & "|"
                                    Uniq = Uniq & "AS" & "|"
                                    Uniq = Uniq & "'" & "|"
                                    Uniq = Uniq & Row_String & "|"
                                    Uniq = Uniq & "'" & "|"
                                End If

                                ' One calculated member is produced per row hierarchy, and its
                                ' name is collected in RowSetCP in the same order as Rows.
                                For i = 0 To Rows.Count - 1
                                    SetName = ""

                                    SetName = GetMemberUniqueName(Rows(i), AVG_STRING, qtr)
                                    If SetName = "" Then Return mdx
                                    RowSetCP.Add(SetName)
                                    ' Expression Preparation/Optimization
                                    Dim ExpMember As String = ""
                                    ' Traced: with RowSet "RS" the template "'|Avg( SET_|)'|"
                                    ' becomes "'|Avg( RS)'|". The placeholder includes its "|"
                                    ' separator, so no stray token break is left inside the Avg
                                    ' call.
                                    ExpMember = ExpMember & "'" & "|"
                                    ExpMember = ExpMember & "Avg( SET_" & "|)"
                                    ExpMember = ExpMember & "'" & "|"

                                    ExpMember = Replace(ExpMember, "SET_" & "|", RowSet)

                                    ' Definitions are concatenated with no comma between them,
                                    ' each as MEMBER|name|AS|expression.
                                    mdxWithMemberPart = mdxWithMemberPart & _
                                                        "MEMBER" & "|" & _
                                                        SetName & "|" & _
                                                        "AS" & "|" & _
                                                        ExpMember
                                Next

                            End If

                            ' Uniq is empty when the set is reused, so a second SET definition is
                            ' never added in that case.
                            If Not Uniq = "" Then
                                mdxWithSetPart = mdxWithSetPart & Uniq
                            End If


                            If RowSetCP.Count > 0 Then

                                mdxAverageLine_RowPart = ""

                                ' The Union keeps the original rows and appends the average
                                ' members after them. When the set is being defined in this
                                ' command its name is used; when it already exists, the literal
                                ' row expression is used instead.
                                If IsSetCreated = True AndAlso Not Row_String = "" Then
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & "Union(" & Row_String & ","
                                Else
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & "Union(" & RowSet & ","
                                End If
                                ' The average members are combined across hierarchies: one is
                                ' wrapped in braces, and two become CrossJoin({m0},{m1}).
                                Select Case RowSetCP.Count
                                    Case = 1
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(0)
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"

                                    Case = 2
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "CrossJoin"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "("
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(0)
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & ","
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(1)
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & ")"

                                    ' For n members the pairwise CrossJoin is nested: n-2
                                    ' "CrossJoin(" prefixes, then CrossJoin({m0},{m1}), then
                                    ' ",{mi})" for each i from 2. For four members this gives
                                    ' CrossJoin(CrossJoin(CrossJoin({m0},{m1}),{m2}),{m3}).
                                    Case > 2
                                        Dim TempFirst As String = ""
                                        TempFirst = TempFirst & "CrossJoin"
                                        TempFirst = TempFirst & "("
                                        TempFirst = TempFirst & "{"
                                        TempFirst = TempFirst & RowSetCP(0)
                                        TempFirst = TempFirst & "}"
                                        TempFirst = TempFirst & ","
                                        TempFirst = TempFirst & "{"
                                        TempFirst = TempFirst & RowSetCP(1)
                                        TempFirst = TempFirst & "}"
                                        TempFirst = TempFirst & ")"

                                        If RowSetCP.Count - 3 >= 0 Then
                                            For i = 2 To RowSetCP.Count - 1
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "CrossJoin"
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "("
                                            Next
                                            mdxAverageLine_RowPart = mdxAverageLine_RowPart & TempFirst
                                            For i = 2 To RowSetCP.Count - 1
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & ","
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(i)
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & ")"
                                            Next

                                        End If

                                End Select

                                ' Closes the Union opened above; the trailing "|" ends the axis
                                ' token before any DIMENSION PROPERTIES.
                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & ")"
                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "|"

                                ' NON EMPTY is put in front only after the whole Union is built,
                                ' so it applies to the complete rewritten row axis.
                                If qtr.IsNonEmptyDefinedOnRow Then
                                    mdxAverageLine_RowPart = "NON EMPTY" & "|" & mdxAverageLine_RowPart
                                End If

                                If Not Row_DimensionPropertiesString = "" Then
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & "DIMENSION PROPERTIES" & "|"
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & Row_DimensionPropertiesString & "|"
                                End If

                            End If
                        End If

                        ' The column axis is reproduced unchanged, with its NON EMPTY and
                        ' DIMENSION PROPERTIES. Without a column axis no SELECT can be built, and
                        ' the check after the Select returns mdx.
                        If Not Column_String = "" Then

                            mdxAverageLine = ""

                            If qtr.IsNonEmptyDefinedOnColumn Then
                                mdxAverageLine = mdxAverageLine & "NON EMPTY" & "|"
                            End If
                            mdxAverageLine = mdxAverageLine & Column_String

                            If Not Column_DimensionPropertiesString = "" Then
                                mdxAverageLine = mdxAverageLine & "DIMENSION PROPERTIES" & "|"
                                mdxAverageLine = mdxAverageLine & Column_DimensionPropertiesString & "|"
                            End If

                        End If
                    ' Same construction as the column case, except that a row hierarchy equal to
                    ' the operation's hierarchy gets one average member per query measure instead
                    ' of a single Avg over the set.
                    Case QueryAxisEnum.AxisIndexRow
                        '== Overrided Row must be provided additionaly and both row and column axis over writed
                        ' Column Region Part
                        If Not Row_String = "" Then

                            Dim Rows As New CPStrings
                            Dim SetName As String = ""
                            Dim RowSet As String = ""
                            Dim RowSetCP As New CPStrings
                            Dim MemberName As String = ""
                            Dim Uniq As String = ""

                            qtr.ExtractRowDimensions(Rows, True)
                            Dim Report As String = ""

                            ' Report lists the row hierarchies other than the measures hierarchy,
                            ' separated by ", " with the last separator removed. Traced: rows [A],
                            ' [B] and measures give "[A], [B]", which becomes the Extract argument
                            ' below.
                            For ii = 0 To Rows.Count - 1
                                If Not Rows(ii) = measuresHUn Then
                                    Report = Report & Rows(ii) & ", "
                                End If
                            Next
                            If Report.Length > 2 Then
                                Report = Report.Substring(0, Report.Length - 2)
                            End If

                            '11.05.2010
                            Dim IsSetCreated As Boolean = False

                            '11.05.2010
                            If Not Rows Is Nothing AndAlso Rows.Count > 0 Then

                                If CProwSetCreated = True Then
                                    RowSet = CProwSetCreatedName
                                    Uniq = ""
                                    IsSetCreated = True
                                Else
                                    RowSet = RowSet & "CubePlayerΣRowSet"
                                    RowSet = GetSetUniqueName(RowSet, qtr)
                                    If RowSet = "" Then Return mdx
                                    CProwSetCreatedName = RowSet

                                    Uniq = Uniq & "SET" & "|"
                                    Uniq = Uniq & RowSet & "|"
                                    Uniq = Uniq & "AS" & "|"
                                    Uniq = Uniq & "'" & "|"
                                    Uniq = Uniq & Row_String & "|"
                                    Uniq = Uniq & "'" & "|"
                                End If


                                For i = 0 To Rows.Count - 1
                                    SetName = ""
                                    MemberName = ""
                                    ' If the operation's hierarchy was not resolved, this call
                                    ' throws and the Catch returns mdx.
                                    If myHierachy.UniqueName.Equals(Rows(i)) Then
                                        '  Measure Case
                                        For Each CurMeasure As QueryMeasure In qtr.QueryMeasures
                                            MemberName = ""
                                            ' One name is made per measure, based on the
                                            ' hierarchy, the measure caption and AVG_STRING. An
                                            ' empty name ends the method with the original mdx.
                                            MemberName = GetSumMemberUniqueName(Rows(i), CurMeasure.MeasureCaption, AVG_STRING, qtr)
                                            If MemberName = "" Then Return mdx
                                            Dim ExpMemberII As String = ""
                                            ExpMemberII = ExpMemberII & "'" & "|"
                                            ' Traced: with RowSet "RS", Report "[A], [B]" and
                                            ' measure "[Measures].[X]", this yields
                                            ' "'|Avg(Extract(RS, [A], [B]),  [Measures].[X])'|".
                                            ' That averages the measure over the distinct row
                                            ' tuples of the other hierarchies.
                                            ExpMemberII = ExpMemberII & "Avg(Extract(SET_" & "|, " & Report & "),  MEASURE_" & "|)"
                                            ExpMemberII = ExpMemberII & "'" & "|"

                                            ' Measure is replaced before set; each placeholder
                                            ' carries its "|" so the separator disappears with it.
                                            ExpMemberII = Replace(ExpMemberII, "MEASURE_" & "|", CurMeasure.MeasureName)
                                            ExpMemberII = Replace(ExpMemberII, "SET_" & "|", RowSet)

                                            mdxWithMemberPart = mdxWithMemberPart & _
                                                                "MEMBER" & "|" & _
                                                                MemberName & "|" & _
                                                                "AS" & "|" & _
                                                                ExpMemberII


                                            ' Only for this server type is the measure's own
                                            ' format string copied onto the average member, and
                                            ' only when it has one.
                                            If qtr.SelectedCube.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.AnalysisService2008 Then
                                                If Not CurMeasure.FormatString = "" Then
                                                    mdxWithMemberPart = mdxWithMemberPart & ",FORMAT_STRING= '" & CurMeasure.FormatString & "'"
                                                End If
                                            End If

                                            ' The per-measure member names are gathered into one
                                            ' comma-separated entry, so this hierarchy contributes
                                            ' {m1,m2,...} as a single CrossJoin operand.
                                            If Not SetName = "" Then
                                                SetName = SetName & ","
                                            End If
                                            SetName = SetName & MemberName
                                        Next
                                        RowSetCP.Add(SetName)
                                    Else
                                        ' A hierarchy that does not match the operation's
                                        ' hierarchy gets the plain Avg over the whole row set, as
                                        ' in the column case.
                                        SetName = GetMemberUniqueName(Rows(i), AVG_STRING, qtr)
                                        If SetName = "" Then Return mdx
                                        RowSetCP.Add(SetName)
                                        ' Expression Preparation/Optimization
                                        Dim ExpMember As String = ""
                                        ExpMember = ExpMember & "'" & "|"
                                        ExpMember = ExpMember & "Avg( SET_" & "|)"
                                        ExpMember = ExpMember & "'" & "|"

                                        ExpMember = Replace(ExpMember, "SET_" & "|", RowSet)

                                        mdxWithMemberPart = mdxWithMemberPart & _
                                                            "MEMBER" & "|" & _
                                                            SetName & "|" & _
                                                            "AS" & "|" & _
                                                            ExpMember
                                    End If

                                Next
                            End If

                            If Not Uniq = "" Then
                                mdxWithSetPart = mdxWithSetPart & Uniq
                            End If


                            If RowSetCP.Count > 0 Then
                                mdxAverageLine_RowPart = ""

                                ' In this case NON EMPTY is written first and the Union appended
                                ' after it; the resulting text matches the column case's prepend.
                                If qtr.IsNonEmptyDefinedOnRow Then
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & "NON EMPTY" & "|"
                                End If

                                If IsSetCreated = True AndAlso Not Row_String = "" Then
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & "Union(" & Row_String & ","
                                Else
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & "Union(" & RowSet & ","
                                End If
                                Select Case RowSetCP.Count
                                    Case = 1
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(0)
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"

                                    Case = 2
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "CrossJoin"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "("
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(0)
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & ","
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(1)
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"
                                        mdxAverageLine_RowPart = mdxAverageLine_RowPart & ")"

                                    Case > 2
                                        Dim TempFirst As String = ""
                                        TempFirst = TempFirst & "CrossJoin"
                                        TempFirst = TempFirst & "("
                                        TempFirst = TempFirst & "{"
                                        TempFirst = TempFirst & RowSetCP(0)
                                        TempFirst = TempFirst & "}"
                                        TempFirst = TempFirst & ","
                                        TempFirst = TempFirst & "{"
                                        TempFirst = TempFirst & RowSetCP(1)
                                        TempFirst = TempFirst & "}"
                                        TempFirst = TempFirst & ")"

                                        If RowSetCP.Count - 3 >= 0 Then
                                            For i = 2 To RowSetCP.Count - 1
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "CrossJoin"
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "("
                                            Next
                                            mdxAverageLine_RowPart = mdxAverageLine_RowPart & TempFirst
                                            For i = 2 To RowSetCP.Count - 1
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & ","
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "{"
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & RowSetCP(i)
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "}"
                                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & ")"
                                            Next

                                        End If

                                End Select

                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & ")"
                                mdxAverageLine_RowPart = mdxAverageLine_RowPart & "|"

                                If Not Row_DimensionPropertiesString = "" Then
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & "DIMENSION PROPERTIES" & "|"
                                    mdxAverageLine_RowPart = mdxAverageLine_RowPart & Row_DimensionPropertiesString & "|"
                                End If

                            End If
                        End If

                        If Not Column_String = "" Then

                            mdxAverageLine = ""

                            If qtr.IsNonEmptyDefinedOnColumn Then
                                mdxAverageLine = mdxAverageLine & "NON EMPTY" & "|"
                            End If
                            mdxAverageLine = mdxAverageLine & Column_String

                            If Not Column_DimensionPropertiesString = "" Then
                                mdxAverageLine = mdxAverageLine & "DIMENSION PROPERTIES" & "|"
                                mdxAverageLine = mdxAverageLine & Column_DimensionPropertiesString & "|"
                            End If
                        End If

                End Select

                ' No column axis means no valid SELECT can be formed, so the caller's MDX is kept.
                If mdxAverageLine = "" Then
                    Return mdx
                End If

                ' Processing MDX 
                Dim mdxAverageResult As String
                mdxAverageResult = ""

                ' The query's existing WITH content comes first, and "WITH" is written only once.
                ' Each later part adds the keyword only if nothing has been written before it. The
                ' SET part is placed ahead of the MEMBER part, whose Avg expressions refer to that
                ' set by name.
                If Not qtr.WithClause = "" Then
                    mdxAverageResult = mdxAverageResult & "WITH" & "|" & qtr.WithClause & "|"
                End If


                If Not mdxWithSetPart = "" Then

                    If mdxAverageResult = "" Then
                        mdxAverageResult = mdxAverageResult & "WITH" & "|"
                    End If
                    mdxAverageResult = mdxAverageResult & mdxWithSetPart & "|"

                End If

                If Not mdxWithMemberPart = "" Then

                    If mdxAverageResult = "" Then
                        mdxAverageResult = mdxAverageResult & "WITH" & "|"
                    End If
                    mdxAverageResult = mdxAverageResult & mdxWithMemberPart & "|"

                End If


                If Not mdxWith = "" Then

                    If mdxAverageResult = "" Then
                        mdxAverageResult = mdxAverageResult & "WITH" & "|"
                    End If
                    mdxAverageResult = mdxAverageResult & mdxWith & "|"

                End If



                ' GetWithMdx is applied only to the WITH block, and only when one exists; the
                ' SELECT part is appended afterwards.
                If Not mdxAverageResult = "" Then
                    mdxAverageResult = GetWithMdx(mdxAverageResult)
                End If

                ' The column axis is always AXIS(0); the rebuilt row axis is added as AXIS(1) only
                ' when it was produced, so a query without averaged rows stays one-dimensional.
                mdxAverageResult = mdxAverageResult & "SELECT" & "|"
                mdxAverageResult = mdxAverageResult & mdxAverageLine & "|"

                '1.11.2009
                mdxAverageResult = mdxAverageResult & "ON AXIS(0)" & "|"

                If Not mdxAverageLine_RowPart = "" Then

                    mdxAverageResult = mdxAverageResult & "," & "|"
                    mdxAverageResult = mdxAverageResult & mdxAverageLine_RowPart & "|"
                    mdxAverageResult = mdxAverageResult & "ON AXIS(1)" & "|"
                End If


                ' FROM and WHERE are copied from the original query, so the averages are evaluated
                ' in the same cube and slice.
                mdxAverageResult = mdxAverageResult & "FROM" & "|"
                mdxAverageResult = mdxAverageResult & qtr.CubeName & "|"

                If Not qtr.WhereClause = "" Then
                    mdxAverageResult = mdxAverageResult & "WHERE" & "|" & qtr.WhereClause
                End If

                ' The whole token string is optimized at once. CELL PROPERTIES is appended only
                ' after that call, so it is not passed through it.
                mdxAverageResult = CommonRoutines.OptimizeMdxCommand(mdxAverageResult)

                If Not qtr.CellPropertiesClause = "" Then
                    mdxAverageResult = mdxAverageResult & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & qtr.CellPropertiesClause
                End If


                ' The previous history entry is dropped on every successful build, and a new one
                ' exists only when a history collection is present.
                If Not mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                End If
                If Not mvarQueryHistories Is Nothing Then
                    mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.MeasureAverage)

                    ' Traced: "[Measures].[Sales]" loses "[Measures]", then ".", then "[" and "]",
                    ' leaving "Sales" as ShortName. FriendlyName then becomes the localized label
                    ' followed by "(Sales)".
                    mvarQueryInternalBase.ShortName = Replace(myUniq, "[Measures]", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, ".", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "[", "")
                    mvarQueryInternalBase.ShortName = Replace(mvarQueryInternalBase.ShortName, "]", "")
                    mvarQueryInternalBase.ItemUniqueName = myUniq
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.MEASURE_AVERAGE_CALCULATIONS & "(" & mvarQueryInternalBase.ShortName & ")"
                End If

                ' The flag is raised only when this call wrote a SET definition. Later calls then
                ' reuse CProwSetCreatedName and skip the SET clause, and calls that returned early
                ' leave the flag unchanged.
                If Not mdxWithSetPart = "" Then
                    CProwSetCreated = True
                End If

                Return mdxAverageResult

            Catch ex As Exception
                ' Any exception while parsing or building yields the original MDX, so callers
                ' never receive a half-built command.
                Return mdx
            End Try
        End Function
#End Region

#End Region

    End Class

End Namespace
