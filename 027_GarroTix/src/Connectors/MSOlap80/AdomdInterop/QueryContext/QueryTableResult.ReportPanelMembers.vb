' Copies the grid's current layout into a QueryStaticReportPanel so the report can be rebuilt from
' it: header members, data cells, exception styles, measure styles, KPIs and filters. In the
' SingleFlat and SingleTree display modes, positions come from ADOMD Member and Cell objects
' stored as user data on the grid's cells. In Table mode they come instead from the column and row
' parser hierarchies and the two-dimensional data array. The correction properties count the extra
' leading grid columns and rows (user groups, row numbers, column numbers, table mode), and the
' header and data methods subtract these from grid indices before handing positions to the panel.
' Helpers also resolve a measure's minimum/maximum exception style and can replace one grid row's
' values with their descending ranks.
Imports System.Collections.Generic, C1.Win.C1FlexGrid, C1.Win.C1Chart3D, C1.Win.C1Chart, System.Drawing.Drawing2D
Imports System.Runtime.InteropServices.Marshal, System.IO, System.Reflection, Microsoft.AnalysisServices.AdomdClient
Imports System.Math, GarroTix.Connectors.MSOlap80.AdomdInterop.Server, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult
#Region "Global Definitions Section"
#End Region

#Region "Exception And KPIs Section"
        ''' <summary>
        ''' For each measure with an exception defined, sends the panel the BuildString text of its
        ''' "&lt;caption&gt;_MAXIMUM" and "&lt;caption&gt;_MINIMUM" grid styles. A null or empty
        ''' measure collection returns at once, so nothing is added.
        ''' </summary>
        Public Overridable Sub AddExceptionMembers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyPanel As Solutions.QueryStaticReportPanel)

            If Me.QueryMeasures Is Nothing Then Exit Sub
            If Me.QueryMeasures.Count <= 0 Then Exit Sub
            For i As Integer = 0 To Me.QueryMeasures.Count - 1
                If Me.QueryMeasures.Item(i).IsExceptionDefined Then
                    ' Both named styles must exist; a measure missing either one is skipped
                    ' entirely rather than sent with a partial definition.
                    If Not MyGridControl.Styles(Me.QueryMeasures.Item(i).MeasureCaption & "_MAXIMUM") Is Nothing AndAlso _
                        Not MyGridControl.Styles(Me.QueryMeasures.Item(i).MeasureCaption & "_MINIMUM") Is Nothing Then
                        MyPanel.AddExceptionMember(Me.QueryMeasures.Item(i), _
                                                 MyGridControl.Styles(Me.QueryMeasures.Item(i).MeasureCaption & "_MAXIMUM").BuildString, _
                                                       MyGridControl.Styles(Me.QueryMeasures.Item(i).MeasureCaption & "_MINIMUM").BuildString, False, False, "")
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Base style that GetMeasureStyle falls back to and copies font and border from.
        ''' </summary>
        Public Function GetDataStyle(ByRef grid As C1FlexGrid) As C1.Win.C1FlexGrid.CellStyle

            Return grid.Styles("DataStyle")

        End Function

        ''' <summary>
        ''' Picks the exception style only when the value lies strictly outside the measure's
        ''' bounds; values equal to a bound count as in range. With minimum 10 and maximum 100, a
        ''' value of 100 gets the data style and 101 gets the maximum style.
        ''' </summary>
        Public Function GetMeasureStyle(ByRef grid As C1FlexGrid, measure As QueryMeasure, value As Double) As C1.Win.C1FlexGrid.CellStyle

            ' Set default data style.
            Dim dataStyle As CellStyle = GetDataStyle(grid)

            ' Handle min or max exceptions.
            Dim exceptionType As QueryException.ExceptionStyleType
            ' The minimum test runs first, so if MinimumValue exceeds MaximumValue (for example 50
            ' and 20), the value 10 fails both tests but takes the Minimum style.
            If value < measure.MinimumValue Then
                exceptionType = QueryException.ExceptionStyleType.Minimum
            ElseIf value > measure.MaximumValue Then
                exceptionType = QueryException.ExceptionStyleType.Maximum
            Else
                Return dataStyle
            End If

            ' The name is built from the caption and the enum member name. For example, caption
            ' Sales above its maximum looks up "Sales_MAXIMUM".
            Dim styleName As String = String.Format("{0}_{1}", measure.MeasureCaption, exceptionType.ToString())
            Dim AddAdom As CellStyle = grid.Styles(styleName)
            ' A measure with no matching named style in the grid falls back to plain data
            ' formatting.
            If AddAdom Is Nothing Then Return dataStyle
            ' Font and all border settings are taken from the data style, so exception cells match
            ' ordinary data cells in those respects.
            AddAdom.Font = dataStyle.Font
            AddAdom.Border.Style = dataStyle.Border.Style
            AddAdom.Border.Direction = dataStyle.Border.Direction
            AddAdom.Border.Width = dataStyle.Border.Width
            AddAdom.Border.Color = dataStyle.Border.Color
            Return AddAdom

        End Function

#End Region

#Region "Properties And Methods Sections"
        Public Property DataRowsInserted() As Integer Implements ITableResult.DataRowsInserted
            Get
                DataRowsInserted = mvarDataRowsInserted
            End Get
            Set(ByVal Value As Integer)
                mvarDataRowsInserted = Value
            End Set
        End Property

        Public Property DataColsInserted() As Integer Implements ITableResult.DataColsInserted
            Get
                DataColsInserted = mvarDataColsInserted
            End Get
            Set(ByVal Value As Integer)
                mvarDataColsInserted = Value
            End Set
        End Property

        ''' <summary>
        ''' Adds one for each kind of extra leading grid column: user groups, row numbers, column
        ''' numbers and table mode. For example, row numbers plus table mode give 2, which is
        ''' subtracted from grid column indices before they reach the panel.
        ''' </summary>
        Public ReadOnly Property GridColumnNumberCorrection() As Integer Implements ITableResult.GridColumnNumberCorrection
            Get
                Dim iReturnNumber As Integer = 0
                If DoIHaveUserGroups Then iReturnNumber += 1
                If DoIHaveRowNumbers Then iReturnNumber += 1
                If DoIHaveColNumbers Then iReturnNumber += 1
                If DisplayMode = DisplayModeEnum.Table Then iReturnNumber += 1
                Return iReturnNumber
            End Get
        End Property

        ''' <summary>
        ''' Only the column-number option adds a leading row, so this is either 0 or 1.
        ''' </summary>
        Public ReadOnly Property GridRowNumberCorrection() As Integer Implements ITableResult.GridRowNumberCorrection
            Get
                Dim iReturnNumber As Integer = 0
                If DoIHaveColNumbers Then iReturnNumber += 1
                Return iReturnNumber
            End Get
        End Property

        ''' <summary>
        ''' Same count as GridColumnNumberCorrection except that user groups are not counted.
        ''' </summary>
        Public ReadOnly Property GridFixedColumnNumberCorrection() As Integer Implements ITableResult.GridFixedColumnNumberCorrection
            Get
                Dim iReturnNumber As Integer = 0
                If DoIHaveRowNumbers Then iReturnNumber += 1
                If DoIHaveColNumbers Then iReturnNumber += 1
                If DisplayMode = DisplayModeEnum.Table Then iReturnNumber += 1
                Return iReturnNumber
            End Get
        End Property

        ''' <summary>
        ''' Column correction minus the user-group column. With user groups and row numbers on, this
        ''' gives 2 - 1 = 1, the same value as GridFixedColumnNumberCorrection.
        ''' </summary>
        Private ReadOnly Property GridColumnSumsNumberCorrection() As Integer
            Get
                Dim iReturnNumber As Integer = GridColumnNumberCorrection
                If DoIHaveUserGroups Then iReturnNumber -= 1
                Return iReturnNumber
            End Get
        End Property

        Private ReadOnly Property GridRowSumsNumberCorrection() As Integer
            Get
                Return GridRowNumberCorrection
            End Get
        End Property

#End Region

#Region "Template Section"
        ''' <summary>
        ''' Registers header members and hierarchies with the panel, then the default measure, last
        ''' measure, KPIs, measure styles and user-defined filters. In GridResultsModeEnum.GridTable
        ''' the first grid column holds the user group, so every column scan is shifted right by
        ''' one.
        ''' </summary>
        Public Overridable Sub AddTableHeaderMembers(ByRef MyGridControl As C1FlexGrid, ByRef MyPanel As Solutions.QueryStaticReportPanel) Implements ITableResult.AddTableHeaderMembers
            Dim iGridColumnNumberCorrection As Integer = GridColumnNumberCorrection
            Dim iGridRowNumberCorrection As Integer = GridRowNumberCorrection
            Dim iUserGroup As Integer = 0

            If ResultsMode = GridResultsModeEnum.GridTable Then iUserGroup = 1
            ' Single modes read header members back from the grid cells. Table mode rebuilds them
            ' from the parser hierarchies, because the grid there does not hold Member objects.
            Select Case Me.mvarDisplayMode
                Case DisplayModeEnum.SingleFlat, DisplayModeEnum.SingleTree
                    If CPColumnQueryHierarchies IsNot Nothing AndAlso _
                        CPColumnQueryHierarchies.Count > 0 Then
                        With MyGridControl

                            If .Rows.Fixed > 0 Then
                                For i As Integer = 0 To .Rows.Fixed - 1
                                    ' Scans the fixed header rows across the data columns only,
                                    ' leaving out the fixed columns on the left and the trailing
                                    ' sum columns.
                                    For j As Integer = mvarFixedColumnCount + iUserGroup To .Cols.Count - mvarSumColumnCount - 1
                                        Dim AddAdom As Microsoft.AnalysisServices.AdomdClient.Member
                                        AddAdom = Nothing

                                        ' The user data must be exactly a Member; any other
                                        ' object, including a Cell, is ignored.
                                        If .GetUserData(i, j) IsNot Nothing AndAlso _
                                            .GetUserData(i, j).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                            AddAdom = CType(.GetUserData(i, j), Microsoft.AnalysisServices.AdomdClient.Member)
                                            MyPanel.AddColumnMember(AddAdom, mvarSelectedCube.GetParentLevel(AddAdom), i - iGridRowNumberCorrection, j - iGridColumnNumberCorrection, "")
                                        End If
                                    Next
                                Next
                            End If
                        End With
                        ' Each column hierarchy is registered after its members, with True passed
                        ' for every one.
                        For Each AddAdom As Server.Heirarchy In CPColumnQueryHierarchies
                            MyPanel.AddColumnHeirarchies(AddAdom, True)
                        Next
                    End If
                    If CPRowQueryHierarchies IsNot Nothing AndAlso _
                        CPRowQueryHierarchies.Count > 0 Then
                        With MyGridControl
                            If FixedColumnCount > 0 Then
                                ' irow counts only non-node rows, so outline node rows leave no
                                ' gaps in panel row numbers. With FixedRowCount 2 and grid rows 2,
                                ' 3 (a node) and 4, members go to panel rows 2 and 3 before the
                                ' row correction is subtracted.
                                Dim irow As Integer = FixedRowCount
                                For i As Integer = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    If .Rows(i).IsNode Then Continue For
                                    ' Row header members sit in the fixed columns, shifted by one
                                    ' when a user-group column comes first.
                                    For j As Integer = 0 + iUserGroup To FixedColumnCount - 1 + iUserGroup
                                        Dim AddAdom As Microsoft.AnalysisServices.AdomdClient.Member
                                        AddAdom = Nothing
                                        If .GetUserData(i, j) IsNot Nothing AndAlso _
                                            .GetUserData(i, j).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                            AddAdom = CType(.GetUserData(i, j), Microsoft.AnalysisServices.AdomdClient.Member)
                                            MyPanel.AddRowMember(AddAdom, mvarSelectedCube.GetParentLevel(AddAdom), irow - iGridRowNumberCorrection, j - iGridColumnNumberCorrection, "")
                                        End If
                                    Next
                                    ' The counter advances for every non-node row, even when none
                                    ' of its cells held a Member.
                                    irow += 1
                                Next
                            End If
                        End With
                        For Each AddAdom As Server.Heirarchy In CPRowQueryHierarchies
                            MyPanel.AddRowHeirarchies(AddAdom, True)
                        Next
                    End If
                Case DisplayModeEnum.Table
                    ' These Exit Sub statements also skip the default measure, KPI, measure-style
                    ' and filter steps after the Select.
                    If Me.mvarTableColumnParser Is Nothing Then Exit Sub
                    If Me.mvarTableColumnParser.Hierarchies Is Nothing Then Exit Sub
                    If Me.mvarTableColumnParser.Hierarchies.Count <= 0 Then Exit Sub
                    ' Each column hierarchy takes one fixed header row in the panel.
                    MyPanel.FixedRowCount = Me.mvarTableColumnParser.Hierarchies.Count
                    Dim MyDataPointCounter As Integer = 0
                    ' Header row N holds the members of column hierarchy N, placed across the
                    ' columns that follow the row-header columns. With 2 row hierarchies, a column
                    ' hierarchy with 3 members fills columns 2, 3 and 4 of its row.
                    For Each MyParserHer As QueryTableParserHeirarchy In Me.mvarTableColumnParser.Hierarchies
                        MyPanel.AddColumnHeirarchies(MyParserHer.Heirarchy, True)

                        Dim iRowCounter As Integer = 0

                        If Not Me.mvarTableRowParser Is Nothing AndAlso _
                            Not Me.mvarTableRowParser.Hierarchies Is Nothing AndAlso _
                            Me.mvarTableRowParser.Hierarchies.Count > 0 Then iRowCounter = Me.mvarTableRowParser.Hierarchies.Count

                        If MyParserHer.ParserMembers.Count > 0 Then
                            'add column header member here
                            For Each MyParserMem As QueryTableParserMember In MyParserHer.ParserMembers
                                MyPanel.AddColumnMember(MyParserMem, MyDataPointCounter - iGridRowNumberCorrection, iRowCounter)
                                iRowCounter += 1
                            Next
                        End If
                        MyDataPointCounter += 1
                    Next
                    'check row
                    If Me.mvarTableRowParser Is Nothing Then Exit Select
                    If Me.mvarTableRowParser.Hierarchies Is Nothing Then Exit Select
                    If Me.mvarTableRowParser.Hierarchies.Count <= 0 Then Exit Select
                    MyPanel.FixedColumnCount = Me.mvarTableRowParser.Hierarchies.Count
                    'add row header hierarchies here
                    Dim iColCounter As Integer = 0 + iGridColumnNumberCorrection
                    For Each MyParserHer As QueryTableParserHeirarchy In Me.mvarTableRowParser.Hierarchies
                        MyPanel.AddRowHeirarchies(MyParserHer.Heirarchy, True)
                        'Get column index from the column first
                        Dim iColIndex As Integer = Me.mvarTableColumnParser.Hierarchies.Count
                        If MyParserHer.ParserMembers.Count > 0 Then
                            'AddColumn rowheader member here
                            For Each MyParserMem As QueryTableParserMember In MyParserHer.ParserMembers
                                MyPanel.AddRowMember(MyParserMem, iColIndex - iGridRowNumberCorrection, iColCounter - iGridColumnNumberCorrection)
                                iColIndex += 1
                            Next
                        End If
                        iColCounter += 1
                    Next
            End Select

            ' The default measure is registered only when the query named no measure.
            If MeasureNotSpecified AndAlso Not DefaultQueryMeasure Is Nothing Then MyPanel.AddDefaultMeasure(DefaultQueryMeasure)
            If Not mvarLastMeasureName.Equals(String.Empty) Then MyPanel.LastMeasure = mvarLastMeasureName
            If IsKPIdefined Then MyPanel.AddKPIS(Me.QueryMeasures)

            ' Measure styles go to the panel once at most: either the collection flag is set, or
            ' the first measure found with a Display value triggers a single call for the whole
            ' collection.
            If Me.QueryMeasures.IsMeasureStyleAvailable = True Then
                MyPanel.AddMeasureStyles(Me.QueryMeasures)
            Else
                For Each AddAdom As QueryMeasure In Me.QueryMeasures
                    If Not AddAdom.Display Is Nothing Then
                        MyPanel.AddMeasureStyles(Me.QueryMeasures)
                        Exit For
                    End If
                Next
            End If

            ' Only user-defined filters are added, each as its hierarchy followed by its member.
            ' Any exception here is swallowed, so filters added before a failure remain on the
            ' panel.
            Try
                If Not Me.QueryTableFilters Is Nothing AndAlso _
                    Me.QueryTableFilters.Count > 0 Then
                    For Each AddAdom As QueryTableFilter In Me.QueryTableFilters
                        If AddAdom.IsUserDefined Then
                            MyPanel.AddFilterHeirarchies(AddAdom.Heirarchy, True)
                            MyPanel.AddFilterMember(AddAdom)
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Registers every data cell with the panel, using the same mode split and GridTable
        ''' user-group shift as AddTableHeaderMembers.
        ''' </summary>
        Public Overridable Sub AddTableDataMembers(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyPanel As Solutions.QueryStaticReportPanel) Implements ITableResult.AddTableDataMembers
            Dim iGridColumnNumberCorrection As Integer = GridColumnNumberCorrection
            Dim iGridRowNumberCorrection As Integer = GridRowNumberCorrection
            Dim iUserGroup As Integer = 0
            If ResultsMode = GridResultsModeEnum.GridTable Then iUserGroup = 1
            Select Case Me.mvarDisplayMode
                Case DisplayModeEnum.SingleFlat, DisplayModeEnum.SingleTree
                    Try
                        Dim tmpQM As QueryMeasure
                        Dim ic As Integer = 0
                        With MyGridControl
                            ' The traversal is column by column. irow restarts at FixedRowCount
                            ' for each column, while ic keeps counting across all columns.
                            For j As Integer = mvarFixedColumnCount + iUserGroup To .Cols.Count - mvarSumColumnCount - 1
                                Dim irow As Integer = FixedRowCount
                                For i As Integer = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    ' Node rows are skipped without advancing irow or ic, matching
                                    ' the numbering in AddTableHeaderMembers.
                                    If .Rows(i).IsNode Then Continue For
                                    Dim AddAdom As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                    tmpQM = Nothing
                                    If .GetUserData(i, j) IsNot Nothing AndAlso _
                                        .GetUserData(i, j).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then AddAdom = CType(.GetUserData(i, j), Microsoft.AnalysisServices.AdomdClient.Cell)
                                    ' A measure is looked up only for cells holding an ADOMD Cell,
                                    ' and the cell is added only when a measure is found. irow and
                                    ' ic still advance for empty cells, so positions stay aligned
                                    ' with the grid.
                                    If Not AddAdom Is Nothing Then tmpQM = GetFastQueryMeasure(MyGridControl, i, j)
                                    ' The column passed also subtracts the user-group shift,
                                    ' unlike the header member columns.
                                    If Not tmpQM Is Nothing Then MyPanel.AddDataMember(AddAdom, tmpQM, ic, irow - iGridRowNumberCorrection, j - iGridColumnNumberCorrection - iUserGroup)
                                    irow += 1
                                    ic += 1
                                Next
                            Next

                        End With
                    Catch ex As Exception
                    End Try
                Case DisplayModeEnum.Table
                    If mvarDataArray Is Nothing Then
                        Exit Sub
                    Else
                        ' Data rows start below the header rows, so RowOffSet begins at the number
                        ' of column hierarchies.
                        Dim RowOffSet As Integer = 0
                        Dim ColOffSet As Integer = 0
                        If Not Me.mvarTableColumnParser Is Nothing AndAlso _
                            Not Me.mvarTableColumnParser.Hierarchies Is Nothing AndAlso _
                            Me.mvarTableColumnParser.Hierarchies.Count > 0 Then RowOffSet = Me.mvarTableColumnParser.Hierarchies.Count
                        If Not Me.mvarTableRowParser Is Nothing AndAlso _
                            Not Me.mvarTableRowParser.Hierarchies Is Nothing AndAlso _
                            Me.mvarTableRowParser.Hierarchies.Count > 0 Then ColOffSet = Me.mvarTableRowParser.Hierarchies.Count

                        Dim RowEnhancer As Integer = 0

                        ' With 2 column hierarchies and 1 row hierarchy, array element (0,0) goes
                        ' to panel (2,1), (0,1) to (2,2) and (1,0) to (3,1). No grid corrections
                        ' are applied in this mode.
                        For i As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                            ' The column position restarts after the row-header columns for every
                            ' array row.
                            RowEnhancer = 0
                            If Not Me.mvarTableRowParser Is Nothing AndAlso _
                            Not Me.mvarTableRowParser.Hierarchies Is Nothing AndAlso _
                            Me.mvarTableRowParser.Hierarchies.Count > 0 Then RowEnhancer = Me.mvarTableRowParser.Hierarchies.Count
                            For j As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                Dim MyCell As QueryTableCell = CType(mvarDataArray.GetValue(i, j), QueryTableCell)
                                MyPanel.AddDataMember(MyCell, RowOffSet, RowEnhancer)
                                RowEnhancer += 1
                            Next
                            RowOffSet += 1
                        Next
                    End If
            End Select

        End Sub
#End Region

        Protected Overrides Sub OnPropertyChanged(MyProperty As QueryResult.PropertyEnum, ByRef MyData As Object)
            ' Re-raises the base class notification as PropertyChangeEvent with this instance as
            ' the sender.
            RaiseEvent PropertyChangeEvent(Me, MyProperty, MyData)
        End Sub

#Region "Add Rank Functions"
        ''' <summary>
        ''' Replaces the values in one grid row, from the first non-fixed column to the last column,
        ''' with descending ranks where the largest value gets 1. Non-numeric cells rank as 0.
        ''' </summary>
        Private Sub CalculateExtraRowRank(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, Optional MyCalculate As Boolean = True)
            'rank array
            Dim MyRankArray() As RankSetter
            Dim MyRankHelper As RankSetter
            Try
                MyRankArray = Nothing
                With MyGridControl
                    ' Each column gets a RankSetter that remembers its column index, so ranks can
                    ' be written back after sorting.
                    For i As Integer = mvarFixedColumnCount To .Cols.Count - 1
                        If MyRankArray Is Nothing Then
                            ReDim MyRankArray(0)
                        Else
                            ReDim Preserve MyRankArray(MyRankArray.GetUpperBound(0) + 1)
                        End If
                        MyRankArray(MyRankArray.GetUpperBound(0)) = New RankSetter
                        MyRankArray(MyRankArray.GetUpperBound(0)).Index = i
                        MyRankArray(MyRankArray.GetUpperBound(0)).Rank = 0
                        If IsNumericVariant(.Item(MyRow, i)) Then
                            MyRankArray(MyRankArray.GetUpperBound(0)).Value = CType(.Item(MyRow, i), Double)
                        Else
                            MyRankArray(MyRankArray.GetUpperBound(0)).Value = 0
                        End If
                    Next
                    ' The array is still Nothing only when the grid has no columns past the fixed
                    ' ones.
                    If MyRankArray Is Nothing Then
                        Exit Sub
                    End If
                    'sort Columns
                    If MyRankArray.Length > 1 Then
                        For i As Integer = MyRankArray.GetLowerBound(0) To MyRankArray.GetUpperBound(0) - 1
                            For j As Integer = i + 1 To MyRankArray.GetUpperBound(0)
                                If MyRankArray(i).Value < MyRankArray(j).Value Then
                                    MyRankHelper = MyRankArray(i)
                                    MyRankArray(i) = MyRankArray(j)
                                    MyRankArray(j) = MyRankHelper
                                End If
                            Next
                        Next
                    End If
                    ' Ranks are simply positions in the sorted array, starting at 1.
                    Dim MyRank As Integer = 1
                    For i As Integer = MyRankArray.GetLowerBound(0) To MyRankArray.GetUpperBound(0)
                        MyRankArray(i).Rank = MyRank
                        MyRank += 1
                    Next
                    ' The rank for each column is found by its stored index and overwrites the
                    ' original cell value.
                    For i As Integer = mvarFixedColumnCount To .Cols.Count - 1
                        For j As Integer = MyRankArray.GetLowerBound(0) To MyRankArray.GetUpperBound(0)
                            If MyRankArray(j).Index = i Then
                                .Item(MyRow, i) = MyRankArray(j).Rank
                                Exit For
                            End If
                        Next
                    Next
                End With
            Catch ex As Exception

            End Try
        End Sub

#End Region

        Public Property ReplacementStringColumnSet() As String
            Set(ByVal value As String)
                ReplacementStringColumn = value
            End Set
            Get
                Return ReplacementStringColumn
            End Get
        End Property

        Public Property ReplacementStringRowSet() As String
            Set(ByVal value As String)
                ReplacementStringRow = value
            End Set
            Get
                Return ReplacementStringRow
            End Get
        End Property

        Private Property IsReplacementTour As Boolean
            Get
                ' Reads true whenever either blanks flag is set, independent of bReplacementTour.
                Return (bIsBlanksRow Or bIsBlanksColumns)
            End Get
            Set(ByVal value As Boolean)
                bReplacementTour = (bIsBlanksRow Or bIsBlanksColumns)
            End Set
        End Property
    End Class

End Namespace
