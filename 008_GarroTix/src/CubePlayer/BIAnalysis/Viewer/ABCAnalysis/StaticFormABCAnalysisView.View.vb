' Builds an ABC analysis window over a static query result. The constructor sizes the form, keeps
' the table source, and sets ribbon images and the 3D chart tooltip. InitialiseControlState adds
' one ribbon button per numeric measure and selects the first one. It then creates and docks the
' simulation, table and 2D graph sub-views and calls InitialiseDistribution. That method caches
' data and statistics on the selected measure, fills the statistic labels, optionally rebuilds the
' distribution grid and 3D graph, and then runs the analysis. The selected measure lives in
' RMSelectedMeasure.Tag, which every later step reads.
Imports System.Runtime.InteropServices
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Math.Statistics
Imports GarroTix.CubePlayer.Viewer

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class StaticFormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Declared WithEvents so handlers elsewhere in the class can bind to its events with Handles
    ''' clauses.
    ''' </summary>
    Protected Friend WithEvents GridRange As C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' Shared across all instances and holds weak references, so listing a form never keeps a
    ''' closed form alive.
    ''' </summary>
    Private Shared __ENCList As New System.Collections.Generic.List(Of System.WeakReference)
    ''' <summary>
    ''' Each constructor overwrites this, so it points at the most recently created form, not
    ''' necessarily one that is still open.
    ''' </summary>
    Friend Shared MainFormABCAnalysisView As StaticFormABCAnalysisView = Nothing

    ''' <summary>
    ''' Adds a weak reference to the form to __ENCList, first dropping the entries whose forms are gone.
    ''' </summary>
    Private Shared Sub __ENCAddToList(ByVal MyValue As Object)
        ' The lock guards the shared list, because any instance's constructor can touch it.
        SyncLock __ENCList
            ' Dead references are purged before each add, so the list holds only live forms plus
            ' the new one instead of growing with every form ever built.
            __ENCList.RemoveAll(Function(MyReference As System.WeakReference) Not MyReference.IsAlive)
            __ENCList.Add(New System.WeakReference(MyValue))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The ByRef source is only stored, never reassigned, so the caller's variable is unchanged.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableSource As CubePlayerStaticReportTableSource)
        MyBase.New()

        __ENCAddToList(Me)
        MainFormABCAnalysisView = Me
        ' mvarFirstPass is True only while InitializeComponent and the sizing block run, and is
        ' set False once they finish.
        mvarFirstPass = True

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            Me.StartPosition = FormStartPosition.CenterScreen

            Dim MyRectangleSmall As Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea

            ' The form fills the working area less 100 pixels each way. For example, a 1920x1040
            ' working area gives 1820x940 at (50,50). Any exception here is ignored and the
            ' designer size stays.
            Me.Size = New Drawing.Size(MyRectangleSmall.Width - 100, MyRectangleSmall.Height - 100)
            Me.Location = New Drawing.Point(50, 50)

        Catch ex As Exception
        End Try


        mvarQueryStaticTableSource = MyQueryTableSource

        mvarFirstPass = False
        mvarPrepare = True
        Me.TabMain.SelectedPageIndex = 0
        ' Opens the left tab on its last page; Count - 1 is the last index.
        Me.TabLeft.SelectedPageIndex = Me.TabLeft.SuperTabPages.Count - 1
        Me.Icon = FormMain.MainForm.Icon

        ' -1 in both fields means no 3D chart cell has been hit by the mouse yet.
        mvarGraph3DMouseRow = -1
        mvarGraph3DMouseColumn = -1
        Me.ButtonSelectBackColor.Text = "..."
        Me.ButtonSelectForeColor.Text = "..."
        Me.ButtonSelectFont.Text = "..."
        ' OwnerDraw makes the grid raise OwnerDrawCell events, so its cells can be painted in
        ' code.
        Me.GridSegmentData.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw


        Try
            ' The indexes are fixed positions in the main form's image lists. If one is out of
            ' range, the exception is swallowed and the remaining buttons keep whatever image they
            ' already had.
            Me.RBRun.LargeImage = FormMain.MainForm.ImageList32.Images(9)
            Me.RBRun.SmallImage = FormMain.MainForm.ImageList16.Images(106)
            Me.RBExportExcel.LargeImage = FormMain.MainForm.ImageList32.Images(30)
            Me.RBExportExcel.SmallImage = FormMain.MainForm.ImageList16.Images(115)

        Catch ex As Exception

        End Try


        ' The tooltip is bound to the 3D chart's window handle, passed as a 32-bit integer.
        mvarChart3DTooltips = New GarroTix.Common.Tooltips(Me.ChartControl3D.Handle.ToInt32, "", True, 1000, True, Color.LightYellow, Color.Black)


        ResetLocalization()

    End Sub

    Public ReadOnly Property StaticABCAnalysisMeasures() As StaticABCAnalysisMeasures
        Get
            ' Created lazily on first access, so callers never get Nothing.
            If mvarABCAnalysisMeasures Is Nothing Then mvarABCAnalysisMeasures = New StaticABCAnalysisMeasures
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


    Public ReadOnly Property QueryTableResult() As QueryContext.QueryStaticResult
        Get
            Return CubePlayerResultsTableSource.QueryStaticResult
        End Get
    End Property

    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerStaticReportTableSource
        Get
            Return mvarQueryStaticTableSource
        End Get
    End Property

    Public ReadOnly Property StaticABCAnalysisMeasure() As StaticABCAnalysisMeasure
        Get
            If Me.RMSelectedMeasure.Tag Is Nothing Then Return Nothing
            ' The exact type comparison with Is rejects derived types as well as other Tag values,
            ' so callers get either a plain StaticABCAnalysisMeasure or Nothing.
            If Me.RMSelectedMeasure.Tag.GetType() Is GetType(StaticABCAnalysisMeasure) = False Then Return Nothing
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

    Private Sub InitialiseControlState()

        ' The first four guards read the stored source directly. The next three reach the same
        ' object through QueryTableResult, so any missing link or an empty measure list ends setup
        ' before any button is added.
        If mvarQueryStaticTableSource Is Nothing Then Return
        If mvarQueryStaticTableSource.QueryStaticResult Is Nothing Then Return
        If mvarQueryStaticTableSource.QueryStaticResult.QueryMeasures Is Nothing Then Return
        If mvarQueryStaticTableSource.QueryStaticResult.QueryMeasures.Count <= 0 Then Return
        If QueryTableResult Is Nothing Then Return
        If QueryTableResult.QueryMeasures Is Nothing Then Return
        If QueryTableResult.QueryMeasures.Count <= 0 Then Return

        Me.RMSelectedMeasure.SmallImage = FormMain.MainForm.ImageList16Olap.Images(30)
        Dim MyMeasureControl As StaticABCAnalysisMeasure
        Dim MyRibbonButton As C1.Win.C1Ribbon.RibbonButton
        ' Only numeric measures get a button. The first one becomes the current selection through
        ' the Tag. If none is numeric, the Tag stays Nothing, the block below exits at once and no
        ' sub-views are created.
        For Each MyQueryMeasure As QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
            If MyQueryMeasure.IsNumeric = True Then
                MyMeasureControl = New StaticABCAnalysisMeasure(MyQueryMeasure)
                MyMeasureControl.Init()
                StaticABCAnalysisMeasures.Add(MyMeasureControl)
                MyRibbonButton = New C1.Win.C1Ribbon.RibbonButton(MyMeasureControl.Caption, FormMain.MainForm.ImageList16Olap.Images(30))
                AddHandler MyRibbonButton.Click, AddressOf OnSelectedMeasure
                MyRibbonButton.Tag = MyMeasureControl
                Me.RMSelectedMeasure.Items.Add(MyRibbonButton)
                If Me.RMSelectedMeasure.Tag Is Nothing Then
                    Me.RMSelectedMeasure.Tag = MyMeasureControl
                    Me.RMSelectedMeasure.Text = MyMeasureControl.Caption
                End If

            End If
        Next


        ' Exceptions here are swallowed. A failure part-way leaves the earlier sub-views docked
        ' and the later ones missing, while InitialiseDistribution still runs afterwards.
        Try
            If Me.RMSelectedMeasure.Tag Is Nothing Then Exit Sub

            If Me.RMSelectedMeasure.Tag.GetType() Is GetType(StaticABCAnalysisMeasure) = False Then Exit Sub

            If QueryTableResult Is Nothing Then Exit Sub

            PrepareSegmentGrid()

            Me.StaticSimulationSource = New StaticSimulationSource
            ' The simulation view is initialised with the selected measure before it is docked.
            ' InitialiseDistribution refreshes it again for the same measure.
            Me.StaticSimulationSource.InitialiseControlState(Me.StaticABCAnalysisMeasure)
            Me.StaticSimulationSource.Dock = DockStyle.Fill
            Me.STPSimulationSource.Controls.Add(Me.StaticSimulationSource)

            Me.StaticABCAnalysisTableSource = New StaticABCAnalysisTableSource
            Me.StaticABCAnalysisTableSource.ShowHeaders = True
            Me.StaticABCAnalysisTableSource.Caption = "ABC"
            Me.StaticABCAnalysisTableSource.Dock = DockStyle.Fill
            Me.SPABCTable.Controls.Add(Me.StaticABCAnalysisTableSource)

            Me.StaticABCAnalysisGraph2DSourceSegments = New StaticABCAnalysisGraph2DSourceSegments
            Me.StaticABCAnalysisGraph2DSourceSegments.ShowHeaders = True
            Me.StaticABCAnalysisGraph2DSourceSegments.Caption = "ABC"
            Me.StaticABCAnalysisGraph2DSourceSegments.Dock = DockStyle.Fill
            Me.SPABCGraph2D.Controls.Add(Me.StaticABCAnalysisGraph2DSourceSegments)


            Me.StaticABCAnalysisTableExpectedSource = New StaticABCAnalysisTableExpectedSource
            Me.StaticABCAnalysisTableExpectedSource.ShowHeaders = True
            Me.StaticABCAnalysisTableExpectedSource.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.StaticABCAnalysisTableExpectedSource.Dock = DockStyle.Fill
            Me.SPABCExpectedTable.Controls.Add(Me.StaticABCAnalysisTableExpectedSource)

            Me.StaticABCAnalysisGraph2DSourceSegmentsExpected = New StaticABCAnalysisGraph2DSourceSegmentsExpected
            Me.StaticABCAnalysisGraph2DSourceSegmentsExpected.ShowHeaders = True
            Me.StaticABCAnalysisGraph2DSourceSegmentsExpected.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
            Me.StaticABCAnalysisGraph2DSourceSegmentsExpected.Dock = DockStyle.Fill
            Me.SPABCExpectedGraph2D.Controls.Add(Me.StaticABCAnalysisGraph2DSourceSegmentsExpected)

            Me.StaticABCAnalysisTableFoundSource = New StaticABCAnalysisTableFoundSource
            Me.StaticABCAnalysisTableFoundSource.ShowHeaders = True
            Me.StaticABCAnalysisTableFoundSource.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND
            Me.StaticABCAnalysisTableFoundSource.Dock = DockStyle.Fill
            Me.SPABCFoundTable.Controls.Add(Me.StaticABCAnalysisTableFoundSource)

            Me.StaticABCAnalysisGraph2DSourceSegmentsFound = New StaticABCAnalysisGraph2DSourceSegmentsFound
            Me.StaticABCAnalysisGraph2DSourceSegmentsFound.ShowHeaders = True
            Me.StaticABCAnalysisGraph2DSourceSegmentsFound.Caption = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND
            Me.StaticABCAnalysisGraph2DSourceSegmentsFound.Dock = DockStyle.Fill
            Me.SPABCFoundGraph2D.Controls.Add(Me.StaticABCAnalysisGraph2DSourceSegmentsFound)


        Catch ex As Exception
        End Try
        InitialiseDistribution()
    End Sub

    ''' <summary>
    ''' With MyPrepareGrid False, the existing distribution grid and 3D graph are kept. Only the
    ''' labels and simulation source are refreshed before the run.
    ''' </summary>
    Private Sub InitialiseDistribution(Optional ByVal MyPrepareGrid As Boolean = True)

        If Me.RMSelectedMeasure.Tag Is Nothing Then Exit Sub

        If Me.RMSelectedMeasure.Tag.GetType() Is GetType(StaticABCAnalysisMeasure) = False Then Exit Sub

        If QueryTableResult Is Nothing Then Exit Sub

        Try

            Dim MyStaticABCAnalysisMeasure As StaticABCAnalysisMeasure = Me.RMSelectedMeasure.Tag

            ' Both locals refer to the same Tag object; the second only exposes its QueryMeasure.
            Dim MyQueryMeasure As QueryContext.QueryMeasure = CType(Me.RMSelectedMeasure.Tag, StaticABCAnalysisMeasure).QueryMeasure
            Dim MyArray As System.Array = Nothing
            Dim MyDescriptiveStatistics As DescriptiveStatistics = Nothing

            MyArray = MyStaticABCAnalysisMeasure.Array
            MyDescriptiveStatistics = MyStaticABCAnalysisMeasure.DescriptiveStatistics

            ' Data is fetched from the grid control once per measure and cached on the measure.
            ' Returning to a measure reuses its array instead of querying again.
            If MyArray Is Nothing Then
                MyArray = QueryTableResult.GetMeasureData(MyQueryMeasure, CubePlayerResultsTableSource.GridQueryControl)
                MyStaticABCAnalysisMeasure.Array = MyArray
            End If

            ' A null or empty array ends here, so the labels keep their previous text and no run
            ' happens.
            If MyArray Is Nothing Then Exit Sub
            If MyArray.Length <= 0 Then Exit Sub
            ' Statistics are computed once from the cached array and stored with it, so the two
            ' stay paired on the measure.
            If MyDescriptiveStatistics Is Nothing Then
                MyDescriptiveStatistics = New DescriptiveStatistics
                MyDescriptiveStatistics.SetData(MyArray)
                MyStaticABCAnalysisMeasure.DescriptiveStatistics = MyDescriptiveStatistics
            End If

            ' Each value uses four decimals, a leading zero, a plain minus sign and digit
            ' grouping. For example, 1234.5 shows as "1,234.5000" under a culture that uses comma
            ' grouping.
            Me.RLMinimum.Text = "Minimum : " & FormatNumber(MyDescriptiveStatistics.Min, 4, TriState.True, TriState.False, TriState.True)
            Me.RLMaximum.Text = "Maximum : " & FormatNumber(MyDescriptiveStatistics.Max, 4, TriState.True, TriState.False, TriState.True)
            Me.RLAverage.Text = "Average   : " & FormatNumber(MyDescriptiveStatistics.MeanAverage, 4, TriState.True, TriState.False, TriState.True)
            Me.RLStdDev.Text = "StdDev   : " & FormatNumber(MyDescriptiveStatistics.StdDev, 4, TriState.True, TriState.False, TriState.True)
            Me.RLReferenceValue.Text = "Sum : " & FormatNumber(MyDescriptiveStatistics.Sum, 4, TriState.True, TriState.False, TriState.True)

            Me.StaticSimulationSource.InitialiseControlState(MyStaticABCAnalysisMeasure)

            If MyPrepareGrid = True Then
                PrepareDistibutionGrid()
                PrepareGraph3D()
                ClearAxisControls(True, True)
            End If
            ' Starts the analysis as if Run were clicked, with no sender.
            OnRBRun(Nothing, System.EventArgs.Empty)
        Catch ex As Exception
            ' Any failure in loading, statistics or grid preparation is shown to the user instead
            ' of being raised.
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub PrepareDistibutionGrid()
        Try

            ' The grid is cleared before the guards, so an early exit leaves an empty grid rather
            ' than stale rows from another measure.
            QueryContext.GridHelperClass.ClearGrid(Me.GridQueryResults)
            QueryContext.GridHelperClass.ClearGridStyles(Me.GridQueryResults)

            Me.GridQueryResults.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
            Me.GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue

            ' These guards depend on InitialiseDistribution having cached Array and
            ' DescriptiveStatistics on the selected measure first.
            If Me.StaticABCAnalysisMeasure Is Nothing Then Exit Sub
            If Me.StaticABCAnalysisMeasure.Array Is Nothing Then Exit Sub
            If Me.StaticABCAnalysisMeasure.DescriptiveStatistics Is Nothing Then Exit Sub
            If Me.StaticABCAnalysisMeasure.QueryMeasure Is Nothing Then Exit Sub
            ' The cell list is cleared before refilling, so preparing the grid again does not
            ' append duplicate cells.
            If Me.StaticABCAnalysisMeasure Is Nothing = False Then Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells.Clear()
            ' Fast and Personalized share one fill path. Any display mode other than the three
            ' listed adds no cells, so the summary below is skipped.
            Select Case QueryTableResult.DisplayMode
                Case QueryContext.DisplayModeEnum.Fast, QueryContext.DisplayModeEnum.Personalized
                    PrepareDistibutionGridFast(Me.StaticABCAnalysisMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl, Me.GridQueryResults)
                Case QueryContext.DisplayModeEnum.Full
                    PrepareDistibutionGridFull(Me.StaticABCAnalysisMeasure.QueryMeasure, CubePlayerResultsTableSource.GridQueryControl, Me.GridQueryResults)
            End Select


            If Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then
                ' Cells are sorted with StaticABCAnalysisCellComparer before PrepareABCSummary, so
                ' the summary reads them in that order. With no cells, neither the sort nor the
                ' summary runs.
                Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells.Sort(New StaticABCAnalysisCellComparer())
                Me.StaticABCAnalysisMeasure.PrepareABCSummary()
            End If

        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub


End Class
End Namespace
