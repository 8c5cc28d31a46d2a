' Declares what a table view of a query result must offer: the grid controls, the table style, the
' concrete result and its ITableResult form, and commands for the table results menu and for row
' and column functions. It also declares string-returning helpers that take MDX text and the
' result, along with a get and set pair for the table operations MDX. Most grid and parser
' arguments are passed ByRef, so an implementation can replace the references callers hold.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' A table view of a query result: its grid, table style and result, and the table menu commands.
    ''' </summary>
    Public Interface IQueryGridSyle
        ReadOnly Property MessageEmptyCellset() As String
        Sub PrepareMeasureStyles()
        ''' <summary>
        ''' Row and column commands each come as two overloads, one of which also takes a Heirarchy.
        ''' </summary>
        Overloads Sub OnExecuteRowFunction(ByRef MyParserFunction As ParserFunction)
        Overloads Sub OnExecuteColumnFunction(ByRef MyParserFunction As ParserFunction)
        Overloads Sub OnExecuteRowFunction(ByRef MyParserFunction As ParserFunction, ByRef MyHierarchy As Heirarchy)
        Overloads Sub OnExecuteColumnFunction(ByRef MyParserFunction As ParserFunction, ByRef MyHierarchy As Heirarchy)
        ''' <summary>
        ''' IsItTableStyle is False when omitted. ByRef lets the call replace the caller's
        ''' QueryTableSetting.
        ''' </summary>
        Sub SetTableStyle(ByRef MyTableStyle As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting, Optional ByVal IsItTableStyle As Boolean = False)
        ''' <summary>
        ''' Each menu handler has the event-handler signature, so it can be wired straight to a menu
        ''' item's Click event.
        ''' </summary>
        Sub OnMenuTableResultsDisplayQueryResults(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplaySumsRight(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplaySumsBottom(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplaySumsBoth(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplayPercentSet(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplayPercentSeries(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplayMaxMin(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplayDissipationInSet(ByVal sender As Object, ByVal e As System.EventArgs)
        Sub OnMenuTableResultsDisplayDifference(ByVal sender As Object, ByVal e As System.EventArgs)
        ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        ReadOnly Property IQueryTableStyle() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle
        Property QueryTableResult() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        ''' <summary>
        ''' Typed as the interface rather than QueryTableResult, so any ITableResult implementation
        ''' fits here.
        ''' </summary>
        Property TableResult() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult
        Function AdditionalRowsAndColumnsCalculation(ByVal sender As Object, ByVal e As System.EventArgs, ByVal qtr As QueryTableResult, ByVal newMDX As String) As String
        ''' <summary>
        ''' With only qtr and mdx passed, neesRowMdx is False, the other three flags are True, and
        ''' the sets are named "_ColSet0" for rows and "_ColSet1" for columns.
        ''' </summary>
        Function OnAverageAll_Only(ByVal qtr As QueryTableResult, ByVal mdx As String, Optional ByVal neesRowMdx As Boolean = False, Optional ByVal needRowsMdx As Boolean = True, Optional ByVal needRowSet As Boolean = True, Optional ByVal needColumnSet As Boolean = True, Optional ByVal rowSetName As String = "_ColSet0", Optional ByVal columnSetName As String = "_ColSet1") As String
        Function GetColumnTuples() As Dictionary(Of Integer, String)
        ''' <summary>
        ''' The list is passed ByRef, so the implementation may fill it or replace it outright.
        ''' </summary>
        Sub MiniGraph_DataLoad(ByRef renderersToFill As System.Collections.Generic.IList(Of Global.GarroTix.MiniGraph.IGraphRenderer))
        ''' <summary>
        ''' Gets the grid ByRef plus a row and column index. Button and click details come only from
        ''' e.
        ''' </summary>
        Sub OnFastMouseUp(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As System.Windows.Forms.MouseEventArgs)
        ReadOnly Property GridQueryResults() As C1.Win.C1FlexGrid.C1FlexGrid
        Function TableOperationsMDX_Set(ByVal newMDX As String) As Boolean
        Function TableOperationsMDX_Get() As String
        ''' <summary>
        ''' Returns a single String built from a list of strings. The list is ByRef, so the caller's
        ''' reference may change.
        ''' </summary>
        Function TableOperationsList_Pack(ByRef tableListOperations As System.Collections.Generic.List(Of String)) As String
    End Interface
End Namespace
