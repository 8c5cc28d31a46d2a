' Runs an Analysis Services drill-through or row-returning action and shows the returned rows in a
' FlexGrid. ExecuteQuery picks the command text in one of three ways: from a column-picking
' dialog, by rewriting the action's MDX into a DRILLTHROUGH MAXROWS query, or from the action's
' Content. It runs that text on the cube's active connection and fills the grid with one header
' row and one row per record. It then builds a QueryMeasure for each column. Measure lists persist
' between calls, so exception colors and limits set on an earlier run are copied onto matching new
' measures. Finally the grid is redrawn in the current results mode and the status bar shows the
' counts.
Imports GarroTix.Controls.G2003
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ControlDrillThrough
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

#Region "#### CLASS DECLARATIONS #####"

#Region "PRIVATE VARIABLES"

#Region "Pomocne varijable"
    ''' <summary>
    ''' The measures built from the current grid's columns, in column order. Their names are joined
    ''' into OriginalWherePart.
    ''' </summary>
    Private mvarQmeasures As AdomdInterop.QueryContext.QueryMeasures
    ''' <summary>
    ''' Receives a copy of mvarQmeasures on the first pass.
    ''' </summary>
    Private mvarOriginalQmeasures As AdomdInterop.QueryContext.QueryMeasures
    ''' <summary>
    ''' Scratch measure rebuilt for each grid column while measures are built.
    ''' </summary>
    Private mvarQmeasure As AdomdInterop.QueryContext.QueryMeasure
    Private mvarIsDrillThrough As Boolean
    Private DidWeCalculateMeasureMinMax As Boolean
    Private varAction As AdomdInterop.Server.Action
    ''' <summary>
    ''' Collects the measures of every earlier run and is never cleared, so it can hold several
    ''' entries with the same unique name. The exception copy therefore scans it from the end.
    ''' </summary>
    Private mvarPreviousQmeasures As AdomdInterop.QueryContext.QueryMeasures
    ''' <summary>
    ''' Chooses which Show method redraws the grid at the end of ExecuteQuery; it is only read in
    ''' this code.
    ''' </summary>
    Private mvarResultsMode As AdomdInterop.QueryContext.GridResultsModeEnum
    ''' <summary>
    ''' Grid size recorded after filling, counting the fixed header row and row-number column and
    ''' the trailing empty row.
    ''' </summary>
    Private mvarColumnCount, mvarRowCount As Integer
    ''' <summary>
    ''' Takes the value of mvarResultsMode on the first pass.
    ''' </summary>
    Private mvarPreviousView As AdomdInterop.QueryContext.GridResultsModeEnum
    Private QueryMeasures As AdomdInterop.QueryContext.QueryMeasures
    Private mvarIsExceptionsDefined As Boolean
    ''' <summary>Set by the window that starts an action from outside the result forms.</summary>
    Public bIsRunFromOutside As Boolean
#End Region

    ''' <summary>
    ''' Style name passed to StyleFixedExtraRow when the grid styles are set up.
    ''' </summary>
    Private Const ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE As String = "TableExtraRowHeaderStyle"

#End Region

#Region "CONTROLS"
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    ''' <summary>
    ''' Row 0 and column 0 are fixed. Each header cell in row 0 carries user data (a measure, a
    ''' hierarchy or the raw header string) that the measure-building loop reads.
    ''' </summary>
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
#End Region

#End Region

#Region "#### CLASS PROCEDURES AND FUNCTIONS #####"

#Region "PUBLIC PROCEDURES AND FUNCTIONS"
    ''' <summary>True when the rows come from a drill-through, False for an action that returns rows.</summary>
    Public Property bIsDrillThrough() As Boolean
        Get
            Return mvarIsDrillThrough
        End Get
        Set(ByVal value As Boolean)
            mvarIsDrillThrough = value
        End Set
    End Property

    ''' <summary>The action whose rows are shown.</summary>
    Public ReadOnly Property DrilAction() As AdomdInterop.Server.Action
        Get
            Return varAction
        End Get
    End Property

    Public ReadOnly Property ResultsMode() As AdomdInterop.QueryContext.GridResultsModeEnum
        Get
            Return mvarResultsMode
        End Get
    End Property

    ''' <summary>True once any column measure has an exception defined.</summary>
    Public Property IsExceptionsDefined() As Boolean
        Get
            Return mvarIsExceptionsDefined
        End Get
        Set(ByVal value As Boolean)
            mvarIsExceptionsDefined = value
        End Set
    End Property

    ''' <summary>The exceptions saved by SaveFastExceptions.</summary>
    Public ReadOnly Property QueryExceptionsDT() As AdomdInterop.Solutions.QueryExceptions
        Get
            Return mvarQueryExceptions
        End Get
    End Property

    ''' <summary>True for the numeric column types, whose cells take number formats and totals.</summary>
    Private Function isTypeNumeric(ByVal MyType As Type) As Boolean
        If MyType Is Nothing Then Return False
        ' Boolean, Char, DateTime, String, DBNull and Object type codes reach the final False, so
        ' such columns count as non-numeric.
        Select Case Type.GetTypeCode(MyType)
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, _
                 TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Gives the same answer as isTypeNumeric for every input.
    ''' </summary>
    Private Function MyIsNumeric(ByVal MyType As Type) As Boolean
        Return isTypeNumeric(MyType)
    End Function

    ''' <summary>
    ''' Fills the grid with the rows of MyAction, capped by MyMaxcount (1000 by default). On the
    ''' non-dialog paths the action's MDX is overwritten with the query that was built. Exceptions
    ''' are shown in a message box and not rethrown.
    ''' </summary>
    Public Sub ExecuteQuery(ByRef MyAction As AdomdInterop.Server.Action, Optional ByVal MyMaxcount As Integer = 1000)
        varAction = MyAction
        Dim cmd1 As Microsoft.AnalysisServices.AdomdClient.AdomdCommand = Nothing
        Dim dataReader As Microsoft.AnalysisServices.AdomdClient.AdomdDataReader = Nothing
        Try

            Dim fixedRowStyle, fixedColStyle, dataStyle, drillThroughExtraRowStyle As C1.Win.C1FlexGrid.CellStyle
            Dim i As Integer
            Dim myQuery As String
            Dim myRow As DataRow
            Dim myTable As DataTable
            Dim ACTIONDRILL As String
            Dim thisDrill As DialogSelectDrillThroughItems
            Dim resultOK As Boolean

            ACTIONDRILL = varAction.DrillthroughCommand(MyMaxcount)

            ' Each early exit happens before BeginUpdate. Leaving through Exit Sub therefore skips
            ' EndUpdate, the cursor reset and the status text, and leaves FirstPass unchanged,
            ' without leaving the grid suspended.
            If MyAction.Cube Is Nothing Then Exit Sub
            If MyAction.Cube.Database.ActiveConnection Is Nothing Then Exit Sub

            myQuery = ""
            ' Drillthrough actions let the user choose the query in a dialog, which is closed and
            ' disposed before the query runs. Cancelling leaves the grid untouched.
            If MyAction.IsDrillthrough Then
                resultOK = False
                thisDrill = New DialogSelectDrillThroughItems(MyAction, MyMaxcount)
                thisDrill.ShowDialog(Me)
                If thisDrill.DialogOk Then
                    myQuery = thisDrill.MdxCommand
                    resultOK = True
                End If
                thisDrill.Close()
                thisDrill.Dispose()
                thisDrill = Nothing
                If resultOK = False Then
                    Exit Sub
                End If
            Else
                If mvarIsDrillThrough = False Then
                    ' On later passes the action's own MDX is rewritten; on the first pass the
                    ' command comes from DrillthroughCommandAkiSetValue instead.
                    If FirstPass = False Then

                        Dim originalQuery As String
                        originalQuery = MyAction.MDX
                        Dim shortenQuery As String
                        Dim shortenQuery1 As String
                        shortenQuery = ""
                        shortenQuery1 = ""
                        If Not String.IsNullOrEmpty(MyAction.MDX) Then
                            ' A MyMaxcount of zero or less skips the rewrite and uses
                            ' DrillthroughCommand with that count.
                            If MyMaxcount > 0 Then
                                ' SELECT is found case-insensitively by splitting an upper-cased
                                ' copy; a limit of 2 keeps any later SELECTs inside the tail.
                                Dim temp As String() = Split(originalQuery.ToUpper(), "SELECT", 2, CompareMethod.Binary)
                                If temp.Length > 1 Then

                                    ' The tail's length is counted back from the end of the
                                    ' original, so the original casing is kept. Example: "select
                                    ' {[M].[X]} on 0 from [C]" with MyMaxcount 500 becomes
                                    ' "DRILLTHROUGH ", "MAXROWS 500", "SELECT" and the original
                                    ' tail, one per line.
                                    shortenQuery = originalQuery.Substring(originalQuery.Length - temp(1).Length, temp(1).Length)
                                    shortenQuery1 = "DRILLTHROUGH "
                                    If MyMaxcount > 0 Then
                                        shortenQuery1 = shortenQuery1 + vbCrLf + "MAXROWS " + MyMaxcount.ToString()
                                    End If
                                    shortenQuery1 = shortenQuery1 + vbCrLf + "SELECT" + vbCrLf + " " + shortenQuery
                                End If

                                ' When the MDX has no SELECT, shortenQuery1 stays empty, so both
                                ' myQuery and the stored MDX become empty and the command falls
                                ' back to the action's Content.
                                myQuery = shortenQuery1
                                ' The stored text now starts with the inserted prefix. A later
                                ' rewrite of it splits at the inserted SELECT, so the DRILLTHROUGH
                                ' and MAXROWS prefix is rebuilt with the new count rather than
                                ' stacked, and only leading whitespace grows.
                                varAction.MDX = shortenQuery1
                            Else
                                myQuery = MyAction.DrillthroughCommand(MyMaxcount)
                                varAction.MDX = myQuery
                            End If
                        Else
                            myQuery = MyAction.DrillthroughCommand(MyMaxcount)
                            varAction.MDX = myQuery
                        End If

                    Else
                        Dim myNewMdx As String = varAction.DrillthroughCommandAkiSetValue(MyMaxcount)
                        myQuery = myNewMdx
                        varAction.MDX = myQuery

                    End If
                Else

                    ' With the drill-through flag set, later passes use the same rewrite and the
                    ' first pass uses DrillthroughCommand.
                    If FirstPass = False Then

                        Dim originalQuery As String
                        originalQuery = MyAction.MDX
                        Dim shortenQuery As String
                        Dim shortenQuery1 As String
                        shortenQuery = ""
                        shortenQuery1 = ""
                        If Not String.IsNullOrEmpty(MyAction.MDX) Then
                            If MyMaxcount > 0 Then
                                Dim temp As String() = Split(originalQuery.ToUpper(), "SELECT", 2, CompareMethod.Binary)
                                If temp.Length > 1 Then

                                    shortenQuery = originalQuery.Substring(originalQuery.Length - temp(1).Length, temp(1).Length)
                                    shortenQuery1 = "DRILLTHROUGH "
                                    If MyMaxcount > 0 Then
                                        shortenQuery1 = shortenQuery1 + vbCrLf + "MAXROWS " + MyMaxcount.ToString()
                                    End If
                                    shortenQuery1 = shortenQuery1 + vbCrLf + "SELECT" + vbCrLf + " " + shortenQuery
                                End If

                                myQuery = shortenQuery1
                                varAction.MDX = shortenQuery1
                            Else
                                myQuery = MyAction.DrillthroughCommand(MyMaxcount)
                                varAction.MDX = myQuery
                            End If
                        Else
                            myQuery = MyAction.DrillthroughCommand(MyMaxcount)
                            varAction.MDX = myQuery
                        End If

                    Else
                        myQuery = MyAction.DrillthroughCommand(MyMaxcount)
                        varAction.MDX = myQuery

                    End If
                End If


            End If


            ' An empty query means no MDX path produced text. The action's Content is then run
            ' instead, and a Nothing or empty Content ends the call.
            If Not myQuery = "" Then
                cmd1 = New Microsoft.AnalysisServices.AdomdClient.AdomdCommand(myQuery)
            Else
                If MyAction.Content Is Nothing Then Exit Sub
                If MyAction.Content = "" Then Exit Sub
                cmd1 = New Microsoft.AnalysisServices.AdomdClient.AdomdCommand(MyAction.Content)
            End If

            cmd1.CommandType = CommandType.Text

            ' The connection is opened only if closed and is never closed here, so it stays open
            ' for later calls.
            cmd1.Connection = MyAction.Cube.Database.ActiveConnection

            If Me.bIsDrillThrough Then
                If bIsRunFromOutside Then
                    Me.SHTitle.Text = "DT"
                Else
                    Me.SHTitle.Text = "DT"
                End If
            Else
                If bIsRunFromOutside Then
                    Me.SHTitle.Text = "DT Run Action"
                Else
                    Me.SHTitle.Text = "DT Run Action"
                End If
            End If
            ' Balanced by EndUpdate after the Try, which also runs after an exception has been
            ' reported in the Catch.
            GridQueryResults.BeginUpdate()

            ClearGrid()

            If cmd1.Connection.State = ConnectionState.Closed Then
                cmd1.Connection.Open()
            End If

            drillThroughExtraRowStyle = Nothing
            Cursor = Cursors.WaitCursor
            dataReader = cmd1.ExecuteReader

            If Not dataReader Is Nothing Then
                ' The schema table has one row per result column. The first field of each schema
                ' row becomes that column's header text.
                myTable = dataReader.GetSchemaTable

                ' A result with no schema rows skips filling and measure building.
                ' OriginalWherePart is then built from whatever mvarQmeasures already holds.
                If Not myTable Is Nothing AndAlso Not myTable.Rows Is Nothing AndAlso myTable.Rows.Count > 0 Then


                    fixedRowStyle = GridQueryResults.Styles.Add("FixedRow")
                    fixedRowStyle.Font = New System.Drawing.Font(Me.GridQueryResults.Font, System.Drawing.FontStyle.Regular)
                    fixedRowStyle.BackColor = System.Drawing.Color.AliceBlue
                    fixedRowStyle.ForeColor = Color.Black
                    fixedRowStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

                    fixedColStyle = GridQueryResults.Styles.Add("FixedCol")
                    fixedColStyle.Font = New System.Drawing.Font(Me.GridQueryResults.Font, System.Drawing.FontStyle.Regular)
                    fixedColStyle.BackColor = System.Drawing.Color.AliceBlue
                    fixedColStyle.ForeColor = Color.Black
                    fixedColStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                    dataStyle = GridQueryResults.Styles.Add("Data")
                    dataStyle.Font = New System.Drawing.Font(Me.GridQueryResults.Font, System.Drawing.FontStyle.Regular)
                    dataStyle.BackColor = System.Drawing.Color.White
                    dataStyle.ForeColor = System.Drawing.SystemColors.ControlText
                    dataStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter


                    drillThroughExtraRowStyle = StyleFixedExtraRow(GridQueryResults, ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE)


                    ' The grid is reset to one fixed header row and one fixed row-number column
                    ' before a column is appended for each schema row.
                    With GridQueryResults
                        ' FIRSTLY WE PREPARE COLUMNS
                        .Redraw = False
                        .Rows.Count = 0
                        .Rows.Fixed = 0
                        .Cols.Count = 0
                        .Cols.Fixed = 0
                        .Clear()
                        .Styles.Clear()
                        .Styles.EmptyArea.BackColor = Color.LightSteelBlue

                        .Styles.Highlight.Clear()

                        .Rows.Count = 1
                        .Cols.Count = 1
                        .Rows.Fixed = 1
                        .Cols.Fixed = 1

                        .Rows(0).Style = fixedRowStyle
                        .Cols(0).Style = fixedColStyle

                        .Cols(0).Width = 50

                        ' Schema row k becomes grid column k + 1, which matches reader field k in
                        ' the record loop.
                        For Each myRow In myTable.Rows


                            .Cols.Count = .Cols.Count + 1
                            .Item(0, .Cols.Count - 1) = myRow.Item(0)

                        Next
                        Dim FirstRound As Boolean = True

                        ' Each record adds one grid row whose fixed cell shows its 1-based number;
                        ' the first record lands in row 1 and is labelled 1.
                        While dataReader.Read() = True


                            .Rows.Count = .Rows.Count + 1
                            .Item(.Rows.Count - 1, 0) = .Rows.Count - 1

                            For i = 0 To dataReader.FieldCount - 1
                                .Item(.Rows.Count - 1, i + 1) = dataReader(i)
                                .SetCellStyle(.Rows.Count - 1, i + 1, dataStyle)
                            Next

                            ' Column types come from the first record's values only. A DBNull
                            ' there gives the column the DBNull type, which isTypeNumeric treats
                            ' as non-numeric.
                            If FirstRound Then
                                For i = 0 To dataReader.FieldCount - 1


                                    GridQueryResults.Cols(i + 1).DataType = dataReader.Item(i).GetType
                                Next
                                FirstRound = False
                            End If
                        End While
                        ' One empty row follows the records, and it is counted in mvarRowCount and
                        ' in the status bar figures.
                        .Rows.Count = .Rows.Count + 1
                        .SetCellStyle(0, 0, fixedColStyle)
                        For i = 0 To .Cols.Count - 1
                            .AutoSizeCol(i)
                        Next
                        .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.Free
                        .Redraw = True

                        ' Closes the reader on the normal path; the Finally covers the exception
                        ' path.
                        If Not dataReader.IsClosed Then dataReader.Close()
                        dataReader = Nothing

                        Me.mvarColumnCount = .Cols.Count
                        Me.mvarRowCount = .Rows.Count

                    End With


                    Dim utab As Object

                    ' Each header is resolved to a query measure, then a hierarchy, and otherwise
                    ' kept as its text. The result is stored as user data and the header text is
                    ' replaced by VratiMjeru's result. A failure leaves that column's user data
                    ' unset.
                    For i = 1 To GridQueryResults.Cols.Count - 1
                        Try
                            utab = VratiQueryMjeru(GridQueryResults(0, i).ToString)
                            If utab Is Nothing Then
                                utab = HierarchyFromUniqueName(GridQueryResults(0, i).ToString)
                                If utab Is Nothing Then
                                    utab = GridQueryResults(0, i).ToString
                                End If
                            End If
                            GridQueryResults.SetUserData(0, i, utab)
                            GridQueryResults(0, i) = VratiMjeru(GridQueryResults(0, i).ToString)

                        Catch ex As Exception
                            'do nothing just skip
                        End Try
                    Next
                    If mvarQmeasures Is Nothing Then
                        mvarQmeasures = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
                    End If
                    ' On the first pass this copies whatever mvarQmeasures held before this run's
                    ' columns are added.
                    If FirstPass = True AndAlso Not mvarQmeasures Is Nothing Then
                        For Each MySingleMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In mvarQmeasures
                            mvarOriginalQmeasures.Add(MySingleMeasure)
                        Next
                    End If

                    ' On later passes the old measures are appended to mvarPreviousQmeasures and a
                    ' fresh list is started, so this run's columns don't join the old entries. On
                    ' the first pass new measures are appended to the existing list.
                    If FirstPass = False Then
                        If mvarPreviousQmeasures Is Nothing Then
                            mvarPreviousQmeasures = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
                            For Each MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In mvarQmeasures
                                mvarPreviousQmeasures.Add(MyMeasure)
                            Next
                        Else
                            For Each MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In mvarQmeasures
                                mvarPreviousQmeasures.Add(MyMeasure)
                            Next
                        End If

                        mvarQmeasures = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
                    End If

                    ' Builds one measure per column. A column whose user data is missing throws on
                    ' GetType, is caught, and gets no measure, so the list can be shorter than the
                    ' column count.
                    For i = 1 To GridQueryResults.Cols.Count - 1


                        Try
                            mvarQmeasure = New AdomdInterop.QueryContext.QueryMeasure

                            ' The type checks are exact: Measure and Heirarchy supply
                            ' UniqueNameDrillThrough, and anything else is converted to a String.
                            If GridQueryResults.GetUserData(0, i).GetType Is GetType(AdomdInterop.Server.Measure) Then
                                mvarQmeasure.MeasureName = CType(GridQueryResults.GetUserData(0, i), AdomdInterop.Server.Measure).UniqueNameDrillThrough
                            Else
                                If GridQueryResults.GetUserData(0, i).GetType Is GetType(AdomdInterop.Server.Heirarchy) Then
                                    mvarQmeasure.MeasureName = CType(GridQueryResults.GetUserData(0, i), AdomdInterop.Server.Heirarchy).UniqueNameDrillThrough
                                Else
                                    mvarQmeasure.MeasureName = CType(GridQueryResults.GetUserData(0, i), String)
                                End If
                            End If


                            ' The name and the drill-through unique name get the same value, and
                            ' the exception copy matches measures on it. The caption is the header
                            ' text after VratiMjeru.
                            mvarQmeasure.UniqueNameDrillThrough = mvarQmeasure.MeasureName
                            mvarQmeasure.MeasureCaption = GridQueryResults(0, i).ToString

                            ' Reads the column type set from the first record.
                            If isTypeNumeric(GridQueryResults.Cols(i).DataType) Then
                                mvarQmeasure.IsNumericDrillThrough = True
                            Else
                                mvarQmeasure.IsNumericDrillThrough = False
                            End If

                            mvarQmeasures.Add(mvarQmeasure)

                        Catch ex As Exception

                        End Try

                    Next


                    For i = 1 To GridQueryResults.Cols.Count - 1
                        GridQueryResults.AutoSizeCol(i)
                    Next
                    MeasuresInCOLSRedataTableX(GridQueryResults, Nothing, "This_aja_", "NORM")
                End If
            End If

            ' Joins the measure names with ", ", for example "[A], [B]". The Count check keeps the
            ' Substring that drops the final ", " from going negative.
            If Not Me.mvarQmeasures Is Nothing AndAlso Me.mvarQmeasures.Count > 0 Then
                Dim myQmeasure As AdomdInterop.QueryContext.QueryMeasure
                Dim orgQ = ""
                For Each myQmeasure In Me.mvarQmeasures
                    orgQ = orgQ + myQmeasure.MeasureName + ", "

                Next
                orgQ = orgQ.Substring(0, orgQ.Length - 2)
                OriginalWherePart = orgQ
            End If


            ' Only the first call records the view mode, updates the main form's table check state
            ' and redraws any exceptions already defined.
            If Me.FirstPass = True Then

                If Me.FirstPass = True Then
                    mvarPreviousView = mvarResultsMode
                End If

                CType(FormMain.MainForm, FormMain).SetCheckedStateForTable()
                If Me.IsExceptionsDefined Then
                    ResetExceptions()
                    DisplayFastExceptions(Me.GridQueryResults, True)
                End If

            End If
            ' FirstPass is cleared before the redraw, so the mode switch below runs on every call
            ' that gets this far, including the first.
            FirstPass = False
            DidWeCalculateMeasureMinMax = False
            If Not FirstPass Then
                ' Modes with no case here leave the grid as filled.
                Select Case CType(mvarResultsMode, AdomdInterop.QueryContext.GridResultsModeEnum)
                    Case AdomdInterop.QueryContext.GridResultsModeEnum.Normal

                        ShowNormal(Me.GridQueryResults, Nothing)

                    Case AdomdInterop.QueryContext.GridResultsModeEnum.SummaryBottom
                        ShowSummaryBottomDataFast(Me.GridQueryResults, Nothing)

                    Case AdomdInterop.QueryContext.GridResultsModeEnum.MaxMin

                        ShowMaxMin(Me.GridQueryResults)

                    Case AdomdInterop.QueryContext.GridResultsModeEnum.Average
                        ShowAverage(Me.GridQueryResults, Nothing)


                    Case AdomdInterop.QueryContext.GridResultsModeEnum.PercentInSeries

                        ShowPercentInSeriesDataFast(Me.GridQueryResults, Nothing)

                End Select
            End If

            ' Each new measure takes the exception flag, the min/max colors and the min/max values
            ' of its latest earlier match. New measures with no match keep the values a new
            ' QueryMeasure starts with.
            If Me.IsExceptionsDefined Then
                If Not Me.mvarPreviousQmeasures Is Nothing AndAlso Not Me.mvarPreviousQmeasures.Count <= 0 Then
                    For ii = 0 To Me.mvarQmeasures.Count - 1
                        For iii = Me.mvarPreviousQmeasures.Count - 1 To 0 Step -1
                            ' Measures are matched by UniqueNameDrillThrough. Exit For takes the
                            ' first match, which is the latest copy appended to the previous
                            ' list.
                            If Me.mvarQmeasures.Item(ii).UniqueNameDrillThrough = Me.mvarPreviousQmeasures.Item(iii).UniqueNameDrillThrough Then
                                Me.mvarQmeasures.Item(ii).IsExceptionDefined = Me.mvarPreviousQmeasures.Item(iii).IsExceptionDefined
                                Me.mvarQmeasures.Item(ii).MaximumBackColor = Me.mvarPreviousQmeasures.Item(iii).MaximumBackColor
                                Me.mvarQmeasures.Item(ii).MaximumForeColor = Me.mvarPreviousQmeasures.Item(iii).MaximumForeColor
                                Me.mvarQmeasures.Item(ii).MinimumBackColor = Me.mvarPreviousQmeasures.Item(iii).MinimumBackColor
                                Me.mvarQmeasures.Item(ii).MinimumForeColor = Me.mvarPreviousQmeasures.Item(iii).MinimumForeColor
                                Me.mvarQmeasures.Item(ii).MinimumValue = Me.mvarPreviousQmeasures.Item(iii).MinimumValue
                                Me.mvarQmeasures.Item(ii).MaximumValue = Me.mvarPreviousQmeasures.Item(iii).MaximumValue
                                Exit For
                            End If
                        Next
                    Next

                End If
                ' Exceptions are drawn again after the settings have been copied.
                DisplayFastExceptions(Me.GridQueryResults, True)

            End If

        Catch ex As Exception
            ' The error is reported with its message and source, then execution continues past the
            ' Try to EndUpdate and the cursor reset.
            MessageBox.Show(ex.Message, ex.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Closes a reader that is still open after an exception and disposes the command; the
            ' connection is left open.
            If Not dataReader Is Nothing AndAlso Not dataReader.IsClosed Then dataReader.Close()
            If Not cmd1 Is Nothing Then cmd1.Dispose()
        End Try

        GridQueryResults.EndUpdate()
        Cursor = Cursors.Default
        ' Also cleared here, so a call that failed in the Catch still counts as past the first
        ' pass.
        FirstPass = False
        ' Runs only with at least one row and one column past the fixed ones. With N records the
        ' grid has N + 2 rows (header, records, trailing row), so the rows figure shows N + 1 and
        ' the cells figure is (N + 1) times the data column count.
        If GridQueryResults.Rows.Count > 1 AndAlso GridQueryResults.Cols.Count > 1 Then
            FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS & (GridQueryResults.Rows.Count - 1).ToString & " ,"
            FormMain.MainForm.SBPanelProgress.Text = FormMain.MainForm.SBPanelProgress.Text & My.Resources.CubePlayerLocalization.STATUS_COLUMNS & (GridQueryResults.Cols.Count - 1).ToString & " ,"
            FormMain.MainForm.SBPanelProgress.Text = FormMain.MainForm.SBPanelProgress.Text & My.Resources.CubePlayerLocalization.STATUS_CELLS & ((GridQueryResults.Rows.Count - 1) * (GridQueryResults.Cols.Count - 1)).ToString
        End If

    End Sub

#End Region
#End Region
End Class

End Namespace
