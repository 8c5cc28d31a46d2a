' Provides two analysis menu commands for the cube player table. Each command checks the edition
' and the protection flag, then opens a dialog built from QueryTableResult and the chosen
' hierarchy. It turns the dialog's answers into an MDX command, records a QueryHistory in
' mvarQueryInternalBase and runs the command through ExecuteInternalQuery. The How Many command
' builds its MDX here from pipe-separated fragments: calculated measures, named sets and a
' (CPTotal) member laid over the current query's axes, WITH clause, cube and WHERE clause. The
' Isolate Members command hands the hierarchy's members to its dialog and gets a finished MDX
' command back from it.
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Rules
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Common.Tooltips.Core
Imports GarroTix.Common.Tooltips.Win
Imports GarroTix.Connectors.Utilities
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports Microsoft.AnalysisServices.AdomdClient


Namespace Controls.MSOlap80.InteropAdomd

  Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Version 5.3"

#Region " Analysis Commands "

    ''' <summary>
    ''' For each row of the current query, counts how many members of MyHeirarchy on the column axis
    ''' meet a condition on a chosen measure, then keeps and sorts the rows by that count. Example:
    ''' columns A, B, C and D hold Sales 5, empty, 2 and 7. In the default non-null mode the flags
    ''' are 1, NULL, 1 and 1, so the count is 3 and the Sales total is 14. With "greater or equal"
    ''' and HowMany 3, the row stays. Whenever a helper returns an empty name, the method ends
    ''' without running a query.
    ''' </summary>
    Public Sub OnMenuAnalysisHowMany(ByRef MyHeirarchy As Server.Heirarchy)

      ' Editions "DE" and "SE" get a restriction message instead of the analysis.
      If CPEdition1 = "DE" Or CPEdition1 = "SE" Then

        MessageEditionRestriction()
        Exit Sub

      End If

      ' bHowMany_QTR gates this command per query result; when it is False the user is told and
      ' nothing runs.
      If QueryTableResult.bHowMany_QTR = False Then

        MessageProtectionRestriction()
        Exit Sub

      End If

      ' Without a cell set or a current cube there are no axes to build on, so the command ends
      ' silently.
      If QueryTableResult Is Nothing Then Exit Sub
      If QueryTableResult.CellSet Is Nothing Then Exit Sub
      If mvarCurrentCube Is Nothing Then Exit Sub

      Dim HowManyMember As String = ""
      Dim lcStrHowManyCaption As String = ""

      Dim lcIntHowMany As Integer = 0
      Dim lcDblHowMany2 As Double = 0

      ' A cancelled dialog leaves HowManyMember empty, and the method returns before any of these
      ' defaults is read.
      Dim lcExpressionOperator As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterOrEqualThan
      Dim lcExpressionOperator2 As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterOrEqualThan

      ' The mode flags are tested below in the order non-nulls, nulls, null-as-0, null-as-NULL;
      ' the first True one wins, and if none is set the Else branch falls back to the non-null
      ' test.
      Dim lcIsSummaryOnly As Boolean = False
      Dim lcIsCheckNonNullsOnly As Boolean = True
      Dim lcIsCheckNullsOnly As Boolean = False
      Dim lcIsNullAs0 As Boolean = False
      Dim lcIsNullAsNUll As Boolean = False

      Dim lcFrm As New DialogAnalysisHowManyMembers(QueryTableResult, MyHeirarchy)

      With lcFrm

        .ImageList16 = ImageList16
        .ImageList16Olap = ImageList16Olap
        .SetButtonIcons()
        .WithMemberExpression = QueryTableResult.WithClause
        .ShowDialog(Me)

        ' Values are copied out before Close and Dispose, because the form is released immediately
        ' afterwards.
        If .DialogOk = True Then

          HowManyMember = .MeasureUniqueName
          lcStrHowManyCaption = .MeasureCaption

          lcIntHowMany = .HowMany
          lcDblHowMany2 = .HowMany2

          lcExpressionOperator = .ExpressionOperator
          lcExpressionOperator2 = .ExpressionOperator2

          lcIsSummaryOnly = .IsSummaryOnly
          lcIsCheckNonNullsOnly = .IsCheckNonNullsOnly
          lcIsCheckNullsOnly = .IsCheckNullsOnly
          lcIsNullAs0 = .IsNullAs0
          lcIsNullAsNUll = .IsNullAsNUll

        End If

        .Close()
        .Dispose()

      End With

      lcFrm = Nothing

      ' Both the unique name and the caption are needed: the caption names the new measures and
      ' the unique name is put into every expression.
      If HowManyMember = "" Then Exit Sub
      If lcStrHowManyCaption = "" Then Exit Sub

      Dim mdx As String
      Dim strDimensionSet1 As String = ""
      Dim strDimensionSet As String = ""
      Dim strDimensionProperties1 As String = ""
      Dim strDimensionProperties As String = ""

      Dim withMemberNewMeasure As String = ""

      Dim ColumnSetName As String = ""
      Dim ColumnSetName1 As String = ""

      Dim withMemberSourceMeasure As String = ""

      Dim mdxIsolateAnalysisMeasure As String = ""

      Dim withMemberSourceMeasure1 As String = ""

      Dim CPTotalMember As String = ""
      Dim NewMeasureUniqueName As String = ""
      Dim NoOverlapMeasureUniqueName As String = ""

      ' Axis 0 supplies the column set and its DIMENSION PROPERTIES are kept apart, to be written
      ' again after the axis set below. With no axes these strings stay empty.
      If QueryTableResult.QueryAxisObjects.Count > 0 Then

        strDimensionSet = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
        strDimensionProperties = strDimensionProperties + QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)

      End If

      ' Axis 1 supplies the row set in the same way; a query with one axis leaves the row strings
      ' empty.
      If QueryTableResult.QueryAxisObjects.Count > 1 Then

        strDimensionSet1 = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
        strDimensionProperties1 = strDimensionProperties1 + QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)

      End If

      ' The flag measure is named after the caption, for example "Sales (Yes No)";
      ' GetMemberUniqueName turns it into a name under [Measures].
      mdxIsolateAnalysisMeasure = lcStrHowManyCaption
      mdxIsolateAnalysisMeasure = mdxIsolateAnalysisMeasure + " (Yes No)"
      mdxIsolateAnalysisMeasure = GetMemberUniqueName("[Measures]", mdxIsolateAnalysisMeasure, QueryTableResult)
      If mdxIsolateAnalysisMeasure = "" Then Exit Sub

      ' Each branch builds the quoted expression of the flag measure for one cell. Non-null mode
      ' gives 1 for a value and NULL for an empty cell, so a sum counts the filled cells.
      If lcIsCheckNonNullsOnly = True Then

        withMemberNewMeasure += "'|"
        withMemberNewMeasure += "IIF(ISEMPTY(MEASURE_|),NULL,1)"
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += ",FORMAT_STRING='#,#'|"

      ElseIf lcIsCheckNullsOnly = True Then

        ' Null mode turns this around: 1 for an empty cell and 0 otherwise.
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += "IIF(ISEMPTY(MEASURE_|),1,0)"
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += ",FORMAT_STRING='#,#'|"

      ElseIf lcIsNullAs0 = True Then

        ' Null-as-0 mode compares the value with HowMany2 and gives 1 or 0, with no separate empty
        ' test; MDX compares an empty cell as zero. With HowMany2 = 4 and ">=", the values 5,
        ' empty and 2 give 1, 0 and 0.
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += "IIF((MEASURE_|"
        ' Maps the dialog's operator to its MDX symbol; a value outside these six cases writes no
        ' operator.
        Select Case lcExpressionOperator2

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Diffrent

            withMemberNewMeasure += " <> "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal

            withMemberNewMeasure += " = "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerThan

            withMemberNewMeasure += " < "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerOrEqualThan

            withMemberNewMeasure += " <= "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterThan

            withMemberNewMeasure += " > "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterOrEqualThan

            withMemberNewMeasure += " >= "

        End Select
        ' GetStringFromDouble1 writes the decimal threshold HowMany2 as text; the integer HowMany
        ' is written with ToString in the row filter.
        withMemberNewMeasure += QueryTableResult.GetStringFromDouble1(lcDblHowMany2)
        withMemberNewMeasure += "),1,0)|"
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += ",FORMAT_STRING='#,#'|"

      ElseIf lcIsNullAsNUll = True Then

        ' Null-as-NULL mode scores an empty cell 0 before comparing, so only filled cells are
        ' compared. With HowMany2 = 0 and ">=", an empty cell scores 0 while a filled 0 scores 1.
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += "IIF(ISEMPTY(MEASURE_|),0,"

        withMemberNewMeasure += "IIF((MEASURE_|"
        Select Case lcExpressionOperator2

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Diffrent

            withMemberNewMeasure += " <> "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal

            withMemberNewMeasure += " = "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerThan

            withMemberNewMeasure += " < "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerOrEqualThan

            withMemberNewMeasure += " <= "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterThan

            withMemberNewMeasure += " > "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterOrEqualThan

            withMemberNewMeasure += " >= "

        End Select
        withMemberNewMeasure += QueryTableResult.GetStringFromDouble1(lcDblHowMany2)
        withMemberNewMeasure += "),1,0))|"
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += ",FORMAT_STRING='#,#'|"

      Else

        ' When no mode is set, the expression is the same as in non-null mode.
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += "IIF(ISEMPTY(MEASURE_|),NULL,1)"
        withMemberNewMeasure += "'|"
        withMemberNewMeasure += ",FORMAT_STRING='#,#'|"

      End If

      ' MEASURE_| is a placeholder that is replaced by the chosen measure's unique name once the
      ' expression is complete.
      withMemberNewMeasure = Replace(withMemberNewMeasure, "MEASURE_|", HowManyMember)

      ' The result takes the form MEMBER|name|AS|'|expression'|,FORMAT_STRING='#,#'|, with pipes
      ' separating the pieces as everywhere in this method.
      withMemberNewMeasure = "MEMBER|" + mdxIsolateAnalysisMeasure + "|AS|" + withMemberNewMeasure

      ' Columns Set
      ColumnSetName = "CubePlayerColumnHowManySet"
      ' The first named set is the whole axis 0 set; the Union on the columns reuses it.
      ColumnSetName = GetSetUniqueName(ColumnSetName, QueryTableResult)
      If ColumnSetName = "" Then Exit Sub

      withMemberSourceMeasure += "SET|"
      withMemberSourceMeasure += ColumnSetName + "|"
      withMemberSourceMeasure += "AS|"
      withMemberSourceMeasure += "'|"
      withMemberSourceMeasure += strDimensionSet + "|"
      withMemberSourceMeasure += "'|"

      ColumnSetName1 = "CubePlayerColumnHowManySet1"
      ColumnSetName1 = GetSetUniqueName(ColumnSetName1, QueryTableResult)
      If ColumnSetName1 = "" Then Exit Sub

      withMemberSourceMeasure += "SET|"
      withMemberSourceMeasure += ColumnSetName1 + "|"
      withMemberSourceMeasure += "AS|"
      withMemberSourceMeasure += "'|"
      ' The second set uses Extract to keep only MyHeirarchy's tuples from the column set, without
      ' duplicates. The sums below run over it, so each member counts once even when it is crossed
      ' with other hierarchies on the columns.
      withMemberSourceMeasure += "Extract (|"
      withMemberSourceMeasure += strDimensionSet + "|"
      withMemberSourceMeasure += ",|"
      withMemberSourceMeasure += MyHeirarchy.UniqueName + "|"
      withMemberSourceMeasure += ")|"
      withMemberSourceMeasure += "'|"

      ' (CPTotal) is a calculated member on MyHeirarchy that aggregates the extracted set; it is
      ' the column position where both totals appear.
      CPTotalMember = "(CPTotal)"
      CPTotalMember = GetMemberUniqueName(MyHeirarchy.UniqueName, CPTotalMember, QueryTableResult)
      If CPTotalMember = "" Then Exit Sub

      Dim withMemberSourceMeasure2 As String = ""

      withMemberSourceMeasure1 = ""
      withMemberSourceMeasure1 += "'|"
      withMemberSourceMeasure1 += "Aggregate(SET_|)"
      withMemberSourceMeasure1 += "'|"

      withMemberSourceMeasure1 = Replace(withMemberSourceMeasure1, "SET_|", ColumnSetName1)
      withMemberSourceMeasure1 = "MEMBER|" + CPTotalMember + "|AS|" + withMemberSourceMeasure1

      withMemberSourceMeasure2 += withMemberSourceMeasure1

      ' The second measure, for example "Sales(CPTotal)", sums the chosen measure over the
      ' extracted set.
      NewMeasureUniqueName = lcStrHowManyCaption
      NewMeasureUniqueName = NewMeasureUniqueName + "(CPTotal)"
      NewMeasureUniqueName = GetMemberUniqueName("[Measures]", NewMeasureUniqueName, QueryTableResult)
      If NewMeasureUniqueName = "" Then Exit Sub

      withMemberSourceMeasure1 = ""
      withMemberSourceMeasure1 += "'|"
      withMemberSourceMeasure1 += "Sum(SET_|,MEASURE_|)"
      withMemberSourceMeasure1 += "'|"

      ' The format defaults to "#,#" and is replaced by the measure's original format string when
      ' the measure is found in QueryMeasures.
      Dim FormatString As String = "#,#"

      ' Names are matched ignoring case, and the first match wins.
      For Each lcMeasure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures

        If lcMeasure.MeasureName.ToUpper = HowManyMember.ToUpper Then

          FormatString = lcMeasure.FormatStringOriginal
          Exit For

        End If

      Next

      withMemberSourceMeasure1 = Replace(withMemberSourceMeasure1, "SET_|", ColumnSetName1)
      withMemberSourceMeasure1 = Replace(withMemberSourceMeasure1, "MEASURE_|", HowManyMember) + ",|FORMAT_STRING='" + FormatString + "'|"
      withMemberSourceMeasure1 = "MEMBER|" + NewMeasureUniqueName + "|AS|" + withMemberSourceMeasure1

      withMemberSourceMeasure2 += withMemberSourceMeasure1

      ' NoOverlapMeasureUniqueName
      NoOverlapMeasureUniqueName = "How Many"
      ' The third measure, "How Many(CPTotal)", sums the flag measure over the extracted set; this
      ' per-row count drives the row filter and the sort.
      NoOverlapMeasureUniqueName = NoOverlapMeasureUniqueName + "(CPTotal)"
      NoOverlapMeasureUniqueName = GetMemberUniqueName("[Measures]", NoOverlapMeasureUniqueName, QueryTableResult)
      If NoOverlapMeasureUniqueName = "" Then Exit Sub

      withMemberSourceMeasure1 = ""
      withMemberSourceMeasure1 += "'|"
      withMemberSourceMeasure1 += "Sum(SET_|,MEASURE_|)"
      withMemberSourceMeasure1 += "'|"
      withMemberSourceMeasure1 = Replace(withMemberSourceMeasure1, "SET_|", ColumnSetName1)
      withMemberSourceMeasure1 = Replace(withMemberSourceMeasure1, "MEASURE_|", mdxIsolateAnalysisMeasure)
      withMemberSourceMeasure1 = "MEMBER|" + NoOverlapMeasureUniqueName + "|AS|" + withMemberSourceMeasure1

      withMemberSourceMeasure2 += withMemberSourceMeasure1

      ' withMemberSourceMeasure1 now holds all three definitions: the (CPTotal) member and both
      ' summing measures.
      withMemberSourceMeasure1 = withMemberSourceMeasure2

      mdx = ""

      ' With Clause
      If QueryTableResult.WithClause <> "" Then mdx += "WITH|" + QueryTableResult.WithClause + "|"

      ' With Clause 1
      If withMemberNewMeasure <> "" Then

        ' "WITH|" is written only once, by whichever part comes first. The order is the existing
        ' WITH clause, then the flag measure, the two sets and the total definitions.
        If mdx = "" Then mdx += "WITH|"

        mdx += withMemberNewMeasure + "|"

      End If

      If withMemberSourceMeasure <> "" Then

        If mdx = "" Then mdx += "WITH|"

        mdx += withMemberSourceMeasure + "|"

      End If

      If withMemberSourceMeasure1 <> "" Then

        If mdx = "" Then mdx += "WITH|"

        mdx += withMemberSourceMeasure1 + "|"

      End If

      ' GetWithMdx is applied to the WITH part alone, before SELECT is appended.
      If mdx <> "" Then mdx = GetWithMdx(mdx)

      mdx += "SELECT|"

      ' NON EMPTY on the columns is copied from the current query.
      If QueryTableResult.IsNonEmptyDefinedOnColumn = True Then mdx += "NON EMPTY|"

      ' Summary-only mode puts just the two totals on the columns: (CPTotal) crossed with the
      ' summed measure and the count.
      If lcIsSummaryOnly = True Then
        mdx += "CrossJoin"
        mdx += "("
        mdx += "{"
        mdx += CPTotalMember
        mdx += "}"
        mdx += ","
        mdx += "{"
        mdx += NewMeasureUniqueName
        mdx += ","
        mdx += NoOverlapMeasureUniqueName
        mdx += "}"
        mdx += ")|"
      Else

        ' Otherwise the totals are joined to the original columns. Union needs both sets to share
        ' the same hierarchy order, so the measures come first when the first column hierarchy is
        ' the measure hierarchy.
        Dim lcMeasureHierarchyIndex As Integer = 1

        If QueryTableResult.CPColumnQueryHierarchies.Count > 0 Then

          Dim lcColumnQueryHierarchy As Server.Heirarchy

          lcColumnQueryHierarchy = QueryTableResult.CPColumnQueryHierarchies(0)

          If Not lcColumnQueryHierarchy Is Nothing Then

            If lcColumnQueryHierarchy.IsMeasureHierarchy = True Then

              lcMeasureHierarchyIndex = 0

            End If

          End If

        End If

        mdx += "Union(|"
        mdx += "CrossJoin"
        mdx += "("

        Select Case lcMeasureHierarchyIndex

          Case 0

            mdx += "{"
            mdx += NewMeasureUniqueName
            mdx += ","
            mdx += NoOverlapMeasureUniqueName
            mdx += "}"
            mdx += ","
            mdx += "{"
            mdx += CPTotalMember
            mdx += "}"

          Case 1

            mdx += "{"
            mdx += CPTotalMember
            mdx += "}"
            mdx += ","
            mdx += "{"
            mdx += NewMeasureUniqueName
            mdx += ","
            mdx += NoOverlapMeasureUniqueName
            mdx += "}"

        End Select

        mdx += ")|"
        mdx += ",|"
        mdx += ColumnSetName
        mdx += "|"
        mdx += ")|"

      End If

      If strDimensionProperties <> "" Then

        mdx += "DIMENSION PROPERTIES|"
        mdx += strDimensionProperties
        mdx += "|"

      End If
      ' The column axis is closed here. The row axis follows and reuses the same (CPTotal) member
      ' and measures.
      mdx += "ON AXIS(0)|"

      mdx += ",|"

      If QueryTableResult.IsNonEmptyDefinedOnRow = True Then mdx += "NON EMPTY|"

      ' In null-as-0 and null-as-NULL modes, the ordered rows are wrapped in an extra Filter. It
      ' opens here and its condition follows the Order.
      If lcIsNullAs0 = True Or lcIsNullAsNUll = True Then
        mdx += "Filter|"
        mdx += "(|"
      End If
      ' Rows whose count at (CPTotal) meets HowMany are kept and sorted by that count, descending,
      ' across hierarchy levels (BDESC). Counts 3, 5 and 1 with ">= 3" keep 5, then 3.
      mdx += "Order|"
      mdx += "(|"
      mdx += "Filter|"
      mdx += "(|"
      mdx += strDimensionSet1
      mdx += "|"
      mdx += ",|"
      mdx += "("
      mdx += CPTotalMember
      mdx += ","
      mdx += NoOverlapMeasureUniqueName
      mdx += ")"
      Select Case lcExpressionOperator

        Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Diffrent

          mdx += " <> "

        Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal

          mdx += " = "

        Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerThan

          mdx += " < "

        Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerOrEqualThan

          mdx += " <= "

        Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterThan

          mdx += " > "

        Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterOrEqualThan

          mdx += " >= "

      End Select
      mdx += lcIntHowMany.ToString
      mdx += ")|"

      mdx += ",|"
      mdx += "("
      mdx += CPTotalMember
      mdx += ","
      mdx += NoOverlapMeasureUniqueName
      mdx += ")|"
      mdx += ",|"
      mdx += "BDESC|"
      mdx += ")|"
      ' The outer filter compares the sum of the chosen measure at (CPTotal) with HowMany2.
      If lcIsNullAs0 = True Or lcIsNullAsNUll = True Then
        mdx += ",|"
        mdx += "("
        mdx += CPTotalMember
        mdx += ","
        mdx += NewMeasureUniqueName
        mdx += ")"
        Select Case lcExpressionOperator

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Diffrent

            mdx += " <> "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal

            mdx += " = "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerThan

            mdx += " < "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.SmallerOrEqualThan

            mdx += " <= "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterThan

            mdx += " > "

          Case Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterOrEqualThan

            mdx += " >= "

        End Select
        mdx += QueryTableResult.GetStringFromDouble1(lcDblHowMany2)
        mdx += ")|"
      End If

      If strDimensionProperties1 <> "" Then

        mdx += "DIMENSION PROPERTIES|"
        mdx += strDimensionProperties1
        mdx += "|"

      End If
      mdx += "ON AXIS(1)|"

      ' FROM and WHERE come from the current query, so the cube and the slicer stay the same.
      mdx += "FROM|"
      mdx += QueryTableResult.CubeName
      mdx += "|"
      If QueryTableResult.WhereClause <> "" Then mdx += "WHERE|" + QueryTableResult.WhereClause

      If mdx <> "" Then

        mdx = Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mdx)

        ' CELL PROPERTIES is added after optimization, on its own lines after a blank line.
        If QueryTableResult.CellPropertiesClause <> "" Then mdx += vbCrLf + vbCrLf + "CELL PROPERTIES" + vbCrLf + QueryTableResult.CellPropertiesClause

      End If

      ' Build Query History
      mvarQueryInternalBase = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.alaCPIsolateAnalysisMember)
      ' History names are set only when the hierarchy's unique name differs from its dimension's;
      ' otherwise the new QueryHistory keeps what its constructor set.
      If MyHeirarchy.Dimension.UniqueName <> MyHeirarchy.UniqueName Then

        mvarQueryInternalBase.ShortName = MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name
        mvarQueryInternalBase.ItemUniqueName = MyHeirarchy.Dimension.UniqueName + "." + MyHeirarchy.UniqueName
        mvarQueryInternalBase.FriendlyName = "Analysis How Many" + " ( " + mvarQueryInternalBase.ShortName + " )"

      End If

      ' mdx always holds at least the SELECT text here, so a query runs once every name lookup has
      ' succeeded.
      If mdx <> "" Then ExecuteInternalQuery(mdx, False)

    End Sub

    ''' <summary>
    ''' Lets the user isolate members of MyHeirarchy through a dialog that builds the complete MDX.
    ''' This method gathers the members, then optimizes, records and runs the returned command under
    ''' the same drill type as How Many.
    ''' </summary>
    Public Sub OnMenuAnalysisIsolateMembers(ByRef MyHeirarchy As Server.Heirarchy)

      If CPEdition1 = "DE" Or CPEdition1 = "SE" Then

        MessageEditionRestriction()
        Exit Sub

      End If

      ' bShowMe_QTR gates this command the same way bHowMany_QTR gates How Many.
      If QueryTableResult.bShowMe_QTR = False Then

        MessageProtectionRestriction()
        Exit Sub

      End If

      If QueryTableResult Is Nothing Then Exit Sub
      If QueryTableResult.CellSet Is Nothing Then Exit Sub
      If mvarCurrentCube Is Nothing Then Exit Sub

      Dim MyMembersP As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers = Nothing
      Dim MyMembers As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers = Nothing
      ' -1 marks that no axis was found; the command ends below if the index is still -1.
      Dim MyHeirarchyAxisIndex As Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum = CType(-1, Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum)

      ' Simple and partial display modes fill a QueryAdomdCellMembers collection, and full mode
      ' fills a QueryTableParserMembers collection. Any other mode fills neither, and the command
      ' ends.
      Select Case DisplayMode

        Case Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Simple, Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Partial

          QueryTableResult.ExtractDimensionMembers(MyHeirarchy, MyMembers, MyHeirarchyAxisIndex, True)

        Case Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.Full

          QueryTableResult.ExtractDimensionMembers(MyHeirarchy, MyMembersP, MyHeirarchyAxisIndex, True)

      End Select

      ' When both collections are Nothing, the hierarchy's members could not be read.
      If MyMembersP Is Nothing Then
        If MyMembers Is Nothing Then
          'Could Not Get
          Exit Sub
        End If
      End If

      ' An empty collection or a hierarchy missing from every axis also ends the command.
      If (Not MyMembersP Is Nothing) AndAlso MyMembersP.Count <= 0 Then Exit Sub
      If (Not MyMembers Is Nothing) AndAlso MyMembers.Count <= 0 Then Exit Sub
      If MyHeirarchyAxisIndex = -1 Then Exit Sub

      Dim mdx As String = ""

      Dim lcFrm As New DialogAnalysisIsolateMembers(QueryTableResult, MyHeirarchy)

      With lcFrm

        .ImageList16 = ImageList16
        .ImageList16Olap = ImageList16Olap
        .SetButtonIcons()

        ' Select Case True passes the first collection that is not Nothing to the dialog; at most
        ' one of them is set above.
        Select Case True

          Case Not MyMembersP Is Nothing

            .Members = MyMembersP

          Case Not MyMembers Is Nothing

            .Members = MyMembers

        End Select
        .WithMemberExpression = QueryTableResult.WithClause
        .ShowDialog(Me)

        ' The dialog returns the whole MDX command; a cancel leaves mdx empty, and no query runs.
        If .DialogOk = True Then

          mdx = .MdxCommand

        End If

        .Close()
        .Dispose()

      End With

      lcFrm = Nothing

      ' The command is optimized, and the current CELL PROPERTIES are appended as in How Many.
      If mdx <> "" Then

        mdx = Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mdx)

        If QueryTableResult.CellPropertiesClause <> "" Then mdx += vbCrLf + vbCrLf + "CELL PROPERTIES" + vbCrLf + QueryTableResult.CellPropertiesClause

      End If

      ' Build Query History
      mvarQueryInternalBase = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.alaCPIsolateAnalysisMember)
      ' History naming is the same as in How Many, with a different friendly name.
      If MyHeirarchy.Dimension.UniqueName <> MyHeirarchy.UniqueName Then

        mvarQueryInternalBase.ShortName = MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name
        mvarQueryInternalBase.ItemUniqueName = MyHeirarchy.Dimension.UniqueName + "." + MyHeirarchy.UniqueName
        mvarQueryInternalBase.FriendlyName = "Analysis Isolate Members" + " ( " + mvarQueryInternalBase.ShortName + " )"

      End If

      If mdx <> "" Then ExecuteInternalQuery(mdx, False)

    End Sub

#End Region

#End Region

  End Class

End Namespace
