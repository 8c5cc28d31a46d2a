' Builds a range analysis form over a static query result. Either constructor sizes and decorates
' the ribbon form and stores its table source. InitialiseControlState turns each numeric query
' measure into a RangeMeasureStatic, lists it in the RMSelectedMeasure menu and makes the first
' one active through that menu's Tag. InitialiseRangeAnalysis reads the active measure's values
' and caches them, with their descriptive statistics, on that measure. It then derives a reference
' value from the pressed parameter button and splits the data into lower and higher frequency
' ranges with a matching colour gradient. The failure flag it leaves tells InitialiseControlState
' whether to go on to auto-ranging and grid preparation.
Imports GarroTix.Controls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Math.Statistics
Imports GarroTix.Math.OlapFunctions.Expressions
Imports GarroTix.Common
Imports GarroTix.Utility
Imports GarroTix.Math
Imports GarroTix.Security
Imports GarroTix.CubePlayer.Viewer

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Preview
Imports C1.Win.C1Ribbon

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisViewStatic
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Set True only when InitialiseRangeAnalysis throws, and reset to False at its start.
    ''' InitialiseControlState reads it to skip OnRBAutoRange and PrepareRangeAnalysisGrid. The
    ''' guard exits in InitialiseRangeAnalysis leave it False, so those steps still run.
    ''' </summary>
    Private mvarRangeAnalysisFailed As Boolean

    Public Sub New(ByRef MyQueryTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource)

        MyBase.New()
        IsItFirstRun = True
        FormMain.MainForm.SetPanelStatus("Preparing the Range Analysis view, please wait...")

        ' The flag is True only across the InitializeComponent call and is cleared straight after
        ' it.
        mvarFirstPass = True

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The form gets a 50 pixel margin on every side of the primary working area. For example,
        ' a 1920x1040 area gives a 1820x940 form at (50, 50). Any exception here is swallowed so
        ' construction continues with the designer size.
        Try
            Me.StartPosition = FormStartPosition.CenterScreen
            Dim ScreenRectangle As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            Me.Size = New System.Drawing.Size(ScreenRectangle.Width - 100, ScreenRectangle.Height - 100)
            Me.Location = New System.Drawing.Point(50, 50)
        Catch ex As Exception
        End Try

        ' This overload stores only mvarQueryTableSource. QueryTableResult and
        ' CubePlayerResultsTableSource read mvarQueryStaticTableSource, which the other overload
        ' sets.
        mvarQueryTableSource = MyQueryTableSource
        'Add any initialization after the InitializeComponent() call.
        mvarFirstPass = False
        mvarPrepare = True

        TabMain.HideTabs = True
        TabMain.SelectedPageIndex = 0

        ' Opens the left tab control on its last page.
        TabLeft.SelectedPageIndex = TabLeft.SuperTabPages.Count - 1

        Me.Icon = FormMain.MainForm.Icon

        ButtonSelectBackColor.Text = "..."
        ButtonSelectForeColor.Text = "..."
        ButtonSelectFont.Text = "..."

        mvarReferenceValue = 0.0
        PanelRangeSettings.Enabled = False

        ' In C1FlexGrid's OwnerDraw mode, cells of this grid raise OwnerDrawCell for custom
        ' painting.
        GridRangeSelected.DrawMode = DrawModeEnum.OwnerDraw

        ' Image indexes point into the main form's shared image lists. If an index is out of range
        ' the exception is swallowed and the buttons keep no image.
        Try
            RBRun.LargeImage = FormMain.MainForm.ImageList32.Images(9)
            RBRun.SmallImage = FormMain.MainForm.ImageList16.Images(106)
            RBExportExcel.LargeImage = FormMain.MainForm.ImageList32.Images(30)
            RBExportExcel.SmallImage = FormMain.MainForm.ImageList16.Images(115)
        Catch ex As Exception
        End Try

        ' Reading ChartControl3D.Handle forces the chart's window handle to be created, so the
        ' tooltip can be bound to it here in the constructor.
        mvarChart3DTooltips = New Tooltips(ChartControl3D.Handle.ToInt32, "", True, 1000, True, _
                                           System.Drawing.Color.LightYellow, System.Drawing.Color.Black)

        ResetLocalization()

    End Sub

    ''' <summary>
    ''' Same setup as the other constructor, but the source is stored in mvarQueryStaticTableSource.
    ''' That field is the one every query property of this form reads through.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource)

        MyBase.New()
        IsItFirstRun = True
        FormMain.MainForm.SetPanelStatus("Preparing the Range Analysis view, please wait...")

        mvarFirstPass = True

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            Me.StartPosition = FormStartPosition.CenterScreen
            Dim ScreenRectangle As System.Drawing.Rectangle = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            Me.Size = New System.Drawing.Size(ScreenRectangle.Width - 100, ScreenRectangle.Height - 100)
            Me.Location = New System.Drawing.Point(50, 50)
        Catch ex As Exception
        End Try

        mvarQueryStaticTableSource = MyQueryTableSource

        'Add any initialization after the InitializeComponent() call.
        mvarFirstPass = False
        mvarPrepare = True

        TabMain.HideTabs = True
        TabMain.SelectedPageIndex = 0

        TabLeft.SelectedPageIndex = TabLeft.SuperTabPages.Count - 1

        Me.Icon = FormMain.MainForm.Icon

        ButtonSelectBackColor.Text = "..."
        ButtonSelectForeColor.Text = "..."
        ButtonSelectFont.Text = "..."

        mvarReferenceValue = 0.0
        PanelRangeSettings.Enabled = False

        GridRangeSelected.DrawMode = DrawModeEnum.OwnerDraw

        Try
            RBRun.LargeImage = FormMain.MainForm.ImageList32.Images(9)
            RBRun.SmallImage = FormMain.MainForm.ImageList16.Images(106)
            RBExportExcel.LargeImage = FormMain.MainForm.ImageList32.Images(30)
            RBExportExcel.SmallImage = FormMain.MainForm.ImageList16.Images(115)
        Catch ex As Exception
        End Try

        mvarChart3DTooltips = New Tooltips(ChartControl3D.Handle.ToInt32, "", True, 1000, True, _
                                           System.Drawing.Color.LightYellow, System.Drawing.Color.Black)

        ResetLocalization()

    End Sub

    ' <summary>
    ' Gets the Range Rows Collection
    ' </summary>
    Public ReadOnly Property RangeRowsStatic() As RangeRowsStatic
        Get
            ' Created lazily on first read, so callers never get Nothing and always share one
            ' collection per form.
            If mvarRangeRowsStatic Is Nothing Then _
                mvarRangeRowsStatic = New RangeRowsStatic
            Return mvarRangeRowsStatic
        End Get
    End Property

    ' <summary>
    ' Gets the Range Measures Collection
    ' </summary>
    Public ReadOnly Property RangeMeasuresStatic() As RangeMeasuresStatic
        Get
            ' Lazily created like RangeRowsStatic. InitialiseControlState adds one entry per
            ' numeric measure here.
            If mvarRangeMeasuresStatic Is Nothing Then _
                mvarRangeMeasuresStatic = New RangeMeasuresStatic
            Return mvarRangeMeasuresStatic
        End Get
    End Property

    ' <summary>
    ' Gets the Number of Fixed Rows on The Range Manager Grid
    ' </summary>
    Public ReadOnly Property FixedRowCount() As Integer
        Get
            Return mvarFixedRowCount
        End Get
    End Property

    ' <summary>
    ' Gets the Number of Fixed Columns on The Range Manager Grid
    ' </summary>
    Public ReadOnly Property FixedColumnCount() As Integer
        Get
            Return mvarFixedColumnCount
        End Get
    End Property

    ' <summary>
    ' Gets the Number of Rows on The Range Manager Grid
    ' </summary>
    Public ReadOnly Property RowCount() As Integer
        Get
            Return mvarRowCount
        End Get
    End Property

    ' <summary>
    ' Gets the Number of Columns on The Range Manager Grid
    ' </summary>
    Public ReadOnly Property ColumnCount() As Integer
        Get
            Return mvarColumnCount
        End Get
    End Property

    ' <summary>
    ' The CPLocal Query Table Source object
    ' </summary>

    Public ReadOnly Property QueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStaticResult
        Get
            ' Reads through CubePlayerResultsTableSource, so it throws if no static report source
            ' was stored.
            Return CubePlayerResultsTableSource.QueryStaticResult
        End Get
    End Property

    ' <summary>
    ' The CPLocal Query Table Source object
    ' </summary>

    Public ReadOnly Property CubePlayerResultsTableSource() As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource
        Get
            Return mvarQueryStaticTableSource
        End Get
    End Property

    ' <summary>
    ' Gets the active Range Measure
    ' </summary>

    Public ReadOnly Property RangeMeasureStatic() As RangeMeasureStatic
        Get
            ' The GetType comparison needs the exact type. A Tag holding any other type, even a
            ' derived one, yields Nothing instead of a cast error.
            If RMSelectedMeasure.Tag Is Nothing Then Return Nothing
            If Not RMSelectedMeasure.Tag.GetType Is GetType(RangeMeasureStatic) Then Return Nothing
            Return CType(RMSelectedMeasure.Tag, RangeMeasureStatic)
        End Get
    End Property

    ' <summary>
    ' Gets the active Range Measure Total or Detail Type
    ' </summary>

    Public ReadOnly Property CalculationMode() As Integer
        Get
            ' Select Case True takes the first pressed button in order. If both settings buttons
            ' are pressed the result is 1, and if neither is pressed it also falls back to 1.
            Select Case True
                Case RBRangeSettings1.Pressed
                    Return 1
                Case RBRangeSettings2.Pressed
                    Return 2
                Case Else
                    Return 1
            End Select
        End Get
    End Property

    ' <summary>
    ' Prepares all Variables and controls state based on the selected QueryTable Members
    ' </summary>

    Private Sub InitialiseControlState()
        ' Check that we have a query table
        If QueryTableResult Is Nothing Then Exit Sub
        ' A missing or empty measure collection leaves the menu, the collection and the grid
        ' untouched.
        If QueryTableResult.QueryMeasures Is Nothing Then Exit Sub
        If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Sub

        Dim RM As RangeMeasureStatic
        Dim RB As RibbonButton
        Dim QM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

        ' Set Default Icons
        RMSelectedMeasure.SmallImage = FormMain.MainForm.ImageList16Olap.Images.Item(30)

        ' Non-numeric measures are skipped. If none is numeric the menu Tag stays Nothing, and
        ' InitialiseRangeAnalysis then returns at its guard without setting the failure flag.
        For Each QM In QueryTableResult.QueryMeasures
            If QM.IsNumeric Then
                RM = New RangeMeasureStatic(QM)
                ' Add the RM to the collection
                RangeMeasuresStatic.Add(RM)
                ' Update the menu control
                RB = New RibbonButton(RM.Caption, FormMain.MainForm.ImageList16Olap.Images(30))
                ' Every menu button shares the OnSelectedMeasure handler. The button's Tag carries
                ' the RangeMeasureStatic it represents.
                AddHandler RB.Click, AddressOf OnSelectedMeasure
                RB.Tag = RM
                RMSelectedMeasure.Items.Add(RB)
                ' Either set current Range Measure as first measure in the list, or keep the active
                If RMSelectedMeasure.Tag Is Nothing Then
                    ' Only the first numeric measure becomes active. Any measure already in the
                    ' Tag is kept.
                    RMSelectedMeasure.Tag = RM
                    RMSelectedMeasure.Text = RM.Caption
                End If
            End If
        Next

        ' Called without MyGenerateRange, so the range is built here but not run. OnRBAutoRange is
        ' invoked explicitly below instead.
        InitialiseRangeAnalysis()
        If mvarRangeAnalysisFailed Then Exit Sub
        OnRBAutoRange(Nothing, EventArgs.Empty)
        PrepareRangeAnalysisGrid()

    End Sub

    ' <summary>
    ' Prepares the range logic for the analysis
    ' </summary>

    Private Sub InitialiseRangeAnalysis(Optional ByVal MyGenerateRange As Boolean = False)
        ' Cleared first so that a failure from an earlier call does not carry over.
        mvarRangeAnalysisFailed = False
        ' Check that we have a current range measure and a query table
        If RMSelectedMeasure.Tag Is Nothing Then Exit Sub
        If Not RMSelectedMeasure.Tag.GetType Is GetType(RangeMeasureStatic) Then Exit Sub
        If QueryTableResult Is Nothing Then Exit Sub

        Dim RM As RangeMeasureStatic
        Dim QM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim DataArray As Array = Nothing
        Dim DescriptiveStatistics As DescriptiveStatistics = Nothing
        Dim ColorArray As Color()
        ' Five lower and five higher segments are used when no segment button is pressed.
        Dim NumberOfLowerSegments As Integer = 5
        Dim NumberOfHigherSegments As Integer = 5
        Dim LowerGradient As Color()
        Dim HigherGradient As Color()

        Try
            RM = CType(RMSelectedMeasure.Tag, RangeMeasureStatic)
            QM = CType(RMSelectedMeasure.Tag, RangeMeasureStatic).QueryMeasure

            DataArray = Nothing
            DescriptiveStatistics = Nothing

            ' The measure's data and statistics are cached on the RangeMeasureStatic. Calling
            ' again for the same measure reuses them instead of querying again.
            DataArray = RM.Array
            DescriptiveStatistics = RM.DescriptiveStatistics

            If DataArray Is Nothing Then
                ' Fetched from the query result only when the measure has no cached array yet. The
                ' array is then stored back on the measure.
                DataArray = QueryTableResult.GetMeasureData(QM, CubePlayerResultsTableSource.GridQueryControl)
                RM.Array = DataArray
            End If
            If Not DataArray Is Nothing Then

                ' With fewer than three values nothing is updated. The labels keep their previous
                ' text and the failure flag stays False.
                If DataArray.Length >= 3 Then

                    If DescriptiveStatistics Is Nothing Then
                        ' Optimisation, creates a new DS only when the current measure has changed
                        DescriptiveStatistics = New DescriptiveStatistics
                        DescriptiveStatistics.SetData(DataArray)
                        RM.DescriptiveStatistics = DescriptiveStatistics
                    End If

                    RLMinimum.Text = "Min : " & FormatNumber(DescriptiveStatistics.Min, 4, TriState.True, TriState.False, TriState.True)
                    RLMaximum.Text = "Max : " & FormatNumber(DescriptiveStatistics.Max, 4, TriState.True, TriState.False, TriState.True)
                    RLAverage.Text = "Avg   : " & FormatNumber(DescriptiveStatistics.MeanAverage, 4, TriState.True, TriState.False, TriState.True)
                    RLStdDev.Text = "StdDev   : " & FormatNumber(DescriptiveStatistics.StdDev, 4, TriState.True, TriState.False, TriState.True)

                    ' Reset ReferenceValue
                    mvarReferenceValue = 0.0

                    ' Get the reference value from the current Flat Parameter setting menu item
                    Select Case True
                        Case RBParameters_Mean.Pressed
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Mean
                            RMParameters.Text = RBParameters_Mean.Text
                        Case RBParameters_Median.Pressed
                            mvarReferenceValue = DescriptiveStatistics.Median
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Median
                            RMParameters.Text = RBParameters_Median.Text
                        Case RBParameters_0315_Average.Pressed
                            ' The value becomes the mean times 0.315; with a mean of 200 the
                            ' reference value is 63.
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage * (1 - 0.685)
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_68_LOW
                            RMParameters.Text = RBParameters_0315_Average.Text
                        Case RBParameters_1685_Average.Pressed
                            ' With a mean of 200 the reference value is 337.
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage * 1.685
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_68_HIGH
                            RMParameters.Text = RBParameters_1685_Average.Text
                        Case RBParameters_005_Average.Pressed
                            ' The value becomes the mean times 0.05; with a mean of 200 it is 10.
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage * (1 - 0.95)
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_95_LOW
                            RMParameters.Text = RBParameters_005_Average.Text
                        Case RBParameters_195Average.Pressed
                            ' With a mean of 200 the reference value is 390.
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage * 1.95
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Average_95_HIGH
                            RMParameters.Text = RBParameters_195Average.Text
                        Case RBParameters_Average_STdDev.Pressed
                            ' With a mean of 200 and a standard deviation of 30 the reference
                            ' value is 170. The matching plus-one case below gives 230.
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage - DescriptiveStatistics.StdDev
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_1_LOW
                            RMParameters.Text = RBParameters_Average_STdDev.Text
                        Case RBParameters_Average_And_StdDev.Pressed
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage + DescriptiveStatistics.StdDev
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_1_HIGH
                            RMParameters.Text = RBParameters_Average_And_StdDev.Text
                        Case RBParameters_Average_3_StdDev.Pressed
                            ' With a mean of 200 and a standard deviation of 30 the reference
                            ' value is 110. The matching plus-three case below gives 290.
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage - (3.0 * DescriptiveStatistics.StdDev)
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_3_LOW
                            RMParameters.Text = RBParameters_Average_3_StdDev.Text
                        Case RBParameters_Average_And_3_StdDev.Pressed
                            mvarReferenceValue = DescriptiveStatistics.MeanAverage + (3.0 * DescriptiveStatistics.StdDev)
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.StdDev_3_HIGH
                            RMParameters.Text = RBParameters_Average_And_3_StdDev.Text
                        Case RBParameters_20_Maximum.Pressed
                            ' The four maximum-based options scale the maximum by 0.2, 0.4, 0.6 or
                            ' 0.8. For a maximum of 500 that gives 100, 200, 300 or 400.
                            mvarReferenceValue = 0.2 * DescriptiveStatistics.Max
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_20
                            RMParameters.Text = RBParameters_20_Maximum.Text
                        Case RBParameters_40_Maximum.Pressed
                            mvarReferenceValue = 0.4 * DescriptiveStatistics.Max
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_40
                            RMParameters.Text = RBParameters_40_Maximum.Text
                        Case RBParameters_60_Maximum.Pressed
                            mvarReferenceValue = 0.6 * DescriptiveStatistics.Max
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_60
                            RMParameters.Text = RBParameters_60_Maximum.Text
                        Case RBParameters_80_Maximum.Pressed
                            mvarReferenceValue = 0.8 * DescriptiveStatistics.Max
                            RM.BalanceValueType = RangeMeasureStatic.BalanceValueStaticTypeEnum.Max_80
                            RMParameters.Text = RBParameters_80_Maximum.Text
                    End Select

                    RLReferenceValue.Text = "Value : " & FormatNumber(mvarReferenceValue, 4, TriState.True, TriState.False, TriState.True)

                    ' Select the number of segments based on lower and higher segments menu option
                    ' Lower Segments
                    Select Case True
                        ' As with the parameters, the first pressed button wins and the default of
                        ' 5 stays when none is pressed.
                        Case RTBLASegments_5.Pressed
                            NumberOfLowerSegments = 5
                        Case RTBLASegments_10.Pressed
                            NumberOfLowerSegments = 10
                        Case RTBLASegments_15.Pressed
                            NumberOfLowerSegments = 15
                        Case RTBLASegments_20.Pressed
                            NumberOfLowerSegments = 20
                        Case RTBLASegments_25.Pressed
                            NumberOfLowerSegments = 25
                    End Select
                    ' Higher Segments
                    Select Case True
                        Case RTBHASegments_5.Pressed
                            NumberOfHigherSegments = 5
                        Case RTBHASegments_10.Pressed
                            NumberOfHigherSegments = 10
                        Case RTBHASegments_15.Pressed
                            NumberOfHigherSegments = 15
                        Case RTBHASegments_20.Pressed
                            NumberOfHigherSegments = 20
                        Case RTBHASegments_25.Pressed
                            NumberOfHigherSegments = 25
                    End Select

                    ' The chosen counts are kept on the measure alongside its statistics.
                    RM.LowSegments = NumberOfLowerSegments
                    RM.HighSegments = NumberOfHigherSegments

                    Dim rangeData(,) As Double
                    ' The data is split around mvarReferenceValue into the chosen counts of lower
                    ' and higher ranges.
                    rangeData = DescriptiveStatistics.GetSplittedFrequencyRanges(NumberOfLowerSegments, NumberOfHigherSegments, mvarReferenceValue)

                    ' A Nothing result exits quietly. The measure keeps its earlier RangeData and
                    ' colours, and the failure flag stays False.
                    If rangeData Is Nothing Then Exit Sub

                    RM.RangeData = rangeData

                    ' One colour slot per segment. The lower gradient runs from the low colour to
                    ' the reference colour, and the higher one runs from the reference colour to
                    ' the high colour.
                    ReDim LowerGradient(0 To NumberOfLowerSegments - 1)
                    ReDim HigherGradient(0 To NumberOfHigherSegments - 1)

                    CreateGradientColors(LowerGradient, RCPLAColor.Color, RCPReferenceColor.Color)
                    CreateGradientColors(HigherGradient, RCPReferenceColor.Color, RCPHAColor.Color)

                    RM.LowColor = RCPLAColor.Color
                    RM.HighColor = RCPHAColor.Color
                    RM.ReferenceColor = RCPReferenceColor.Color

                    If Not LowerGradient Is Nothing AndAlso Not HigherGradient Is Nothing Then
                        ' The combined array starts with room for just the lower colours. Both
                        ' gradients start at index 0, so lower index i lands at ColorArray(i).
                        ReDim ColorArray(0 To NumberOfLowerSegments - 1)
                        ' Add LowerGradient Items
                        Dim i As Integer
                        For i = LowerGradient.GetLowerBound(0) To LowerGradient.GetUpperBound(0)
                            ColorArray(i) = LowerGradient(i)
                        Next
                        ' Add HigherGradient Items
                        For i = HigherGradient.GetLowerBound(0) To HigherGradient.GetUpperBound(0)
                            ' Each higher colour grows the array by one and is placed at the new
                            ' end. With 5 lower and 10 higher segments, indexes 0 to 4 hold lower
                            ' colours and 5 to 14 hold higher ones, 15 in all.
                            ReDim Preserve ColorArray(0 To ColorArray.GetUpperBound(0) + 1)
                            ColorArray(ColorArray.GetUpperBound(0)) = HigherGradient(i)
                        Next
                        RM.RangeColors = ColorArray
                    End If

                    ' Refresh the grid contents if requested
                    If MyGenerateRange = True Then
                        OnRBAutoRange(Nothing, EventArgs.Empty)
                        ' Run comes after auto-range, so it sees the ranges auto-range has just
                        ' set.
                        OnRBRun(Nothing, EventArgs.Empty)
                    End If

                End If

            End If

        Catch ex As Exception
            ' the failure is recorded for the caller
            mvarRangeAnalysisFailed = True
        End Try

    End Sub

End Class
End Namespace
