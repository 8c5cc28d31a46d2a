' Builds the MDX query for the flat (non-pivot, non-mixed) query designer layout, then hands it to
' the results table. Parser objects are read from the column, row, filter and measure data sources
' and registered with the query designer. Measures are merged into the column or row axis, and a
' ParserDesigner renders each axis and the filters. The WITH fragments, filter expressions and
' hidden WITH members are joined with "|" separators, optimized and put before the SELECT,
' followed by a subcube FROM or the plain FROM and WHERE. The command is stored on the designer
' and editor, wrapped in a QueryTableResult with the collected hierarchies and measures,
' formatted, and optionally executed; each of the three stages has its own Try, so a failure shows
' a message box and the later stages still run with what was built.
#Region "Namespace imports"
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Collections.ObjectModel
Imports System.Windows.Forms

Imports GarroTix.Orion

'***********************************************
'*Common definitions reference
Imports GarroTix.Connectors.MSOlap80.Common

'************************************************
'*Adomd client reference
Imports Microsoft.AnalysisServices.AdomdClient

'************************************************
'*Widget references
Imports C1.Win.C1Ribbon
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

'************************************************
'*Query defining context
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.XmlRoutines


Imports GarroTix.Utility.WinForms
Imports GarroTix.Controls.Base

#End Region

#Region "FormQueryDesignerSource"
Namespace Forms.MSOlap80.InteropAdomd


 Partial Public Class FormQueryDesignerSource
  Inherits FormQueryResultsSource


  Protected Overridable Sub OnPrepareNonEmpty()

   ' The plain Or evaluates both IsPivotTable(False) and IsMixedTable(False) every time; if either
   ' is true the pivot variant builds the query and nothing below runs.
   If Me.IsPivotTable(False) Or IsMixedTable(False) Then
    OnPrepareNonEmpty_Pivot()
   Else
    'Variables
    Dim QueryHierarchies As CPQueryHierarchies = New CPQueryHierarchies
    ' FullGoupBy gathers the hierarchies rendered on columns and QueryHierarchies those on rows;
    ' both go to the QueryTableResult constructor in the second stage.
    Dim FullGoupBy As CPQueryHierarchies = New CPQueryHierarchies

    ' The R flags are set from the row pass and the C flags from the column pass.
    Dim DoWeHaveTupleR As Boolean = False, DoWeHaveTupleC As Boolean = False
    Dim DoWeHaveMeasureR As Boolean = False, DoWeHaveMeasureC As Boolean = False
    Dim MdxCommand As String = ""
    Dim HierarchyCnt As Integer = 0

    ' All WITH accumulators join their fragments with "|" as separator, and the joined text is
    ' later passed through OptimizeMdxCommand and GetWithMdx.
    Dim WithMdx As String = "", WithMemberMdx As String = "", WithSetMdx As String = ""
    Dim FilterMdx As String = ""

    ' Filter receives the filter source's InnerClause when the subcube form is used,
    ' FilterCubeCommand collects WITH expressions contributed by filter objects, and FilterMdx
    ' holds the WHERE clause.
    Dim Filter As String = ""
    Dim FilterCubeCommand As String = ""

    Dim HrTuplesList As List(Of String) = New List(Of String)
    Dim MsTuplesList As List(Of String) = New List(Of String)
    Dim SelectHrTpl As List(Of String) = New List(Of String)
    Dim SelectMsTpl As List(Of String) = New List(Of String)
    ' Measures is filled from the column-axis measure tuples and Measures_ from the row-axis ones;
    ' FillQueryMeasures receives both.
    Dim Measures As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Dim Measures_ As Dictionary(Of String, String) = New Dictionary(Of String, String)

    Try


     'Prepare member property presentation
     HierarchyCnt = mvarMemberPropertyDimensionSource.ArrangeMemberProperties(RowDataSource.DataItems, ColumnDataSource.DataItems)

     'Arrange properties inline in dimension source
     mvarMemberPropertyDataSource.PrepareParserObjects(mvarMemberPropertyDimensionSource.ParserMemberProperties)
     ' PrepareParserObjects runs before ArrangeMemberProperties, and both read the
     ' ParserMemberProperties that the dimension source's ArrangeMemberProperties call above
     ' produced; its returned count also feeds the tab title.
     mvarMemberPropertyDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)
     'Arrange properties inline in measures data source
     mvarMeasureDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)

     'Change the design of member property tab to reflect true state
     mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & CStr(HierarchyCnt) & ") " & My.Resources.CubePlayerLocalization.ELEMENT_ITEMS

     'Exchange parser data between 
     Dim ParserColumns As ParserObjects
     Dim ParserRows As ParserObjects
     Dim ParserFilters As ParserObjects
     Dim ParserMeasures As ParserObjects

     ' Three sets are read from every data source: the live parser objects that build the query,
     ' the _forSave sets handed to the designer, and the _With sets used for hidden WITH members
     ' at the end; the live sets are null-checked because each may be Nothing.
     ParserColumns = ColumnDataSource.GetParserObjects
     ParserRows = RowDataSource.GetParserObjects
     ParserFilters = FilterDataSource.GetParserObjects
     ParserMeasures = MeasureDataSource.GetParserObjects
     '*******************************************************
     'Register hierarchized version of names
     If Not ParserColumns Is Nothing Then ParserColumns.measureHUName = measuresHUn
     ' Every non-null live set gets the same measuresHUn value, so all axes and filters share one
     ' hierarchized measures name.
     If Not ParserRows Is Nothing Then ParserRows.measureHUName = measuresHUn
     If Not ParserFilters Is Nothing Then ParserFilters.measureHUName = measuresHUn
     If Not ParserMeasures Is Nothing Then ParserMeasures.measureHUName = measuresHUn
     '*******************************************************


     Dim ParserColumns_cloned As ParserObjects
     Dim ParserRows_cloned As ParserObjects
     Dim ParserFilters_cloned As ParserObjects
     Dim ParserMeasures_cloned As ParserObjects

     ' The designer is given these _forSave sets, while the live sets are the ones that get
     ' measures and member properties appended below.
     ParserColumns_cloned = ColumnDataSource.GetParserObjects_forSave
     ParserRows_cloned = RowDataSource.GetParserObjects_forSave
     ParserFilters_cloned = FilterDataSource.GetParserObjects_forSave
     ParserMeasures_cloned = MeasureDataSource.GetParserObjects_forSave


     ' The _With sets are read only by WithFromHidenWithMembers when the final WITH clause is
     ' assembled.
     Dim ParserColumns_cloned_With As ParserObjects
     Dim ParserRows_cloned_With As ParserObjects
     Dim ParserFilters_cloned_With As ParserObjects
     Dim ParserMeasures_cloned_With As ParserObjects

     'Keep collection of ",WITH" to destribute in right place
     ParserColumns_cloned_With = ColumnDataSource.GetParserObjects_With
     ParserRows_cloned_With = RowDataSource.GetParserObjects_With
     ParserFilters_cloned_With = FilterDataSource.GetParserObjects_With
     ParserMeasures_cloned_With = MeasureDataSource.GetParserObjects_With
     '*******************************************************


     Dim ParserFunctionsRows As ParserFunctions = QueryRowFunctionSelector.ParserFunctions
     Dim ParserFunctionsColumns As ParserFunctions = QueryColumnFunctionSelector.ParserFunctions

     'Test the number of elements in each data source
     If ParserColumns Is Nothing AndAlso ParserRows Is Nothing AndAlso ParserMeasures Is Nothing Then
      ' The method does not return here, so with no columns, rows or measures the later stages
      ' still run with MdxCommand left empty.
      QueryEditorSource.MdxCommand = ""
      QueryDesigner.MdxCommand = ""
     End If

     Dim RowOlapInLine As String = ""
     Dim ColumnOlapInLine As String = ""

     If Not mvarQueryDesigner Is Nothing Then

      ' Everything in this block, including the no-columns shortcut below, is skipped when
      ' mvarQueryDesigner is Nothing.
      mvarQueryDesigner.AddRowMembers(ParserRows_cloned)
      mvarQueryDesigner.AddColumnMembers(ParserColumns_cloned)
      mvarQueryDesigner.AddFilterMembers(ParserFilters_cloned)

      mvarQueryDesigner.AddDataMembers(ParserMeasures_cloned)
      mvarQueryDesigner.AddRowFunctions(ParserFunctionsRows)
      mvarQueryDesigner.AddColumnFunctions(ParserFunctionsColumns)

      ' These inline hierarchy strings are passed unchanged to both the column and row
      ' ParserDesigner constructors.
      RowOlapInLine = RowHierarchiesString
      ColumnOlapInLine = ColHierarchiesString

      ' Rows only with no measures matches the first clause, measures only with IsMeasureInRow the
      ' second, rows plus measures with IsMeasureInRow the third; each hands off to
      ' OnPrepareNonEmptyNoColumns and Exit Sub skips all later stages. Measures headed for
      ' columns with no column objects fall through, because the merge below creates the column
      ' set.
      If (ParserColumns Is Nothing AndAlso Not ParserRows Is Nothing AndAlso ParserMeasures Is Nothing) _
      Or (ParserColumns Is Nothing AndAlso ParserRows Is Nothing AndAlso Not ParserMeasures Is Nothing AndAlso IsMeasureInRow) _
      Or (ParserColumns Is Nothing AndAlso Not ParserRows Is Nothing AndAlso Not ParserMeasures Is Nothing AndAlso IsMeasureInRow) Then
       OnPrepareNonEmptyNoColumns()
       Exit Sub
      End If

      ' Inner queries are registered only when the cube's ServerType is nonzero, and the second
      ' argument is the inverse of the filter source's UseFilter.
      If mvarQueryDesigner.Cube.ServerType <> 0 Then
       mvarQueryDesigner.AddDesignerInnerQueries(FilterDataSource.DesignerInnerQueries, Not FilterDataSource.UseFilter)
      End If

      ' CP hierarchies are passed only when a dimension function is defined, otherwise Nothing;
      ' the generate-function flag is passed in both cases.
      If RowDataSource.IsDimensionFunctionDefined Then
       mvarQueryDesigner.AddRowCPHeirarchies(RowDataSource.CPHeirarchies(), RowDataSource.UseGenerateFunction)
      Else
       mvarQueryDesigner.AddRowCPHeirarchies(Nothing, RowDataSource.UseGenerateFunction)
      End If

      If ColumnDataSource.IsDimensionFunctionDefined Then
       mvarQueryDesigner.AddColumnCPHeirarchies(ColumnDataSource.CPHeirarchies(), ColumnDataSource.UseGenerateFunction)
      Else
       mvarQueryDesigner.AddColumnCPHeirarchies(Nothing, ColumnDataSource.UseGenerateFunction)
      End If
     End If
     ' An exception from any ExtractWithExpression call is passed to the outer handler, which
     ' reports it and stops building the query for this pass.
     If ParserFunctionsRows IsNot Nothing AndAlso ParserFunctionsRows.Count > 0 Then
      ' ExtractWithExpression runs on every function before the axis ParserDesigners are built,
      ' and those designers receive these same collections.
      For Each Fnc As ParserFunction In ParserFunctionsRows
       Fnc.ExtractWithExpression(QueryDesigner.Cube)
      Next
     End If
     If ParserFunctionsColumns IsNot Nothing AndAlso ParserFunctionsColumns.Count > 0 Then
      For Each Fnc As ParserFunction In ParserFunctionsColumns
       Fnc.ExtractWithExpression(QueryDesigner.Cube)
      Next
     End If

     ' Each measure is appended to the end of the column set when IsMeasureInColumn, otherwise to
     ' the row set, creating the set if it is Nothing; for example 2 column objects and 3 measures
     ' on columns give a column set of 5 with rows untouched.
     If Not ParserMeasures Is Nothing AndAlso ParserMeasures.Count > 0 Then
      For Each under As ParserObject In ParserMeasures
       If IsMeasureInColumn Then
        If ParserColumns Is Nothing Then ParserColumns = New ParserObjects(True, True)
        ParserColumns.Add(under)
       Else
        If ParserRows Is Nothing Then ParserRows = New ParserObjects(True, True)
        ParserRows.Add(under)
       End If
      Next
     End If


     ' The whole query build runs only when the column set is non-empty after the merge; otherwise
     ' MdxCommand stays empty for the later stages.
     If Not ParserColumns Is Nothing Then
      If ParserColumns.Count > 0 Then
       Dim FilterMembers As ParserFilterMembers = New ParserFilterMembers()
       Dim ParserMemberProperties_row As ParserMemberProperties = Nothing
       Dim ParserMemberProperties_column As ParserMemberProperties = Nothing

       ' Both member property collections are returned through the ByRef arguments and are reused
       ' by the row pass below.
       mvarMemberPropertyDataSource.GetParserMemberProperties(ParserMemberProperties_row, ParserMemberProperties_column)

       Dim ParserDefiner As ParserDesigner = New ParserDesigner(ParserColumns, RowOlapInLine, ColumnOlapInLine, _
       IsAllMembers, IsShortNames, False)

       ' The column axis takes the discard-empty-columns option; the row designer below takes
       ' IsDiscardEmptyRows instead.
       ParserDefiner.IsNullableAxis = IsDiscardEmptyColumn

       'Set distinct member method
       ParserDefiner.EnableDistinctMembers = IsDistinctMembers
       ParserDefiner.OrganizeDimensions = ColumnDataSource.OrganizeDimensions
       'test for cp functions defined 
       If ColumnDataSource.IsDimensionFunctionDefined Then
        ParserDefiner.CPHeirarchies = ColumnDataSource.CPHeirarchies
       End If
       ParserDefiner.UseGenerateFunction = ColumnDataSource.UseGenerateFunction

       'Add the member property context 
       If Not ParserMemberProperties_column Is Nothing Then ParserDefiner.ParserMemberProperties = ParserMemberProperties_column
       'Add formula functions context 
       If Not ParserFunctionsColumns Is Nothing Then ParserDefiner.ParserFunctions = ParserFunctionsColumns

       ' With measures on columns, member properties flagged IncludeInMeasure from both the column
       ' and the row lists are appended to the column set as extra objects, skipping any whose
       ' IsValidObject is false.
       If IsMeasureInColumn Then
        If ParserMemberProperties_column.Count > 0 Then

         For Each UnderMemberProperty As ParserMemberProperty In ParserMemberProperties_column
          If UnderMemberProperty.IncludeInMeasure Then
           Dim PropertyObject As New ParserObject(UnderMemberProperty)
           If PropertyObject.IsValidObject Then ParserColumns.Add(PropertyObject)
          End If
         Next
        End If
        If ParserMemberProperties_row.Count > 0 Then
         For Each UnderMemberProperty As ParserMemberProperty In ParserMemberProperties_row
          If UnderMemberProperty.IncludeInMeasure Then
           Dim PropertyObject As New ParserObject(UnderMemberProperty)
           If PropertyObject.IsValidObject Then ParserColumns.Add(PropertyObject)
          End If
         Next
        End If
       End If
       ' If PrepareMdxCommand returns False, none of the column clauses, hierarchies or measures
       ' are taken and MdxCommand stays empty for this pass.
       If ParserDefiner.PrepareMdxCommand(ParserAxisIndex.ParserAxisColumn, "") Then

        ' The column pass initializes the accumulators by assignment; the row pass then appends to
        ' them.
        MdxCommand = ParserDefiner.SelectClause
        WithMdx = ParserDefiner.WithClause
        WithMemberMdx = ParserDefiner.WithMemberClause
        WithSetMdx = ParserDefiner.WithSetClause
        SelectHrTpl = ParserColumns.HierarchyTuplesList
        SelectMsTpl = ParserColumns.MeasureTupleList
        ' Every hierarchy rendered on columns is looked up in the cube by unique name and added to
        ' FullGoupBy, and TupleHierarchiesExtract is then given the column tuple hierarchies with
        ' the same collection.
        For Each Hry As ParserHeirarchy In ParserDefiner.ParserHeirarchies
         'Find the hierachy
         Dim Hr As Heirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(Hry.UniqueName)
         FullGoupBy.Add(Hr)
        Next
        DoWeHaveTupleC = ParserColumns.DoWeHaveTuple
        ' TupleMeasuresExtract fills Measures from the column measure tuples, and its result sets
        ' the column measure flag.
        DoWeHaveMeasureC = TupleMeasuresExtract(SelectMsTpl, Measures)
        TupleHierarchiesExtract(SelectHrTpl, FullGoupBy)

       End If


       If Not ParserRows Is Nothing Then

        If ParserRows.Count > 0 Then

         ' ParserDefiner is reused, so after this pass it holds the row designer, or still the
         ' column one if rows are empty; the FROM clause at the end is taken from whichever
         ' designer is current.
         ParserDefiner = New ParserDesigner(ParserRows, RowOlapInLine, ColumnOlapInLine, _
         IsAllMembers, IsShortNames, False)

         ParserDefiner.IsNullableAxis = IsDiscardEmptyRows

         'Set distinct member method
         ParserDefiner.EnableDistinctMembers = IsDistinctMembers
         ParserDefiner.OrganizeDimensions = RowDataSource.OrganizeDimensions
         'test for cp functions defined 
         If RowDataSource.IsDimensionFunctionDefined Then
          ParserDefiner.CPHeirarchies = RowDataSource.CPHeirarchies
         End If
         ParserDefiner.UseGenerateFunction = RowDataSource.UseGenerateFunction
         'Add the member property context 
         If Not ParserMemberProperties_row Is Nothing Then ParserDefiner.ParserMemberProperties = ParserMemberProperties_row
         'Add formula functions context 
         If Not ParserFunctionsRows Is Nothing Then ParserDefiner.ParserFunctions = ParserFunctionsRows

         ' Same merge as for columns: with measures on rows, IncludeInMeasure member properties
         ' from both lists become extra row objects.
         If IsMeasureInRow Then
          If ParserMemberProperties_column.Count > 0 Then

           For Each UnderMemberProperty As ParserMemberProperty In ParserMemberProperties_column
            If UnderMemberProperty.IncludeInMeasure Then
             Dim PropertyObject As New ParserObject(UnderMemberProperty)
             If PropertyObject.IsValidObject Then ParserRows.Add(PropertyObject)
            End If
           Next
          End If
          If ParserMemberProperties_row.Count > 0 Then
           For Each UnderMemberProperty As ParserMemberProperty In ParserMemberProperties_row
            If UnderMemberProperty.IncludeInMeasure Then
             Dim PropertyObject As New ParserObject(UnderMemberProperty)
             If PropertyObject.IsValidObject Then ParserRows.Add(PropertyObject)
            End If
           Next
          End If
         End If
         Dim BaseExpression As Boolean = False
         Dim BaseExpression_String As String = ""

         If ParserDefiner.PrepareMdxCommand(ParserAxisIndex.ParserAxisRow, BaseExpression_String) Then

          MdxCommand += ParserDefiner.SelectClause
          ' Example: a column WithClause "A" and row WithClause "B" give "A|B"; an empty column
          ' clause is simply replaced by the row clause.
          If WithMdx.Equals(String.Empty) Then
           WithMdx = ParserDefiner.WithClause
          Else
           WithMdx += "|" & ParserDefiner.WithClause
          End If
          ' Example: column member clause "M1" is stored as "M1|", and a row clause "M2" then
          ' makes it "M1||M2|"; the set clauses follow the same pattern.
          If Not ParserDefiner.WithMemberClause = "" Then
           If Not WithMemberMdx = "" Then
            WithMemberMdx += "|" + ParserDefiner.WithMemberClause + "|"
           Else
            WithMemberMdx = ParserDefiner.WithMemberClause + "|"

           End If
          End If
          If Not ParserDefiner.WithSetClause = "" Then
           If Not WithSetMdx = "" Then
            WithSetMdx += "|" + ParserDefiner.WithSetClause + "|"
           Else
            WithSetMdx = ParserDefiner.WithSetClause + "|"
           End If
          End If
          ' Row hierarchies go to QueryHierarchies and row measure tuples to Measures_, mirroring
          ' the column pass.
          HrTuplesList = ParserRows.HierarchyTuplesList
          MsTuplesList = ParserRows.MeasureTupleList
          For Each Hry As ParserHeirarchy In ParserDefiner.ParserHeirarchies
           'Find the hierachy
           Dim Hr As Heirarchy = mvarQueryDesigner.Cube.HeirarchyFromUniqueName(Hry.UniqueName)
           QueryHierarchies.Add(Hr)
          Next
          DoWeHaveTupleR = ParserRows.DoWeHaveTuple
          DoWeHaveMeasureR = TupleMeasuresExtract(MsTuplesList, Measures_)
          TupleHierarchiesExtract(HrTuplesList, QueryHierarchies)

         End If

        End If

       End If

       ' Non-empty filters with UseFilter give a WHERE clause plus WITH expressions; non-empty
       ' filters without UseFilter, or empty filters without UseFilter, use the filter source's
       ' InnerClause as a subcube instead.
       If Not ParserFilters Is Nothing AndAlso ParserFilters.Count > 0 Then

        'Add the filters 'member or properties
        If FilterDataSource.UseFilter Then
         ' This filter designer replaces the axis designer in ParserDefiner, so the FROM clause at
         ' the end is produced by it.
         ParserDefiner = New ParserDesigner(IsAllMembers, True)

         ParserDefiner.measuresHUN = measuresHUn

         FilterMdx = ParserDefiner.WhereClause(ParserFilters, True)
         ' Filter members produced by WhereClause are copied into FilterMembers, which was created
         ' empty before the column pass and so is never Nothing here.
         If Not ParserDefiner.ParserFilterMembers Is Nothing AndAlso ParserDefiner.ParserFilterMembers.Count > 0 Then

          For Each Mmb As ParserFilterMember In ParserDefiner.ParserFilterMembers
           FilterMembers.Add(Mmb)
          Next
         End If

         If Not FilterMembers Is Nothing AndAlso FilterMembers.Count > 0 Then
          ' GetFilterWithCommand sets FilterCubeCommand by assignment; the loop below only appends
          ' to it.
          FilterCubeCommand = ParserDefiner.GetFilterWithCommand(FilterMembers)

         End If

         ' Objects are matched by exact runtime type with GetType Is, so a subclass of these types
         ' matches no Case; Select Case True takes the first matching Case.
         For Each under As ParserObject In ParserFilters
          If Not under.ServerObject Is Nothing Then

           Select Case True
            Case under.ServerObject.[GetType]() Is GetType(RangeMember)
             ' On 2005-and-up servers a RangeMember contributes its WITH and parallel-period
             ' expressions only when DefaultAction is AddParallelPeriod; on older servers both are
             ' added whatever the action.
             If ServerType2005AndUp Then
              If DirectCast(under.ServerObject, RangeMember).DefaultAction = CPParallelPeriod.CPOption.AddParallelPeriod Then
               If Not DirectCast(under.ServerObject, RangeMember).WithMemberExpression = String.Empty Then
                If Not FilterCubeCommand = "" Then
                 ' Append pattern used for every filter expression: with existing text "X|",
                 ' adding "Y" gives "X||Y|"; with empty text it gives "Y|".
                 FilterCubeCommand += "|" + DirectCast(under.ServerObject, RangeMember).WithMemberExpression + "|"
                Else
                 FilterCubeCommand = DirectCast(under.ServerObject, RangeMember).WithMemberExpression + "|"
                End If
               End If
               If DirectCast(under.ServerObject, RangeMember).CPParallelPeriods.Count > 0 Then
                If Not FilterCubeCommand = "" Then
                 FilterCubeCommand += "|" + DirectCast(under.ServerObject, RangeMember).PPWithMemberExpression1 + "|"
                Else
                 FilterCubeCommand = DirectCast(under.ServerObject, RangeMember).PPWithMemberExpression1 + "|"
                End If
               End If
              End If
             Else
              If Not DirectCast(under.ServerObject, RangeMember).WithMemberExpression = String.Empty Then
               If Not FilterCubeCommand = "" Then
                FilterCubeCommand += "|" + DirectCast(under.ServerObject, RangeMember).WithMemberExpression + "|"
               Else
                FilterCubeCommand = DirectCast(under.ServerObject, RangeMember).WithMemberExpression + "|"
               End If
              End If
              If DirectCast(under.ServerObject, RangeMember).CPParallelPeriods.Count > 0 Then
               If Not FilterCubeCommand = "" Then
                FilterCubeCommand += "|" + DirectCast(under.ServerObject, RangeMember).PPWithMemberExpression1 + "|"
               Else
                FilterCubeCommand = DirectCast(under.ServerObject, RangeMember).PPWithMemberExpression1 + "|"
               End If
              End If
             End If

            Case under.ServerObject.[GetType]() Is GetType(TimeMember)
             'Treat time member
             If ServerType2005AndUp Then
              ' TimeMember follows the same server gating, adding its PTD expression first and
              ' then its WITH member expression.
              If DirectCast(under.ServerObject, TimeMember).DefaultAction = CPParallelPeriod.CPOption.AddParallelPeriod Then
               If Not DirectCast(under.ServerObject, TimeMember).PTDWithMemberExpression = String.Empty Then
                If Not FilterCubeCommand = "" Then
                 FilterCubeCommand += "|" + DirectCast(under.ServerObject, TimeMember).PTDWithMemberExpression + "|"
                Else
                 FilterCubeCommand = DirectCast(under.ServerObject, TimeMember).PTDWithMemberExpression + "|"
                End If
               End If
               If Not CType(under.ServerObject, TimeMember).WithMemberExpression = String.Empty Then
                If Not FilterCubeCommand = "" Then
                 FilterCubeCommand += "|" + CType(under.ServerObject, TimeMember).WithMemberExpression + "|"
                Else
                 FilterCubeCommand = CType(under.ServerObject, TimeMember).WithMemberExpression + "|"
                End If
               End If
              End If
             Else
              If Not DirectCast(under.ServerObject, TimeMember).PTDWithMemberExpression = String.Empty Then
               If Not FilterCubeCommand = "" Then
                FilterCubeCommand += "|" + DirectCast(under.ServerObject, TimeMember).PTDWithMemberExpression + "|"
               Else
                FilterCubeCommand = DirectCast(under.ServerObject, TimeMember).PTDWithMemberExpression + "|"
               End If
              End If
              If Not CType(under.ServerObject, TimeMember).WithMemberExpression = String.Empty Then
               If Not FilterCubeCommand = "" Then
                FilterCubeCommand += "|" + CType(under.ServerObject, TimeMember).WithMemberExpression + "|"
               Else
                FilterCubeCommand = CType(under.ServerObject, TimeMember).WithMemberExpression + "|"
               End If
              End If
             End If

            ' CPMember, LocalCalculatedSet, LocalCalculatedMember and NamedSet add their
            ' expressions whatever the server type, each only when it is not empty.
            Case under.ServerObject.[GetType]() Is GetType(CPMember)
             'Treat members
             If Not DirectCast(under.ServerObject, CPMember).WithMemberExpression = String.Empty Then
              If Not FilterCubeCommand = "" Then
               FilterCubeCommand += "|" + DirectCast(under.ServerObject, CPMember).WithMemberExpression + "|"
              Else
               FilterCubeCommand = DirectCast(under.ServerObject, CPMember).WithMemberExpression + "|"
              End If
             End If

            Case under.ServerObject.[GetType]() Is GetType(LocalCalculatedSet)
             'Treat local set or local member
             If Not CType(under.ServerObject, LocalCalculatedSet).WithFilterExpression = String.Empty Then
              If Not FilterCubeCommand = "" Then
               FilterCubeCommand += "|" + CType(under.ServerObject, LocalCalculatedSet).WithFilterExpression + "|"
              Else
               FilterCubeCommand = CType(under.ServerObject, LocalCalculatedSet).WithFilterExpression + "|"
              End If
             End If

            Case under.ServerObject.[GetType]() Is GetType(LocalCalculatedMember)
             If Not CType(under.ServerObject, LocalCalculatedMember).WithMemberExpression = String.Empty Then
              If Not FilterCubeCommand = "" Then
               FilterCubeCommand += "|" + CType(under.ServerObject, LocalCalculatedMember).WithMemberExpression + "|"
              Else
               FilterCubeCommand = CType(under.ServerObject, LocalCalculatedMember).WithMemberExpression + "|"
              End If
             End If

            ' Global resolves the NamedSet type from the root namespace, selecting the one in the
            ' Server namespace explicitly.
            Case under.ServerObject.[GetType]() Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
             If Not CType(under.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).WithSetExpression = String.Empty Then
              If Not FilterCubeCommand = "" Then
               FilterCubeCommand += "|" + CType(under.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).WithSetExpression + "|"
              Else
               FilterCubeCommand = CType(under.ServerObject, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).WithSetExpression + "|"
              End If
             End If
           End Select

          End If
         Next
        Else
         ' With UseFilter off, the inner clause later becomes a subcube FROM, and no filter WITH
         ' expressions are gathered.
         Filter = FilterDataSource.InnerClause
        End If
       Else
        If Not FilterDataSource.UseFilter Then
         Filter = FilterDataSource.InnerClause
        End If
       End If

       ' Sets are appended after members and members after the axis WITH clause, giving the order
       ' axis clause, members, sets, then filter expressions and hidden members.
       If Not WithSetMdx.Equals(String.Empty) Then
        If Not WithMemberMdx.Equals(String.Empty) Then
         WithMemberMdx += "|"
        End If
        WithMemberMdx += WithSetMdx + "|"
       End If

       If Not WithMemberMdx.Equals(String.Empty) Then
        If Not WithMdx.Equals(String.Empty) Then
         WithMdx += "|"
        End If
        WithMdx += WithMemberMdx + "|"
       End If

       ' FinalWithClause stays empty when the axes, filters and hidden members contribute nothing.
       Dim FinalWithClause As String = ""

       'Cluase with which  contain set of statement (column and rows)
       If Not WithMdx.Equals(String.Empty) Then
        If Not FilterCubeCommand = "" Then
         FinalWithClause = WithMdx + "|" + FilterCubeCommand + "|"
        Else
         FinalWithClause = WithMdx + "|"
        End If
       Else
        If Not FilterCubeCommand = "" Then
         FinalWithClause = FilterCubeCommand + "|"
        End If
       End If
       'Add the with clauses splitted over different designers
       Dim HiddenClause As String = ""
       ' Hidden WITH members are taken from the _With sets in the order columns, rows, filters,
       ' measures.
       HiddenClause += WithFromHidenWithMembers(ParserColumns_cloned_With)
       HiddenClause += WithFromHidenWithMembers(ParserRows_cloned_With)
       HiddenClause += WithFromHidenWithMembers(ParserFilters_cloned_With)
       HiddenClause += WithFromHidenWithMembers(ParserMeasures_cloned_With)

       If Not HiddenClause = "" Then
        If Not String.IsNullOrEmpty(FinalWithClause) Then
         FinalWithClause += "|" & HiddenClause
        Else
         FinalWithClause = HiddenClause
        End If
       End If


       ' OptimizeMdxCommand and GetWithMdx run only on a non-empty clause, so an empty WITH adds
       ' nothing to the command.
       If Not FinalWithClause = "" Then
        FinalWithClause = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(FinalWithClause)
        FinalWithClause = GetWithMdx(FinalWithClause)
       End If


       If Not FinalWithClause = "" Then
        ' The WITH text is placed in front of the accumulated SELECT text.
        MdxCommand = FinalWithClause + "|" + MdxCommand
       End If

       ' Example: an inner clause "X" becomes "FROM |(|X|)" after the SELECT; otherwise the
       ' designer's FromClause for the selected cube is appended, followed by the WHERE text when
       ' there is one.
       If Not Filter = "" Then
        Filter = "FROM |(|" + Filter + "|)"
        MdxCommand += "|" + Filter
       Else

        MdxCommand += "|" + ParserDefiner.FromClause(SelectedCube.Name)
        If Not FilterMdx = "" Then
         MdxCommand += "|" + FilterMdx

        End If
       End If
       ' The assembled command as a whole goes through OptimizeMdxCommand once more.
       MdxCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(MdxCommand)

      End If
     End If
    Catch ex As Exception
     ' After this message, MdxCommand keeps whatever was built before the exception, and the
     ' second stage still runs with it.
     MessageBox.Show("NECJ - 1" & Chr(13) & Chr(10) & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

    End Try


    Try
     If Not mvarQueryDesigner Is Nothing Then
      ' Cell properties are applied before the command is stored on the designer and editor, so
      ' table operations see the same text.
      MdxCommand = Prepare_CELL_PROPERTIES(MdxCommand)
      mvarQueryDesigner.MdxCommand = MdxCommand
      QueryEditorSource.MdxCommand = MdxCommand
     End If

     ' The table operations list is unpacked from the designer's packed form on every pass.
     mvarQueryDesigner.TableOperationsList = CubePlayerResultsTableSource.TableOperationsList_UnPack(mvarQueryDesigner.TableOperationsListPacked)

     ' The table-operations path needs a results table source, a non-empty command and at least
     ' one operation; otherwise only the style and table operations are updated.
     If Not CubePlayerResultsTableSource Is Nothing AndAlso Not MdxCommand = "" AndAlso mvarQueryDesigner.TableOperationsList.Count > 0 Then
      Dim BuildError As String = ""

      'Show the results of calculation
      If Not CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
       Dim OlapComment As String = ""
       QueryTableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
       Dim TableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(SelectedCube, MdxCommand, QueryHierarchies, FullGoupBy, False)

       TableResult.DisplayMode = mvarQueryDesigner.QueryDisplayMode

       TableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
       'Clear the query measures
       TableResult.QueryMeasures.Clear()
       FillQueryMeasures(TableResult, Measures, Measures_, MdxCommand)
       BuildError = CubePlayerResultsTableSource.AdditionalRowsAndColumnsCalculation(Me, Nothing, TableResult, MdxCommand)
       mvarQueryDesigner.TableOperationsBaseMDX = MdxCommand
      Else
       Dim TableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(SelectedCube, MdxCommand, QueryHierarchies, FullGoupBy, False)
       TableResult.DisplayMode = mvarQueryDesigner.QueryDisplayMode

       TableResult.TableOperationsList = mvarQueryDesigner.TableOperationsList
       'Clear the query measures
       TableResult.QueryMeasures.Clear()
       FillQueryMeasures(TableResult, Measures, Measures_, MdxCommand)
       BuildError = CubePlayerResultsTableSource.AdditionalRowsAndColumnsCalculation(Me, Nothing, TableResult, MdxCommand)
       mvarQueryDesigner.TableOperationsBaseMDX = MdxCommand
      End If
      If Not CubePlayerResultsTableSource Is Nothing Then
       CubePlayerResultsTableSource.SetTableOperationsFromDesigner(mvarQueryDesigner.TableOperationsList, MdxCommand)
      End If

      ' A non-empty BuildError replaces MdxCommand, so the designer and editor show the error text
      ' instead of the query.
      If Not String.IsNullOrEmpty(BuildError) Then
       MdxCommand = BuildError
      End If
      mvarQueryDesigner.MdxCommand = MdxCommand

     Else
      ' The list is stored on the table style under "TableOperationsList", and
      ' SetTableOperationsFromDesigner receives the command only when the list is non-empty,
      ' otherwise an empty string.
      If Not CubePlayerResultsTableSource.IQueryTableStyle Is Nothing Then
       CubePlayerResultsTableSource.IQueryTableStyle.SetValue("TableOperationsList", mvarQueryDesigner.TableOperationsList)
       If mvarQueryDesigner.TableOperationsList.Count > 0 Then
        CubePlayerResultsTableSource.SetTableOperationsFromDesigner(mvarQueryDesigner.TableOperationsList, MdxCommand)
       Else
        CubePlayerResultsTableSource.SetTableOperationsFromDesigner(mvarQueryDesigner.TableOperationsList, "")
       End If
      End If
     End If


     ' Only the editor gets the formatted text; the designer keeps the unformatted command stored
     ' above.
     MdxCommand = FormatMdxSyntax(MdxCommand)
     QueryEditorSource.MdxCommand = MdxCommand

     ' Auto-execution runs the query only when no query is busy; otherwise the menus are adjusted
     ' instead.
     If IsAutoExecution() AndAlso Not CubePlayerResultsTableSource.IsQuery2000Busy Then CubePlayerResultsTableSource.ExecuteQuery(mvarQueryDesigner) Else OnGeneralPropertyChanged(GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)
     ' Changes are recorded only when RecordChanges is set, after the command has been stored and
     ' possibly executed.
     If RecordChanges Then OnRecordChanges()
    Catch ex As Exception
     MessageBox.Show("NECJ - 2 " & Chr(13) & Chr(10) & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    'Post calculation processing
    Try
     ' The measure caption step has its own Try, so a failure here leaves the command already
     ' stored or executed.
     PostaviCaptionZaMjere()
    Catch ex As Exception
     MessageBox.Show("NECJ - 3 - Caption Mjere" & Chr(13) & Chr(10) & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
   End If

  End Sub


 End Class

End Namespace
#End Region
