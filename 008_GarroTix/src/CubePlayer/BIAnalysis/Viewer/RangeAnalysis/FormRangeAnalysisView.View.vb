' Builds the Range Analysis window over a cube query result or a static report table, and turns
' one numeric measure at a time into low and high value segments with matching colours. Both
' constructors size the form, set ribbon images and tooltips, and keep the source that
' QueryTableResult later reads. InitialiseControlState lists the numeric measures as ribbon
' buttons and picks the first one. It then calls InitialiseRangeAnalysis, which fetches and caches
' that measure's values and statistics, derives a reference value from the pressed parameter
' button, and stores segment data and colours on the RangeMeasure. Auto range and grid preparation
' run only when that step has not flagged a failure.
Imports System.Data.OleDb
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Controls.MSOlap80.CubesPlayerDimensionTreeView
Imports GarroTix.Controls.MSOlap80.DockingManager
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Math.Statistics
Imports GarroTix.ReportingServices
Imports GarroTixCommonErrorInfo
Imports GarroTix.Traces
Imports GarroTix.Utility.ViewLocalization
Imports CubePlayer.CanalyzerCube.ADOMDCube
Imports GarroTix.Utility

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Public Class FormRangeAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Cleared at the start of every InitialiseRangeAnalysis call and set only when that call
    ''' throws, so an early return (no selection, too few values) leaves it False;
    ''' InitialiseControlState reads it to skip auto range and grid preparation.
    ''' </summary>
    Private mvarRangeAnalysisFailed As Boolean

#Region "Constructor"


    ''' <summary>
    ''' Creates a new instance of the Range Analysis window. This constructor
    ''' position the window according to the screen resolution, initializes
    ''' the window properties, and call the method to create the range analysis
    ''' default data after the Range Analysis window receives the CubePlayerResultsTableSource.
    ''' </summary>
    ''' <param name="MyQueryTableSource">Contains all results after executing a cube
    ''' query. Used to create the Range Analysis data.</param>
    Public Sub New(ByRef MyQueryTableSource As CubePlayerResultsTableSource)

        ' Shows the localized preparing message on the main form's status panel before the slower
        ' initialization below starts.
        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.Z00102_RA_VIEW)

        ' The flag is True only while the designer code runs and is cleared right after the source
        ' is stored.
        mvarFirstPass = True
        InitializeComponent()

        ' The window fills the primary screen's working area less 100 pixels in each dimension at
        ' offset 50,50, giving a 50 pixel margin per side; a 1920x1040 area gives 1820x940. Any
        ' failure keeps the designer size.
        Try
            Me.StartPosition = FormStartPosition.CenterScreen
            Dim resolution As Rectangle = Screen.PrimaryScreen.WorkingArea
            Me.Size = New Size(resolution.Width - 100, resolution.Height - 100)
            Me.Location = New System.Drawing.Point(50, 50)
        Catch xx As Exception

        End Try

        ' Every later data access goes through this field via the CubePlayerResultsTableSource and
        ' QueryTableResult properties.
        mvarQueryTableSource = MyQueryTableSource
        mvarFirstPass = False

        mvarPrepare = True

        ' TabMain is driven from code with its headers hidden and starts on its first page, while
        ' TabLeft opens on its last page.
        TabMain.HideTabs = True
        TabMain.SelectedPageIndex = 0
        TabLeft.SelectedPageIndex = TabLeft.SuperTabPages.Count - 1

        Me.Icon = GarroTix.CubePlayer.Viewer.FormMain.MainForm.Icon

        ButtonSelectBackColor.Text = "..."
        ButtonSelectForeColor.Text = "..."
        ButtonSelectFont.Text = "..."

        ' Starts at zero until InitialiseRangeAnalysis derives a value from the selected measure's
        ' statistics.
        mvarReferenceValue = 0

        ' The range settings panel stays disabled from construction.
        PanelRangeSettings.Enabled = False

        ' With owner draw on, the grid's cells are painted through its owner-draw event rather
        ' than by the grid's default rendering.
        Me.GridRangeSelected.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw

        Try

            ' Icons are taken by fixed index from the main form's shared image lists; a missing
            ' image is ignored and leaves the button without that icon.
            Me.RBRun.LargeImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList32.Images(9)
            Me.RBRun.SmallImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(106)

            Me.RBExportExcel.LargeImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList32.Images(30)
            Me.RBExportExcel.SmallImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(115)

        Catch ex As Exception
            ' ignore errors
        End Try

        ' The tooltip helper is bound to the 3D chart's window handle, so it must be created after
        ' InitializeComponent has built the chart.
        mvarChart3DTooltips = New GarroTix.Common.Tooltips(Me.ChartControl3D.Handle.ToInt32, "", True, 1000, True, Color.LightYellow, Color.Black)

        ' Runs last so localized texts replace the captions set above.
        ResetLocalization()
    End Sub


    ''' <summary>
    ''' Constructor to return a Range analysis view using as
    ''' source a static report table
    ''' </summary>
    Public Sub New(ByRef MyQueryTableSource As CubePlayerStaticReportTableSource)


        ' Same set-up as the other constructor, but the status text is a fixed English message
        ' rather than a localized resource.
        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SetPanelStatus("Preparing the Range Analysis view, please wait...")

        mvarFirstPass = True
        InitializeComponent()

        Try
            Me.StartPosition = FormStartPosition.CenterScreen
            Dim resolution As Rectangle = Screen.PrimaryScreen.WorkingArea
            Me.Size = New Size(resolution.Width - 100, resolution.Height - 100)
            Me.Location = New System.Drawing.Point(50, 50)
        Catch xx As Exception

        End Try

        ' Only the static-table field is set here; mvarQueryTableSource stays unset for this path.
        mvarQueryStaticTableSource = MyQueryTableSource
        mvarFirstPass = False

        mvarPrepare = True

        TabMain.HideTabs = True
        TabMain.SelectedPageIndex = 0
        TabLeft.SelectedPageIndex = TabLeft.SuperTabPages.Count - 1

        Me.Icon = GarroTix.CubePlayer.Viewer.FormMain.MainForm.Icon

        ButtonSelectBackColor.Text = "..."
        ButtonSelectForeColor.Text = "..."
        ButtonSelectFont.Text = "..."

        mvarReferenceValue = 0

        PanelRangeSettings.Enabled = False

        Me.GridRangeSelected.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw

        Try

            Me.RBRun.LargeImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList32.Images(9)
            Me.RBRun.SmallImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(106)

            Me.RBExportExcel.LargeImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList32.Images(30)
            Me.RBExportExcel.SmallImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images(115)

        Catch ex As Exception
            ' ignore errors
        End Try

        ' As in the other constructor, the chart must exist before its handle is read.
        mvarChart3DTooltips = New GarroTix.Common.Tooltips(Me.ChartControl3D.Handle.ToInt32, "", True, 1000, True, Color.LightYellow, Color.Black)

        ResetLocalization()
    End Sub


#End Region

#Region "Public properties"

    ''' <summary>
    ''' Created on first access and then reused, so every caller shares one collection.
    ''' </summary>
    Public ReadOnly Property RangeRows() As RangeRows
        Get
            If mvarRangeRows Is Nothing Then
                mvarRangeRows = New RangeRows
            End If
            Return mvarRangeRows
        End Get
    End Property

    ''' <summary>
    ''' Lazily created like RangeRows; InitialiseControlState adds one entry per numeric query
    ''' measure.
    ''' </summary>
    Public ReadOnly Property RangeMeasures() As RangeMeasures
        Get
            If mvarRangeMeasures Is Nothing Then
                mvarRangeMeasures = New RangeMeasures
            End If
            Return mvarRangeMeasures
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

    ''' <summary>
    ''' Reads the result through the cube results source cast to its CubePlayerTableSource base, so
    ''' it depends on mvarQueryTableSource being set.
    ''' </summary>
    Public ReadOnly Property QueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Get
            Return CType(CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
        End Get
    End Property

    Public ReadOnly Property CubePlayerResultsTableSource() As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource
        Get
            Return mvarQueryTableSource
        End Get
    End Property

    ''' <summary>
    ''' Returns the measure stored in the selector's Tag, or Nothing when the Tag is empty or is not
    ''' exactly a RangeMeasure; the GetType comparison also rejects subclasses.
    ''' </summary>
    Public ReadOnly Property RangeMeasure() As RangeMeasure
        Get

            If Me.RMSelectedMeasure.Tag Is Nothing Then
                Return Nothing
            End If

            If Not Me.RMSelectedMeasure.Tag.GetType Is GetType(CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure) Then
                Return Nothing
            End If

            Return CType(Me.RMSelectedMeasure.Tag, CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure)

        End Get
    End Property

    ''' <summary>
    ''' Pressed is compared with a True constant, so the result is 1 when the first settings button
    ''' is pressed, 2 when only the second is, and 1 when neither is.
    ''' </summary>
    Public ReadOnly Property CalculationMode() As Integer
        Get
            Const V_ABSOLUTE As Boolean = True
            If V_ABSOLUTE = RBRangeSettings1.Pressed Then
                Return 1
            ElseIf V_ABSOLUTE = RBRangeSettings2.Pressed Then
                Return 2
            Else
                Return 1
            End If
        End Get
    End Property

#End Region

#Region "Initialization methods"

    ''' <summary>
    ''' Requires a query result with at least one measure; otherwise it returns before any button or
    ''' analysis is built.
    ''' </summary>
    Private Sub InitialiseControlState()
        Dim myQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        Dim myRangeMeasure As RangeMeasure
        Dim myRibbonButton As C1.Win.C1Ribbon.RibbonButton

        If QueryTableResult Is Nothing Then
            Exit Sub
        End If

        If QueryTableResult.QueryMeasures Is Nothing Then
            Exit Sub
        End If

        If QueryTableResult.QueryMeasures.Count <= 0 Then
            Exit Sub
        End If

        ' The measure selector and each measure button share the same OLAP image.
        Me.RMSelectedMeasure.SmallImage = GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16Olap.Images(30)

        For Each myQueryMeasure In QueryTableResult.QueryMeasures
            ' Only numeric measures get a RangeMeasure and a button, since the analysis needs
            ' numbers to compute statistics on.
            If myQueryMeasure.IsNumeric Then
                myRangeMeasure = New RangeMeasure(myQueryMeasure)
                Me.RangeMeasures.Add(myRangeMeasure)
                myRibbonButton = New C1.Win.C1Ribbon.RibbonButton(myRangeMeasure.Caption, GarroTix.CubePlayer.Viewer.FormMain.MainForm.ImageList16Olap.Images(30))
                ' Clicking any measure button routes to OnSelectedMeasure, and the button's Tag
                ' carries the RangeMeasure it stands for.
                AddHandler myRibbonButton.Click, AddressOf OnSelectedMeasure
                myRibbonButton.Tag = myRangeMeasure
                Me.RMSelectedMeasure.Items.Add(myRibbonButton)

                ' The first numeric measure becomes the initial selection; later ones only add
                ' buttons.
                If Me.RMSelectedMeasure.Tag Is Nothing Then
                    Me.RMSelectedMeasure.Tag = myRangeMeasure
                    Me.RMSelectedMeasure.Text = myRangeMeasure.Caption
                End If
            End If
        Next

        ' If no measure was numeric, the selector's Tag stays Nothing, InitialiseRangeAnalysis
        ' returns without setting the failure flag, and the calls below still run.
        InitialiseRangeAnalysis()

        If mvarRangeAnalysisFailed Then
            Exit Sub
        End If

        ' Auto range and grid preparation run only after the selected measure's range data and
        ' colours have been computed.
        OnRBAutoRange(Nothing, EventArgs.Empty)
        PrepareRangeAnalysisGrid()

    End Sub

    ''' <summary>
    ''' The measure values and their statistics are cached on the RangeMeasure, so the data is
    ''' fetched and the statistics are computed once per measure. The reference value, segments and
    ''' colours are rebuilt on every call. Any exception is caught and recorded in
    ''' mvarRangeAnalysisFailed, so labels may be left partly updated.
    ''' </summary>
    Private Sub InitialiseRangeAnalysis(Optional ByVal MyGenerateRange As Boolean = False)

        ' Reset first so a stale failure from an earlier call cannot block the caller.
        mvarRangeAnalysisFailed = False

        If Me.RMSelectedMeasure.Tag Is Nothing Then
            Return
        End If

        If Not Me.RMSelectedMeasure.Tag.GetType Is GetType(CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure) Then
            Return
        End If

        If QueryTableResult Is Nothing Then
            Return
        End If

        Try
            Dim myRangeMeasure As RangeMeasure = CType(Me.RMSelectedMeasure.Tag, CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure)
            ' The query measure wrapped by the selected RangeMeasure is what GetMeasureData needs
            ' to pull values from the grid query control.
            Dim myQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = CType(Me.RMSelectedMeasure.Tag, CubePlayer.BIAnalysis.Viewer.RangeAnalysis.RangeMeasure).QueryMeasure
            Dim myArrayOfValues As Array = Nothing
            Dim myDescriptiveStatistics As DescriptiveStatistics = Nothing

            ' Values and statistics cached by earlier calls are reused, so switching back to a
            ' measure does not fetch its data again.
            myArrayOfValues = myRangeMeasure.Array
            myDescriptiveStatistics = myRangeMeasure.DescriptiveStatistics

            If myArrayOfValues Is Nothing Then
                myArrayOfValues = Me.QueryTableResult.GetMeasureData(myQueryMeasure, Me.CubePlayerResultsTableSource.GridQueryControl)
                myRangeMeasure.Array = myArrayOfValues
            End If

            ' If the fetch yields nothing, the labels keep the previous measure's figures.
            If myArrayOfValues Is Nothing Then
                Return
            End If

            ' Fewer than three values ends the call quietly, without statistics and without
            ' setting the failure flag.
            If myArrayOfValues.Length < 3 Then
                Return
            End If

            If myDescriptiveStatistics Is Nothing Then
                myDescriptiveStatistics = New GarroTix.Math.Statistics.DescriptiveStatistics
                myDescriptiveStatistics.SetData(myArrayOfValues)
                myRangeMeasure.DescriptiveStatistics = myDescriptiveStatistics
            End If
            ' Four decimals with a leading zero, no parentheses for negatives and digit grouping;
            ' 1234.5 shows as "Min : 1,234.5000" under a comma-grouping culture.
            Me.RLMinimum.Text = "Min : " & FormatNumber(myDescriptiveStatistics.Min, 4, TriState.True, TriState.False, TriState.True)
            Me.RLMaximum.Text = "Max : " & FormatNumber(myDescriptiveStatistics.Max, 4, TriState.True, TriState.False, TriState.True)

            Me.RLAverage.Text = "Avg   : " & FormatNumber(myDescriptiveStatistics.MeanAverage, 4, TriState.True, TriState.False, TriState.True)

            Me.RLStdDev.Text = "StdDev   : " & FormatNumber(myDescriptiveStatistics.StdDev, 4, TriState.True, TriState.False, TriState.True)

            ' If no parameter button is pressed, the reference stays 0 and the measure keeps its
            ' previous BalanceValueType.
            mvarReferenceValue = 0

            ' Select Case True takes the first pressed button in this order. With mean 200, std
            ' dev 30 and max 500: Mean gives 200, the 0.315 and 1.685 factors give 63 and 337, the
            ' 0.05 and 1.95 factors give 10 and 390, mean minus or plus std dev gives 170 or 230,
            ' with three std devs 110 or 290, and the maximum cases give 100, 200, 300 and 400.
            Select Case True
                Case RBParameters_Mean.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Mean
                    Me.RMParameters.Text = RBParameters_Mean.Text
                Case RBParameters_Median.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.Median
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Median
                    Me.RMParameters.Text = RBParameters_Median.Text
                Case RBParameters_0315_Average.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage * (1 - 0.685)
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Average_68_LOW
                    Me.RMParameters.Text = RBParameters_0315_Average.Text
                Case RBParameters_1685_Average.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage * 1.685
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Average_68_HIGH
                    Me.RMParameters.Text = RBParameters_1685_Average.Text
                Case RBParameters_005_Average.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage * (1 - 0.95)
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Average_95_LOW
                    Me.RMParameters.Text = RBParameters_005_Average.Text
                Case RBParameters_195Average.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage * 1.95
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Average_95_HIGH
                    Me.RMParameters.Text = RBParameters_195Average.Text
                Case RBParameters_Average_STdDev.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage - myDescriptiveStatistics.StdDev
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.StdDev_1_LOW
                    Me.RMParameters.Text = RBParameters_Average_STdDev.Text
                Case RBParameters_Average_And_StdDev.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage + myDescriptiveStatistics.StdDev
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.StdDev_1_HIGH
                    Me.RMParameters.Text = RBParameters_Average_And_StdDev.Text
                Case RBParameters_Average_3_StdDev.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage - (3 * myDescriptiveStatistics.StdDev)
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.StdDev_3_LOW
                    Me.RMParameters.Text = RBParameters_Average_3_StdDev.Text
                Case RBParameters_Average_And_3_StdDev.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.MeanAverage + (3 * myDescriptiveStatistics.StdDev)
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.StdDev_3_HIGH
                    Me.RMParameters.Text = RBParameters_Average_And_3_StdDev.Text
                Case RBParameters_20_Maximum.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.Max * 0.2
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Max_20
                    Me.RMParameters.Text = RBParameters_20_Maximum.Text
                Case RBParameters_40_Maximum.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.Max * 0.4
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Max_40
                    Me.RMParameters.Text = RBParameters_40_Maximum.Text
                Case RBParameters_60_Maximum.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.Max * 0.6
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Max_60
                    Me.RMParameters.Text = RBParameters_60_Maximum.Text
                Case RBParameters_80_Maximum.Pressed
                    mvarReferenceValue = myDescriptiveStatistics.Max * 0.8
                    myRangeMeasure.BalanceValueType = RangeMeasure.BalanceValueTypeEnum.Max_80
                    Me.RMParameters.Text = RBParameters_80_Maximum.Text
            End Select

            ' The chosen reference value is shown with the same four-decimal format as the
            ' statistics.
            Me.RLReferenceValue.Text = "Value : " & FormatNumber(mvarReferenceValue, 4, TriState.True, TriState.False, TriState.True)

            ' Both sides default to five segments when none of their buttons is pressed.
            Dim LowRanges As Integer = 5
            Dim HighRanges As Integer = 5

            Select Case True
                Case RTBLASegments_5.Pressed
                    LowRanges = 5
                Case RTBLASegments_10.Pressed
                    LowRanges = 10
                Case RTBLASegments_15.Pressed
                    LowRanges = 15
                Case RTBLASegments_20.Pressed
                    LowRanges = 20
                Case RTBLASegments_25.Pressed
                    LowRanges = 25
            End Select

            Select Case True
                Case RTBHASegments_5.Pressed
                    HighRanges = 5
                Case RTBHASegments_10.Pressed
                    HighRanges = 10
                Case RTBHASegments_15.Pressed
                    HighRanges = 15
                Case RTBHASegments_20.Pressed
                    HighRanges = 20
                Case RTBHASegments_25.Pressed
                    HighRanges = 25
            End Select

            ' Segment counts are stored on the measure so they travel with its range data.
            myRangeMeasure.LowSegments = LowRanges
            myRangeMeasure.HighSegments = HighRanges

            ' The statistics split the values into LowRanges segments on one side of the reference
            ' value and HighRanges on the other; the result is a two-dimensional array.
            Dim myArray As Double(,) = myDescriptiveStatistics.GetSplittedFrequencyRanges(LowRanges, HighRanges, mvarReferenceValue)

            ' A Nothing result returns early, leaving the measure's earlier range data and colours
            ' in place.
            If myArray Is Nothing Then
                Return
            End If

            'Pasar los datos al range.

            myRangeMeasure.RangeData = myArray

            'Crear el array de colores
            Dim GradientLA(LowRanges - 1) As Color
            ' Each gradient has exactly one colour per segment, for example indices 0 to 4 for
            ' five low segments and 0 to 9 for ten high ones.
            Dim GradientHA(HighRanges - 1) As Color

            ' The low gradient runs from the low colour to the reference colour and the high
            ' gradient from the reference colour to the high colour, so both meet at the reference
            ' value.
            CreateGradientColors(GradientLA, Me.RCPLAColor.Color, Me.RCPReferenceColor.Color)
            CreateGradientColors(GradientHA, Me.RCPReferenceColor.Color, Me.RCPHAColor.Color)

            ' The three base colours are kept on the measure beside the computed gradients.
            myRangeMeasure.LowColor = Me.RCPLAColor.Color
            myRangeMeasure.HighColor = Me.RCPHAColor.Color
            myRangeMeasure.ReferenceColor = Me.RCPReferenceColor.Color

            If GradientLA IsNot Nothing AndAlso GradientHA IsNot Nothing Then
                ' Sized to the low segments first, then grown one slot per high colour, so 5 low
                ' and 10 high segments give 15 colours, low at 0 to 4 and high at 5 to 14,
                ' matching the segment order.
                Dim AllColors(LowRanges - 1) As Color

                For lIndex As Integer = GradientLA.GetLowerBound(0) To GradientLA.GetUpperBound(0)
                    AllColors(lIndex) = GradientLA(lIndex)
                Next

                For lIndex As Integer = GradientHA.GetLowerBound(0) To GradientHA.GetUpperBound(0)
                    ReDim Preserve AllColors(AllColors.GetUpperBound(0) + 1)
                    AllColors(AllColors.GetUpperBound(0)) = GradientHA(lIndex)
                Next

                myRangeMeasure.RangeColors = AllColors
            End If

            ' When asked, the range grid is rebuilt and the analysis run at once, so the caller
            ' needs no further step.
            If MyGenerateRange Then
                OnRBAutoRange(Nothing, EventArgs.Empty)
                OnRBRun(Nothing, EventArgs.Empty)
            End If
        Catch ex As Exception
            ' the failure is recorded for the caller
            mvarRangeAnalysisFailed = True
        End Try

    End Sub


#End Region

End Class
End Namespace
