' Helpers for a C1FlexGrid that shows an ADOMD query result, plus IComparer classes that sort its
' rows by one column. The helpers clear the grid, autosize it, or read the ADOMD Member objects
' stored as user data in the fixed header rows and columns so a drill-down can see which axis
' members frame a cell. Each comparer receives Row objects and uses Row.Index to read the user
' data in its stored column, which may be a QueryTableCell, an AdomdClient.Cell or a plain Double.
' Every comparer breaks ties with the difference of the two row indexes, so equal rows keep their
' current order.
Option Strict On

Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Public Class GridHelperClass

    ''' <summary>
    ''' Resets the grid to zero rows and columns and drops its data and styles, so it can be filled
    ''' again from scratch.
    ''' </summary>
    Public Shared Sub ClearGrid(ByVal GridControl As C1.Win.C1FlexGrid.C1FlexGrid)

        Try
            ' prevents flickering and increases performance
            GridControl.BeginUpdate()
            ' sets the count of rows and cols to 0
            GridControl.Rows.Count = 0
            ' Fixed counts are reset too, so the next fill starts without leftover header rows or
            ' columns.
            GridControl.Rows.Fixed = 0
            GridControl.Cols.Count = 0
            GridControl.Cols.Fixed = 0
            ' clears Row, Col, Items, ... styles and data 
            GridControl.Clear()
            ' re-enables drawing
            GridControl.EndUpdate()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Removes the grid's style collection only; rows, columns and data are left alone. Any
    ''' exception is swallowed.
    ''' </summary>
    Public Shared Sub ClearGridStyles(ByVal GridControl As C1.Win.C1FlexGrid.C1FlexGrid)

        Try
            GridControl.Styles.Clear()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Collects the header members around cell (MyRow, MyColumn): first the fixed rows of MyColumn,
    ''' which carry column-axis members, then the fixed columns of MyRow, which carry row-axis
    ''' members. Non-measure members go into the returned collection; measure members go into
    ''' MyMeasureElements, which is created on first use and handed back through ByRef. With 2 fixed
    ''' rows, 1 fixed column and cell (5,3), it reads (0,3), (1,3) and (5,0), in that order.
    ''' </summary>
    Public Shared Function GetFastDrillDownElements(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, Optional ByRef MyMeasureElements As QueryAdomdCellMembers = Nothing) As QueryAdomdCellMembers
        ' Is designed to get Just Axis Elements, For the QueryContext and Members present on the GridControl which represent its QueryTableResult,
        ' Including Fixed... Element, Not The Measures...
        ' Returns QueryAdomdCellMembers as a Collection.

        Dim result As New QueryAdomdCellMembers
        Try

            With MyGridControl

                Dim C, R As Integer

                Dim MyMemberp As Member
                ' With no fixed rows this part adds nothing, and the result holds row-axis members
                ' only.
                If .Rows.Fixed > 0 Then
                    For R = 0 To .Rows.Fixed - 1
                        ' GetType Is demands exactly Member, so a subclass instance or any other
                        ' user data in a header cell is skipped.
                        If Not .GetUserData(R, MyColumn) Is Nothing AndAlso .GetUserData(R, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                            MyMemberp = DirectCast(.GetUserData(R, MyColumn), Member)
                            ' Measures sit on their own level; this exact level name sorts measure
                            ' members away from axis members.
                            If MyMemberp.LevelName <> "[Measures].[MeasuresLevel]" Then
                                result.Add(MyMemberp)
                            Else
                                ' A caller that passes no collection still gets one back through
                                ' ByRef if a measure member is found.
                                If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryAdomdCellMembers
                                MyMeasureElements.Add(MyMemberp)
                            End If
                        End If
                    Next
                End If

                If .Cols.Fixed > 0 Then
                    For C = 0 To .Cols.Fixed - 1
                        ' Same test for the fixed columns of the requested row, which hold the
                        ' row-axis members.
                        If Not .GetUserData(MyRow, C) Is Nothing AndAlso .GetUserData(MyRow, C).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                            MyMemberp = DirectCast(.GetUserData(MyRow, C), Member)
                            If MyMemberp.LevelName <> "[Measures].[MeasuresLevel]" Then
                                result.Add(MyMemberp)
                            Else
                                If MyMeasureElements Is Nothing Then MyMeasureElements = New QueryAdomdCellMembers
                                MyMeasureElements.Add(MyMemberp)
                            End If
                        End If
                    Next
                End If

            End With

        Catch ex As Exception

        End Try

        ' If an exception occurs partway through, the members gathered before it are still
        ' returned.
        Return result

    End Function

    ''' <summary>
    ''' Like GetFastDrillDownElements but reads only the fixed rows of MyColumn; measure members are
    ''' dropped instead of collected.
    ''' </summary>
    Public Shared Function GetFastDrillDownColumnElements(ByRef MyGridControl As C1FlexGrid, ByVal MyColumn As Integer) As QueryAdomdCellMembers
        ' Is designed to get Just Column Axis Elements, For the QueryContext and Members present on the GridControl which represent its QueryTableResult,
        ' Including Fixed... Element, Not The Measures...
        ' Returns QueryAdomdCellMembers as a Collection.

        Dim result As New QueryAdomdCellMembers
        Try

            With MyGridControl

                Dim R As Integer

                Dim MyMemberp As Member
                If .Rows.Fixed > 0 Then
                    For R = 0 To .Rows.Fixed - 1
                        If Not .GetUserData(R, MyColumn) Is Nothing AndAlso .GetUserData(R, MyColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                            MyMemberp = DirectCast(.GetUserData(R, MyColumn), Member)
                            ' Measure members are neither returned nor gathered elsewhere by this
                            ' method.
                            If MyMemberp.LevelName <> "[Measures].[MeasuresLevel]" Then
                                result.Add(MyMemberp)
                            End If
                        End If
                    Next
                End If

            End With

        Catch ex As Exception

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Like GetFastDrillDownElements but reads only the fixed columns of MyRow, returning row-axis
    ''' members and dropping measures.
    ''' </summary>
    Public Shared Function GetFastDrillDownRowElements(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer) As QueryAdomdCellMembers
        ' Is designed to get Just Row Axis Elements, For the QueryContext and Members present on the GridControl which represent its QueryTableResult,
        ' Including Fixed... Element, Not The Measures...
        ' Returns QueryAdomdCellMembers as a Collection.

        Dim result As New QueryAdomdCellMembers
        Try

            With MyGridControl

                Dim C As Integer
                Dim MyMemberp As Member
                ' With no fixed columns the result is an empty collection.
                If .Cols.Fixed > 0 Then
                    For C = 0 To .Cols.Fixed - 1
                        If Not .GetUserData(MyRow, C) Is Nothing AndAlso .GetUserData(MyRow, C).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                            MyMemberp = DirectCast(.GetUserData(MyRow, C), Member)
                            If MyMemberp.LevelName <> "[Measures].[MeasuresLevel]" Then
                                result.Add(MyMemberp)
                            End If
                        End If
                    Next
                End If

            End With

        Catch ex As Exception

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Sizes every column and row to its content, but only for grids under 350 in both directions;
    ''' exceptions are not caught here.
    ''' </summary>
    Public Shared Sub AutoSizeRowsAndCols(ByVal g As C1.Win.C1FlexGrid.C1FlexGrid)

        ' Very  Performance Intensive Functionality of changing Cols, AutoSizing... etc...

        With g

            ' Both counts must be below 350: a 349 by 10 grid is sized, a 350 by 10 grid is left
            ' as it is.
            If .Cols.Count < 350 AndAlso .Rows.Count < 350 Then

                .BeginUpdate()
                .AutoSizeCols()                     ' works also for AutoSizeCol(Nr)
                .AutoSizeRows()                     ' works also for AutoSizeRow(Nr)
                .EndUpdate()

            End If

        End With


    End Sub

End Class

End Namespace

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

''' <summary>
''' Numeric sort on QueryTableCell user data, switching to a date comparison when the measure of the
''' x row's cell is a date.
''' </summary>
Public Class ColumnComparer

    Implements IComparer

    ''' <summary>
    ''' Grid whose user data is read; rows are compared in column mvarColumn.
    ''' </summary>
    Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarSortMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum
    Private mvarColumn As Integer
    Private mvarParent As QueryTableResult

    ''' <summary>
    ''' Stores the grid, parent, column and sort mode used by every later Compare call.
    ''' </summary>
    Sub New(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyParent As QueryTableResult, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum)
        Me.mvarGrid = MyGrid
        Me.mvarParent = MyParent
        Me.mvarColumn = MyColumn
        Me.mvarSortMode = MySortMode
    End Sub

    ''' <summary>
    ''' Returns 0 for a pair if either cell is missing or is not exactly a QueryTableCell, so such
    ''' rows count as equal to any row.
    ''' </summary>
    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        ' The sort passes Row objects; only their index is used, to look up the user data.
        Dim rowx As Integer = CType(x, C1.Win.C1FlexGrid.Row).Index
        Dim rowy As Integer = CType(y, C1.Win.C1FlexGrid.Row).Index

        Dim cellx, celly As Double
        cellx = 0
        celly = 0

        If mvarGrid.GetUserData(rowx, mvarColumn) Is Nothing Then Return 0
        If mvarGrid.GetUserData(rowy, mvarColumn) Is Nothing Then Return 0
        ' The exact type test skips subclasses of QueryTableCell as well as other data.
        If Not mvarGrid.GetUserData(rowx, mvarColumn).GetType Is GetType(QueryTableCell) Then Return 0
        If Not mvarGrid.GetUserData(rowy, mvarColumn).GetType Is GetType(QueryTableCell) Then Return 0

        ' Only the x row's measure decides whether the pair is compared as dates.
        If DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), QueryTableCell).QueryMeasure.IsDateTime Then
            Return Me.CompareDateTime(x, y)
        End If

        ' A non-numeric cell keeps the value 0, so it sorts as zero among the numbers.
        If DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), QueryTableCell).IsNumericCell Then cellx = CType(DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), QueryTableCell).ValueOriginal, Double)
        If DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), QueryTableCell).IsNumericCell Then celly = CType(DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), QueryTableCell).ValueOriginal, Double)

        ' Sort modes other than Ascending and Descending fall through to the row-index order.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If cellx > celly Then Return 1
                If cellx < celly Then Return -1
            Case SortModeEnum.Descending
                If cellx < celly Then Return 1
                If cellx > celly Then Return -1
            Case Else
        End Select

        ' Ties keep the current order: with equal values at rows 7 and 3 the result is 4, so row 3
        ' stays first.
        Return rowx - rowy

    End Function

    ''' <summary>
    ''' Date counterpart of Compare, with the same null and type guards and the same tie rule.
    ''' </summary>
    Private Function CompareDateTime(ByVal x As Object, ByVal y As Object) As Integer

        Dim rowx As Integer = CType(x, C1.Win.C1FlexGrid.Row).Index
        Dim rowy As Integer = CType(y, C1.Win.C1FlexGrid.Row).Index

        Dim cellx, celly As Date
        ' A cell whose measure is not a date keeps Date.MinValue and therefore sorts before every
        ' real date.
        cellx = Date.MinValue
        celly = Date.MinValue

        If mvarGrid.GetUserData(rowx, mvarColumn) Is Nothing Then Return 0
        If mvarGrid.GetUserData(rowy, mvarColumn) Is Nothing Then Return 0
        If Not mvarGrid.GetUserData(rowx, mvarColumn).GetType Is GetType(QueryTableCell) Then Return 0
        If Not mvarGrid.GetUserData(rowy, mvarColumn).GetType Is GetType(QueryTableCell) Then Return 0

        ' Each row checks its own measure here, although Compare chose this path from the x row
        ' alone.
        If DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), QueryTableCell).QueryMeasure.IsDateTime Then cellx = CType(DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), QueryTableCell).ValueOriginal, Date)
        If DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), QueryTableCell).QueryMeasure.IsDateTime Then celly = CType(DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), QueryTableCell).ValueOriginal, Date)

        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If cellx > celly Then Return 1
                If cellx < celly Then Return -1
            Case SortModeEnum.Descending
                If cellx < celly Then Return 1
                If cellx > celly Then Return -1
            Case Else
        End Select

        ' Equal dates leave the rows in their current order.
        Return rowx - rowy

    End Function

End Class

''' <summary>
''' Numeric sort for a column whose user data is a raw Double rather than a query cell.
''' </summary>
Public Class ExtraColumnComparer

    Implements IComparer

    Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarSortMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum
    Private mvarColumn As Integer

    ''' <summary>
    ''' Holds only grid, column and sort mode; no query result is needed.
    ''' </summary>
    Sub New(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum)
        Me.mvarGrid = MyGrid
        Me.mvarColumn = MyColumn
        Me.mvarSortMode = MySortMode
    End Sub

    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim rowx As Integer = CType(x, C1.Win.C1FlexGrid.Row).Index
        Dim rowy As Integer = CType(y, C1.Win.C1FlexGrid.Row).Index

        Dim cellx, celly As Double
        cellx = 0
        celly = 0

        ' The boxed value must be exactly a Double. A missing value, or an Integer or Decimal,
        ' counts as 0.
        If TypeOf mvarGrid.GetUserData(rowx, mvarColumn) Is Double Then cellx = CType(mvarGrid.GetUserData(rowx, mvarColumn), Double)
        If TypeOf mvarGrid.GetUserData(rowy, mvarColumn) Is Double Then celly = CType(mvarGrid.GetUserData(rowy, mvarColumn), Double)

        ' With values 2.5 and 2.5, or two missing values, neither branch returns, and the row
        ' order decides.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If cellx > celly Then Return 1
                If cellx < celly Then Return -1
            Case SortModeEnum.Descending
                If cellx < celly Then Return 1
                If cellx > celly Then Return -1
            Case Else
        End Select

        Return rowx - rowy

    End Function

End Class

''' <summary>
''' Text sort on the formatted value of QueryTableCell user data.
''' </summary>
Public Class ColumnStringComparer

    Implements IComparer

    Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarSortMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum
    Private mvarColumn As Integer
    Private mvarParent As QueryTableResult

    Sub New(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyParent As QueryTableResult, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum)
        Me.mvarGrid = MyGrid
        Me.mvarParent = MyParent
        Me.mvarColumn = MyColumn
        Me.mvarSortMode = MySortMode
    End Sub

    ''' <summary>
    ''' Same null and exact-type guards as ColumnComparer, returning 0 for unusable pairs.
    ''' </summary>
    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim rowx As Integer = CType(x, C1.Win.C1FlexGrid.Row).Index
        Dim rowy As Integer = CType(y, C1.Win.C1FlexGrid.Row).Index

        Dim cellx, celly As String
        cellx = ""
        celly = ""

        If mvarGrid.GetUserData(rowx, mvarColumn) Is Nothing Then Return 0
        If mvarGrid.GetUserData(rowy, mvarColumn) Is Nothing Then Return 0
        If Not mvarGrid.GetUserData(rowx, mvarColumn).GetType Is GetType(QueryTableCell) Then Return 0
        If Not mvarGrid.GetUserData(rowy, mvarColumn).GetType Is GetType(QueryTableCell) Then Return 0

        ' Numeric cells keep the empty string, so in ascending order they come before non-empty
        ' text.
        If Not DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), QueryTableCell).IsNumericCell Then cellx = DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), QueryTableCell).FormattedValueOriginal
        If Not DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), QueryTableCell).IsNumericCell Then celly = DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), QueryTableCell).FormattedValueOriginal

        ' String.Compare is culture-sensitive and case-sensitive; equal strings return 0 here, so
        ' the row-index tie rule is reached only for other sort modes.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                Return String.Compare(cellx, celly)
            Case SortModeEnum.Descending
                Return String.Compare(celly, cellx)
            Case Else
        End Select

        ' Reached only when the sort mode is neither Ascending nor Descending.
        Return rowx - rowy

    End Function

End Class

''' <summary>
''' Text sort on AdomdClient.Cell user data, using a measure given at construction to decide whether
''' the column is text.
''' </summary>
Public Class ColumnStringComparerFast

    Implements IComparer

    Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarSortMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum
    Private mvarColumn As Integer
    Private mvarParent As QueryTableResult

    ''' <summary>
    ''' The measure whose IsNumeric flag controls every comparison this instance makes.
    ''' </summary>
    Public ReadOnly Property QueryMeasure() As QueryMeasure
        Get
            Return Me.mvarQueryMeasure
        End Get
    End Property
    Private mvarQueryMeasure As QueryMeasure

    ''' <summary>
    ''' The measure is fixed per comparer, so it applies to all rows of the sorted column.
    ''' </summary>
    Sub New(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyParent As QueryTableResult, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum, ByRef MyQueryMeasure As QueryMeasure)
        Me.mvarGrid = MyGrid
        Me.mvarParent = MyParent
        Me.mvarColumn = MyColumn
        Me.mvarSortMode = MySortMode
        Me.mvarQueryMeasure = MyQueryMeasure
    End Sub

    ''' <summary>
    ''' Compares the cells' FormattedValue strings; a numeric measure or a missing formatted value
    ''' yields 0.
    ''' </summary>
    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim rowx As Integer = CType(x, C1.Win.C1FlexGrid.Row).Index
        Dim rowy As Integer = CType(y, C1.Win.C1FlexGrid.Row).Index

        Dim cellx, celly As Microsoft.AnalysisServices.AdomdClient.Cell
        cellx = Nothing
        celly = Nothing

        If mvarGrid.GetUserData(rowx, mvarColumn) Is Nothing Then Return 0
        If mvarGrid.GetUserData(rowy, mvarColumn) Is Nothing Then Return 0
        ' The exact type test requires an AdomdClient.Cell stored directly as user data, not a
        ' QueryTableCell.
        If Not mvarGrid.GetUserData(rowx, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then Return 0
        If Not mvarGrid.GetUserData(rowy, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then Return 0

        ' For a numeric measure both cells stay Nothing, and the checks below return 0 for every
        ' pair.
        If Not Me.QueryMeasure.IsNumeric Then cellx = DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell)
        If Not Me.QueryMeasure.IsNumeric Then celly = DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell)
        If cellx Is Nothing Then Return 0
        If celly Is Nothing Then Return 0
        ' A cell with no formatted text counts as equal to any other row.
        If cellx.FormattedValue Is Nothing Then Return 0
        If celly.FormattedValue Is Nothing Then Return 0

        ' As in ColumnStringComparer, equal strings return 0 rather than falling back to the row
        ' order.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                Return String.Compare(cellx.FormattedValue, celly.FormattedValue)
            Case SortModeEnum.Descending
                Return String.Compare(celly.FormattedValue, cellx.FormattedValue)
            Case Else
        End Select

        Return rowx - rowy

    End Function

End Class

''' <summary>
''' Numeric sort on AdomdClient.Cell user data, with the measure given at construction deciding
''' whether values are read.
''' </summary>
Public Class ColumnComparerFast

    Implements IComparer

    Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarSortMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum
    Private mvarColumn As Integer
    Private mvarParent As QueryTableResult

    ''' <summary>
    ''' Measure whose IsNumeric flag decides whether cell values are read at all.
    ''' </summary>
    Public ReadOnly Property QueryMeasure() As QueryMeasure
        Get
            Return Me.mvarQueryMeasure
        End Get
    End Property
    Private mvarQueryMeasure As QueryMeasure

    Sub New(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyParent As QueryTableResult, ByVal MyColumn As Integer, ByVal MySortMode As SortModeEnum, ByRef MyQueryMeasure As QueryMeasure)
        Me.mvarGrid = MyGrid
        Me.mvarParent = MyParent
        Me.mvarColumn = MyColumn
        Me.mvarSortMode = MySortMode
        Me.mvarQueryMeasure = MyQueryMeasure
    End Sub

    ''' <summary>
    ''' Same null and exact-type guards as ColumnStringComparerFast; returns 0 when either cell is
    ''' unusable.
    ''' </summary>
    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim rowx As Integer = CType(x, C1.Win.C1FlexGrid.Row).Index
        Dim rowy As Integer = CType(y, C1.Win.C1FlexGrid.Row).Index

        Dim cellx, celly As Double
        cellx = 0
        celly = 0

        If mvarGrid.GetUserData(rowx, mvarColumn) Is Nothing Then Return 0
        If mvarGrid.GetUserData(rowy, mvarColumn) Is Nothing Then Return 0
        If Not mvarGrid.GetUserData(rowx, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then Return 0
        If Not mvarGrid.GetUserData(rowy, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then Return 0

        ' For a non-numeric measure both values stay 0, so every pair falls through to the row
        ' order.
        If Me.QueryMeasure.IsNumeric Then
            ' A cell with a null Value keeps 0; any other value is converted to Double, so a value
            ' of 12 and a missing value at rows 4 and 9 compare as 12 against 0.
            If Not DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value Is Nothing Then cellx = CType(DirectCast(mvarGrid.GetUserData(rowx, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Double)
        End If
        If Me.QueryMeasure.IsNumeric Then
            If Not DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value Is Nothing Then celly = CType(DirectCast(mvarGrid.GetUserData(rowy, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value, Double)
        End If

        ' Ascending returns 1 when the x row's value is larger; Descending flips the signs.
        Select Case mvarSortMode
            Case SortModeEnum.Ascending
                If cellx > celly Then Return 1
                If cellx < celly Then Return -1
            Case SortModeEnum.Descending
                If cellx < celly Then Return 1
                If cellx > celly Then Return -1
            Case Else
        End Select

        ' Equal values, including two nulls, keep the rows' current order.
        Return rowx - rowy

    End Function

End Class

End Namespace
