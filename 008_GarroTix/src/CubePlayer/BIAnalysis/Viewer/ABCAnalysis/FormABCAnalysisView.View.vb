' The view's start, state and measure selection, as StaticFormABCAnalysisView.View.vb has them for a
' static report; here the source is a query's CubePlayerResultsTableSource.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Math.Statistics
Imports GarroTix.CubePlayer.Viewer

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class FormABCAnalysisView

    Public Sub New(ByRef MyQueryTableSource As CubePlayerResultsTableSource)
        MyBase.New()
        ' True while InitializeComponent runs, so handlers raised by the designer setup can tell.
        mvarFirstPass = True

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Sizes the form to the primary screen's working area less 100 pixels each way and places
        ' it 50 pixels from the corner, so a 1920 by 1040 working area gives a 1820 by 940 form
        ' with a 50-pixel margin on every side. Any failure here is swallowed, and the form keeps
        ' its designer size.
        Try
            Me.StartPosition = FormStartPosition.CenterScreen
            Dim MyRectangleSmall As Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea
            Me.Size = New Drawing.Size(MyRectangleSmall.Width - 100, MyRectangleSmall.Height - 100)
            Me.Location = New Drawing.Point(50, 50)
        Catch ex As Exception
        End Try

        ' Stored before anything reads it. QueryTableResult and CubePlayerResultsTableSource both
        ' return this field, and QueryTableResult gives Nothing while it is Nothing, which every
        ' method below checks.
        mvarQueryTableSource = MyQueryTableSource

        ' From here on, handlers see mvarFirstPass as False, so they act as on user input rather
        ' than designer setup.
        mvarFirstPass = False
        mvarPrepare = True
        Me.TabMain.SelectedPageIndex = 0
        ' Opens the left tab strip on its last page, whichever page that is once the designer
        ' pages are loaded.
        Me.TabLeft.SelectedPageIndex = Me.TabLeft.SuperTabPages.Count - 1
        Me.Icon = FormMain.MainForm.Icon

        ' -1 means no 3D chart cell is under the mouse yet.
        mvarGraph3DMouseRow = -1
        ' Both coordinates start at -1 together, so a caller can test either one for the no-cell
        ' case.
        mvarGraph3DMouseColumn = -1
        Me.ButtonSelectBackColor.Text = "..."
        Me.ButtonSelectForeColor.Text = "..."
        Me.ButtonSelectFont.Text = "..."
        ' Owner draw lets the grid's draw handler paint bars from the column UserData scales and
        ' cell UserData values that FillSegmentGrid stores.
        Me.GridSegmentData.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw

        ' Ribbon images are taken by index from the main form's image lists. A failure is
        ' swallowed, so the form still opens without these icons.
        Try
            Me.RBRun.LargeImage = FormMain.MainForm.ImageList32.Images(9)
            Me.RBRun.SmallImage = FormMain.MainForm.ImageList16.Images(106)
            Me.RBExportExcel.LargeImage = FormMain.MainForm.ImageList32.Images(30)
            Me.RBExportExcel.SmallImage = FormMain.MainForm.ImageList16.Images(115)
        Catch ex As Exception
        End Try

        ' The tooltip helper is bound to the 3D chart's window handle. Reading Handle makes
        ' WinForms create the chart's handle if it does not exist yet.
        mvarChart3DTooltips = New GarroTix.Common.Tooltips(Me.ChartControl3D.Handle.ToInt32, "", True, 1000, True, Color.LightYellow, Color.Black)

        ' Also resets RMSelectedMeasure.Text to "Measure". InitialiseControlState later replaces
        ' it with the first numeric measure's caption.
        ResetLocalization()
    End Sub

    ''' <summary>
    ''' Created on first use, so the Add calls in InitialiseControlState never meet Nothing.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisMeasures() As ABCAnalysisMeasures
        Get
            If mvarABCAnalysisMeasures Is Nothing Then mvarABCAnalysisMeasures = New ABCAnalysisMeasures
            Return mvarABCAnalysisMeasures
        End Get
    End Property

    Public ReadOnly Property FixedRowCount() As Integer
        Get
            Return mvarFixedRowCount
        End Get
    End Property

    Public ReadOnly Property FixedColumnCount() As Integer
        Get
            Return mvarFixedColumnCount
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            Return mvarRowCount
        End Get
    End Property

    Public ReadOnly Property ColumnCount() As Integer
        Get
            Return mvarColumnCount
        End Get
    End Property

    Public ReadOnly Property QueryTableResult() As QueryContext.QueryTableResult
        Get
            ' With no source there is no result, and callers treat Nothing as "nothing to
            ' analyse".
            If mvarQueryTableSource Is Nothing Then Return Nothing
            Return mvarQueryTableSource.QueryTableResult
        End Get
    End Property

    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerResultsTableSource
        Get
            Return mvarQueryTableSource
        End Get
    End Property

    ''' <summary>The measure chosen in the ribbon menu; Nothing before one is chosen.</summary>
    Public ReadOnly Property ABCAnalysisMeasure() As ABCAnalysisMeasure
        Get
            ' GetType compares exact types, so a Tag holding a subclass of ABCAnalysisMeasure, or
            ' any other object, also yields Nothing.
            If Me.RMSelectedMeasure.Tag Is Nothing Then Return Nothing
            If Me.RMSelectedMeasure.Tag.GetType() Is GetType(ABCAnalysisMeasure) = False Then Return Nothing
            Return Me.RMSelectedMeasure.Tag
        End Get
    End Property

    Public ReadOnly Property Graph3DMouseRow() As Integer
        Get
            Return mvarGraph3DMouseRow
        End Get
    End Property

    Public ReadOnly Property Graph3DMouseColumn() As Integer
        Get
            Return mvarGraph3DMouseColumn
        End Get
    End Property

    ''' <summary>
    ''' One menu entry per numeric measure, the first one selected, then the child views.
    ''' </summary>
    Private Sub InitialiseControlState()
        ' With no result, no measure list or an empty list, the menu stays empty and no child
        ' views are created.
        If QueryTableResult Is Nothing Then Return
        If QueryTableResult.QueryMeasures Is Nothing Then Return
        If QueryTableResult.QueryMeasures.Count <= 0 Then Return

        Me.RMSelectedMeasure.SmallImage = FormMain.MainForm.ImageList16Olap.Images(30)
        Dim MyMeasureControl As ABCAnalysisMeasure
        Dim MyRibbonButton As C1.Win.C1Ribbon.RibbonButton
        ' Only numeric measures get a menu entry and an ABCAnalysisMeasure. For measures Name
        ' (text), Sales and Cost, the menu lists Sales and Cost, and Sales is selected because the
        ' menu Tag is set only while it is still empty.
        For Each MyQueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
            If MyQueryMeasure.IsNumeric = True Then
                MyMeasureControl = New ABCAnalysisMeasure(MyQueryMeasure)
                MyMeasureControl.Init()
                ABCAnalysisMeasures.Add(MyMeasureControl)
                MyRibbonButton = New C1.Win.C1Ribbon.RibbonButton(MyMeasureControl.Caption, FormMain.MainForm.ImageList16Olap.Images(30))
                ' Each button carries its measure in Tag, and clicks are handled by
                ' OnSelectedMeasure.
                AddHandler MyRibbonButton.Click, AddressOf OnSelectedMeasure
                MyRibbonButton.Tag = MyMeasureControl
                Me.RMSelectedMeasure.Items.Add(MyRibbonButton)
                If Me.RMSelectedMeasure.Tag Is Nothing Then
                    Me.RMSelectedMeasure.Tag = MyMeasureControl
                    Me.RMSelectedMeasure.Text = MyMeasureControl.Caption
                End If
            End If
        Next

        Try
            ' When no measure is numeric, no child views are built. InitialiseDistribution below
            ' then stops at its own guard.
            If Me.ABCAnalysisMeasure Is Nothing Then Exit Sub

            PrepareSegmentGrid()

            ' SimulationSource must exist before InitialiseDistribution runs, because that method
            ' calls its InitialiseControlState again without a null check inside its Try.
            Me.SimulationSource = New SimulationSource
            Me.SimulationSource.InitialiseControlState(Me.ABCAnalysisMeasure)
            Me.SimulationSource.Dock = DockStyle.Fill
            Me.STPSimulationSource.Controls.Add(Me.SimulationSource)

            ' The six child views form three table and graph pairs: plain ABC, expected and found.
            ' Each pair is docked to fill its own page.
            Me.ABCAnalysisTableSource = New ABCAnalysisTableSource
            Me.ABCAnalysisTableSource.ShowHeaders = True
            Me.ABCAnalysisTableSource.Caption = "ABC"
            Me.ABCAnalysisTableSource.Dock = DockStyle.Fill
            Me.SPABCTable.Controls.Add(Me.ABCAnalysisTableSource)

            Me.ABCAnalysisGraph2DSourceSegments = New ABCAnalysisGraph2DSourceSegments
            Me.ABCAnalysisGraph2DSourceSegments.ShowHeaders = True
            Me.ABCAnalysisGraph2DSourceSegments.Caption = "ABC"
            Me.ABCAnalysisGraph2DSourceSegments.Dock = DockStyle.Fill
            Me.SPABCGraph2D.Controls.Add(Me.ABCAnalysisGraph2DSourceSegments)

            Me.ABCAnalysisTableExpectedSource = New ABCAnalysisTableExpectedSource
            Me.ABCAnalysisTableExpectedSource.ShowHeaders = True
            Me.ABCAnalysisTableExpectedSource.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.ABCAnalysisTableExpectedSource.Dock = DockStyle.Fill
            Me.SPABCExpectedTable.Controls.Add(Me.ABCAnalysisTableExpectedSource)

            Me.ABCAnalysisGraph2DSourceSegmentsExpected = New ABCAnalysisGraph2DSourceSegmentsExpected
            Me.ABCAnalysisGraph2DSourceSegmentsExpected.ShowHeaders = True
            Me.ABCAnalysisGraph2DSourceSegmentsExpected.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.ABCAnalysisGraph2DSourceSegmentsExpected.Dock = DockStyle.Fill
            Me.SPABCExpectedGraph2D.Controls.Add(Me.ABCAnalysisGraph2DSourceSegmentsExpected)

            Me.ABCAnalysisTableFoundSource = New ABCAnalysisTableFoundSource
            Me.ABCAnalysisTableFoundSource.ShowHeaders = True
            Me.ABCAnalysisTableFoundSource.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND
            Me.ABCAnalysisTableFoundSource.Dock = DockStyle.Fill
            Me.SPABCFoundTable.Controls.Add(Me.ABCAnalysisTableFoundSource)

            Me.ABCAnalysisGraph2DSourceSegmentsFound = New ABCAnalysisGraph2DSourceSegmentsFound
            Me.ABCAnalysisGraph2DSourceSegmentsFound.ShowHeaders = True
            Me.ABCAnalysisGraph2DSourceSegmentsFound.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND
            Me.ABCAnalysisGraph2DSourceSegmentsFound.Dock = DockStyle.Fill
            Me.SPABCFoundGraph2D.Controls.Add(Me.ABCAnalysisGraph2DSourceSegmentsFound)
        Catch ex As Exception
        End Try
        ' Runs after the Try, so a failure while building the child views still leads to a
        ' distribution attempt. That attempt reports its own errors in a message box.
        InitialiseDistribution()
    End Sub

    ''' <summary>
    ''' Reads the selected measure's values and statistics (cached on the measure), shows them,
    ''' and with MyPrepareGrid rebuilds the distribution grid and 3D graph; then runs the analysis.
    ''' </summary>
    Private Sub InitialiseDistribution(Optional ByVal MyPrepareGrid As Boolean = True)
        ' The measure and the result are both needed, because the data is read from the result's
        ' grid for the measure.
        If Me.ABCAnalysisMeasure Is Nothing Then Exit Sub
        If QueryTableResult Is Nothing Then Exit Sub

        Try
            Dim MyABCAnalysisMeasure As ABCAnalysisMeasure = Me.ABCAnalysisMeasure
            Dim MyArray As System.Array = MyABCAnalysisMeasure.Array
            Dim MyDescriptiveStatistics As DescriptiveStatistics = MyABCAnalysisMeasure.DescriptiveStatistics

            ' The raw values and the statistics are cached on the measure. The query grid is read
            ' and the statistics computed only the first time a measure is shown, and later
            ' switches back to it reuse both.
            If MyArray Is Nothing Then
                MyArray = QueryTableResult.GetMeasureData(MyABCAnalysisMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl)
                MyABCAnalysisMeasure.Array = MyArray
            End If
            If MyArray Is Nothing Then Exit Sub
            ' No data, or an empty array, leaves the labels as ResetLocalization set them, and the
            ' analysis is not run.
            If MyArray.Length <= 0 Then Exit Sub
            If MyDescriptiveStatistics Is Nothing Then
                MyDescriptiveStatistics = New DescriptiveStatistics
                MyDescriptiveStatistics.SetData(MyArray)
                MyABCAnalysisMeasure.DescriptiveStatistics = MyDescriptiveStatistics
            End If

            ' Four decimals, a leading zero, a minus sign instead of parentheses, and digit
            ' grouping. For example, 1234.5 shows as "1,234.5000", with separators taken from the
            ' current culture.
            Me.RLMinimum.Text = "Minimum : " & FormatNumber(MyDescriptiveStatistics.Min, 4, TriState.True, TriState.False, TriState.True)
            Me.RLMaximum.Text = "Maximum : " & FormatNumber(MyDescriptiveStatistics.Max, 4, TriState.True, TriState.False, TriState.True)
            Me.RLAverage.Text = "Average   : " & FormatNumber(MyDescriptiveStatistics.MeanAverage, 4, TriState.True, TriState.False, TriState.True)
            Me.RLStdDev.Text = "StdDev   : " & FormatNumber(MyDescriptiveStatistics.StdDev, 4, TriState.True, TriState.False, TriState.True)
            Me.RLReferenceValue.Text = "Sum : " & FormatNumber(MyDescriptiveStatistics.Sum, 4, TriState.True, TriState.False, TriState.True)

            ' Keeps the simulation page in step with the measure now selected.
            Me.SimulationSource.InitialiseControlState(MyABCAnalysisMeasure)

            ' Passing False skips rebuilding the distribution grid and 3D graph and clearing the
            ' axis controls, but the analysis below still runs again.
            If MyPrepareGrid = True Then
                PrepareDistibutionGrid()
                PrepareGraph3D()
                ClearAxisControls(True, True)
            End If
            ' Calls the Run button's handler directly, with Nothing as sender, so every
            ' distribution refresh ends with a fresh analysis.
            OnRBRun(Nothing, System.EventArgs.Empty)
        Catch ex As Exception
            ' Any error in reading, statistics or preparation is shown to the user instead of
            ' being thrown to the caller.
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the measure's cells from the query grid into GridQueryResults, gathering the ABC
    ''' cells, then sorts them and computes the summary.
    ''' </summary>
    Private Sub PrepareDistibutionGrid()
        Try
            ' The grid is cleared before the guards, so an early exit leaves an empty grid rather
            ' than the previous measure's cells.
            QueryContext.GridHelperClass.ClearGrid(Me.GridQueryResults)
            QueryContext.GridHelperClass.ClearGridStyles(Me.GridQueryResults)
            Me.GridQueryResults.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
            Me.GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue

            If Me.ABCAnalysisMeasure Is Nothing Then Exit Sub
            If Me.ABCAnalysisMeasure.Array Is Nothing Then Exit Sub
            If Me.ABCAnalysisMeasure.DescriptiveStatistics Is Nothing Then Exit Sub
            If Me.ABCAnalysisMeasure.QueryMeasure Is Nothing Then Exit Sub
            ' The cell list is emptied before refilling, so switching measures or refreshing does
            ' not stack old cells onto new ones.
            Me.ABCAnalysisMeasure.ABCAnalysisCells.Clear()
            ' The display mode picks the fill routine. Fast and Personalized share one routine,
            ' and any other mode fills nothing, leaving the cell list empty.
            Select Case QueryTableResult.DisplayMode
                Case QueryContext.DisplayModeEnum.Fast, QueryContext.DisplayModeEnum.Personalized
                    PrepareDistibutionGridFast(Me.ABCAnalysisMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl, Me.GridQueryResults)
                Case QueryContext.DisplayModeEnum.Full
                    PrepareDistibutionGridFull(Me.ABCAnalysisMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl, Me.GridQueryResults)
            End Select

            ' Sorting and the summary run only when cells were gathered. Segment lists built later
            ' by SegmentCells keep this sorted order.
            If Me.ABCAnalysisMeasure.ABCAnalysisCells.Count > 0 Then
                Me.ABCAnalysisMeasure.ABCAnalysisCells.Sort(New ABCAnalysisCellComparer())
                Me.ABCAnalysisMeasure.PrepareABCSummary()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A click on a result cell coloured with a segment style lists that segment's cells in the
    ''' segment grid and graph, as a click on the 3D graph does.
    ''' </summary>
    Private Sub OnGridQueryResultsMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults.MouseUp
        Dim MyRow As Integer = GridQueryResults.MouseRow
        Dim MyCol As Integer = GridQueryResults.MouseCol
        ' MouseRow and MouseCol are -1 outside the cells. Those values, like header cells, fail
        ' these checks.
        If MyRow < GridQueryResults.Rows.Fixed OrElse MyCol < GridQueryResults.Cols.Fixed Then Exit Sub
        If Me.ABCAnalysisMeasure Is Nothing Then Exit Sub
        ' The cell's style name alone decides the segment. Cells without one of the segment styles
        ' yield an empty list.
        Dim MyStyle As C1.Win.C1FlexGrid.CellStyle = GridQueryResults.GetCellStyle(MyRow, MyCol)
        If MyStyle Is Nothing Then Exit Sub
        Dim MySegmentCells As ABCAnalysisCells = SegmentCells(MyStyle.Name)
        ' Cleared even when the segment has no cells, so a click on an unsegmented cell empties
        ' the segment views.
        ClearAxisControls(True, True)
        If MySegmentCells.Count > 0 Then
            ' The title uses the style name's first letter, so "CStyle" gives "C Segment".
            Dim MyTitle As String = MyStyle.Name.Substring(0, 1) & " Segment"
            PrepareAxisXGraph(MySegmentCells, MyTitle)
            PrepareAxisXGrid(MySegmentCells, MyTitle)
        End If
    End Sub

    ''' <summary>
    ''' The selected measure's cells in the segment of a style name ("AStyle" to "FStyle"), read
    ''' from the segment field of the pressed analysis button. Other names give no cells.
    ''' </summary>
    Private Function SegmentCells(ByVal MyStyleName As String) As ABCAnalysisCells
        Dim MyCells As New ABCAnalysisCells
        Dim MySegment As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        Select Case MyStyleName
            Case "AStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.A
            Case "BStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.B
            Case "CStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.C
            Case "DStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.D
            Case "EStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.E
            Case "FStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.F
            ' Any other name returns the empty list before the cells are scanned.
            Case Else : Return MyCells
        End Select
        For Each MyCell As ABCAnalysisCell In Me.ABCAnalysisMeasure.ABCAnalysisCells
            ' Select Case True takes the first pressed button, in the order ABC, expected, found.
            ' If none is pressed, no cell is added.
            Select Case True
                Case Me.RTBAnalysisABC.Pressed
                    If MyCell.SegmentType = MySegment Then MyCells.Add(MyCell)
                Case Me.RTBAnalysisABCExpected.Pressed
                    If MyCell.ExpectedSegmentType = MySegment Then MyCells.Add(MyCell)
                Case Me.RTBAnalysisABCFound.Pressed
                    If MyCell.FoundSegmentType = MySegment Then MyCells.Add(MyCell)
            End Select
        Next
        Return MyCells
    End Function

    ''' <summary>
    ''' Lists the cells in GridSegmentData: number, caption, value, share of the cells' total and
    ''' running share. Each column's UserData holds the bar scale the owner-draw handler reads.
    ''' </summary>
    Private Sub PrepareAxisXGrid(ByRef MyABCAnalysisCells As ABCAnalysisCells, ByVal MyHeader As String)
        ' Captions and values are gathered in the cells' own order, so row numbers in the grid
        ' follow that order.
        Dim MyCaptions As New List(Of String)
        Dim MyValues As New List(Of Double)
        For Each MyCell As ABCAnalysisCell In MyABCAnalysisCells
            MyCaptions.Add(MyCell.Caption)
            MyValues.Add(MyCell.Value)
        Next
        Dim MyFormat As String = ""
        ' The value column uses the measure's format string. When that is empty, FillSegmentGrid
        ' falls back to "n".
        If Me.ABCAnalysisMeasure IsNot Nothing AndAlso Me.ABCAnalysisMeasure.QueryMeasure IsNot Nothing Then MyFormat = Me.ABCAnalysisMeasure.QueryMeasure.FormatString
        FillSegmentGrid(Me.GridSegmentData, MyCaptions, MyValues, MyHeader, MyFormat)
        ' Tag keeps the listed cells with the grid, for code that reads the grid later.
        Me.GridSegmentData.Tag = MyABCAnalysisCells
    End Sub

    ''' <summary>
    ''' Fills a segment grid: two header rows (MyHeader merged over the columns, then the column
    ''' names) and one row per value with its number, caption, value, percentage of the total and
    ''' cumulative percentage.
    ''' </summary>
    Friend Shared Sub FillSegmentGrid(ByVal MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyCaptions As List(Of String), ByVal MyValues As List(Of Double), ByVal MyHeader As String, ByVal MyFormat As String)
        With MyGrid
            ' Redraw is off while the grid is cleared and refilled, so it repaints once at the end
            ' instead of after each change.
            .Redraw = False
            .Clear()
            .Styles.Clear()
            .Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)

            Dim MyStyleFixed As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("FixedRow")
            MyStyleFixed.BackColor = Color.DarkBlue
            MyStyleFixed.ForeColor = Color.White
            MyStyleFixed.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            Dim MyStyleValue As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("ValueCol")
            MyStyleValue.Format = If(String.IsNullOrEmpty(MyFormat), "n", MyFormat)
            MyStyleValue.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            Dim MyStylePercentage As C1.Win.C1FlexGrid.CellStyle = .Styles.Add("PercentageCol")
            MyStylePercentage.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

            ' Two header rows plus one row per value, so three values give five rows. Column 0 is
            ' fixed and holds the row number.
            .Rows.Count = 2 + MyValues.Count
            .Cols.Count = 5
            .Rows.Fixed = 2
            .Cols.Fixed = 1
            .Rows(0).Style = MyStyleFixed
            .Rows(1).Style = MyStyleFixed
            .Cols(FIELD_VALUE).Style = MyStyleValue
            .Cols(FIELD_PERCENTAGE).Style = MyStylePercentage
            .Cols(FIELD_CUMULATIVE).Style = MyStylePercentage
            ' Every column from the members column to the cumulative column gets the same header
            ' text. With free merging on row 0, these equal neighbouring cells show as one banner.
            For MyCol As Integer = FIELD_X_AXIS To FIELD_CUMULATIVE
                .SetData(0, MyCol, MyHeader)
            Next
            .SetData(1, FIELD_NUMBER, "No")
            .SetData(1, FIELD_X_AXIS, "Members")
            .SetData(1, FIELD_VALUE, "Value")
            .SetData(1, FIELD_PERCENTAGE, "Percent")
            .SetData(1, FIELD_CUMULATIVE, "Cumulative")
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
            .Rows(0).AllowMerging = True

            Dim MyTotal As Double = 0
            ' MyMax starts at 0, so when every value is zero or negative it stays 0, and the value
            ' column gets no bar scale.
            Dim MyMax As Double = 0
            For Each MyValue As Double In MyValues
                MyTotal += MyValue
                MyMax = Math.Max(MyMax, MyValue)
            Next
            Dim MyRunning As Double = 0
            ' For values 50, 30 and 20 the total is 100. The percentages are 50, 30 and 20, and
            ' the cumulative figures are 50, 80 and 100. When the total is 0, every row shows
            ' 0.00% rather than dividing by zero.
            For MyIndex As Integer = 0 To MyValues.Count - 1
                Dim MyRow As Integer = MyIndex + 2
                Dim MyPercentage As Double = 0
                MyRunning += MyValues(MyIndex)
                Dim MyCumulative As Double = 0
                If MyTotal <> 0 Then
                    MyPercentage = 100 * MyValues(MyIndex) / MyTotal
                    MyCumulative = 100 * MyRunning / MyTotal
                End If
                ' Numbers are 1-based, while data rows start at 2 below the two header rows.
                .SetData(MyRow, FIELD_NUMBER, MyIndex + 1)
                .SetData(MyRow, FIELD_X_AXIS, MyCaptions(MyIndex))
                .SetData(MyRow, FIELD_VALUE, MyValues(MyIndex))
                ' Cell UserData holds the raw number, so bars are drawn from the value rather than
                ' from the formatted text. The percentage columns show two decimals followed by
                ' "%".
                .SetUserData(MyRow, FIELD_VALUE, MyValues(MyIndex))
                .SetData(MyRow, FIELD_PERCENTAGE, FormatNumber(MyPercentage, 2, TriState.True, TriState.False, TriState.True) & "%")
                .SetUserData(MyRow, FIELD_PERCENTAGE, MyPercentage)
                .SetData(MyRow, FIELD_CUMULATIVE, FormatNumber(MyCumulative, 2, TriState.True, TriState.False, TriState.True) & "%")
                .SetUserData(MyRow, FIELD_CUMULATIVE, MyCumulative)
            Next
            ' The bar scales: the largest value, and 100 for both percentage columns. A zero scale
            ' is left unset, so those bars are not drawn.
            If MyMax > 0 Then .Cols(FIELD_VALUE).UserData = MyMax Else .Cols(FIELD_VALUE).UserData = Nothing
            .Cols(FIELD_PERCENTAGE).UserData = 100.0
            .Cols(FIELD_CUMULATIVE).UserData = 100.0
            ' Columns are sized after all data is in place, so widths fit the longest caption and
            ' formatted number.
            For MyCol As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(MyCol)
            Next
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Empty text sets the progress bar to 0, and any other text sets it to 50 as a busy mark.
    ''' Refresh repaints the status bar at once, so the text appears even while long work holds the
    ''' UI thread.
    ''' </summary>
    Friend Sub SetPanelStatus(Optional ByVal MyText As String = "")
        Me.SBPanelStatus.Text = MyText
        If Me.SBPanelStatus.Text = "" Then
            Me.SBPanelProgressBar.Value = 0
        Else
            Me.SBPanelProgressBar.Value = 50
        End If
        Me.CPStatusbar.Refresh()
    End Sub

    ''' <summary>
    ''' Errors here are swallowed, so a missing resource leaves the designer texts in place.
    ''' </summary>
    Private Sub ResetLocalization()
        Try
            Me.RibbonTab1.Text = My.Resources.CubePlayerLocalization.ELEMENT_HOME
            ' Replace removes every period from the resource text, so a caption such as "Run..."
            ' shows as "Run".
            Me.RibbonGroup1.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_SELECT, ".", "")
            Me.RMSelectedMeasure.Text = "Measure"
            Me.RMAnalysisType.Text = My.Resources.CubePlayerLocalization.Z00039_ANALYSIS_TYPE
            Me.RTBAnalysisABC.Text = "ABC"
            Me.RTBAnalysisABCExpected.Text = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.RTBAnalysisABCFound.Text = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND
            Me.RibbonGroup2.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            Me.RBRun.Text = Replace(My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN, ".", "")
            Me.RGExport.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_EXPORT
            Me.RBExportExcel.Text = "Excel"
            ' Bare captions only. InitialiseDistribution later rewrites these labels with the
            ' measure's formatted statistics.
            Me.RLMinimum.Text = "Minimum"
            Me.RLMaximum.Text = "Maximum"
            Me.RLAverage.Text = "Average"
            Me.SuperTabPage6.Title = My.Resources.CubePlayerLocalization.Z00039_SEGMENT_DATA
            Me.SuperTabPage5.Title = My.Resources.CubePlayerLocalization.Z00039_SEGMENT_GRAPH
            Me.SuperTabPage1.Title = My.Resources.CubePlayerLocalization.Z00039_SEGMENT_STYLES
            Me.ButtonApplyRange.Text = My.Resources.CubePlayerLocalization.Z00038_APPLY
            Me.LabelMinForeColor.Text = My.Resources.CubePlayerLocalization.Z00037_FORECOLOR
            Me.LabelMinBackColor.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR
            Me.LabelMinFont.Text = My.Resources.CubePlayerLocalization.Z00037_FONT
            Me.CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS
            Me.STPSimulationSource.Title = My.Resources.CubePlayerLocalization.ELEMENT_SIMULATION
            Me.SuperTabPage3.Title = My.Resources.CubePlayerLocalization.Z00035_TABLE
            Me.GBAvailableStyles.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            Me.SuperTabPage4.Title = My.Resources.CubePlayerLocalization.Z00038_GRAPH_3D
            Me.CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH
            Me.SuperTabPage7.Title = "ABC"
            Me.SuperTabPage2.Title = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.SPGABCFound.Title = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
