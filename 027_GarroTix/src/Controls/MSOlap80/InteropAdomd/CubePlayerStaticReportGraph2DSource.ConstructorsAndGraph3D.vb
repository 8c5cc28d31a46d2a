' Builds a 2D chart view of cube query results, with an optional 3D surface chart placed beside it
' in Panel1. The parameterless constructor sets default display flags, and the overload taking a
' graph style copies that style's settings over those defaults. SetGraphProperties and
' ResetGraphProperties act only when the selected-measure menu's Tag holds a
' QueryGraph2DAllMember, which drives the axis and chart setup. PrepareGraph3D either docks the 2D
' chart alone or adds a splitter and the 3D chart, restoring the split from a stored percentage.
' It then fills the 3D grid from the all-member data array and the 2D chart's labels, and
' AfterSplitterMoves writes the percentage back so the next layout reuses it.
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Common

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportGraph2DSource
  Inherits CubePlayerStaticReportBaseSource
  Implements IQueryGraph2DStyle

#Region "Controls"

#End Region

#Region "Protected member variables"

  Protected WithEvents menuGraphTypeArea As ToolStripMenuItem
  Protected WithEvents menuGraphTypePolar As ToolStripMenuItem
  Protected WithEvents menuGraphTypeRadar As ToolStripMenuItem


#End Region

#Region "Private member variables"

  ''' <summary>
  ''' Starts at -1 before any splitter move has been recorded, and afterwards holds the last split
  ''' position in pixels.
  ''' </summary>
  Private LastSplitterPosition As Integer = -1
  Private LastSplitter3DPositionPercent As Integer = -1

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Runs InitializeComponent before ClearGraph because ClearGraph reads GraphControl's chart
  ''' groups, which must already exist.
  ''' </summary>
  Public Sub New()

    MyBase.New()

    'This call is required by the Windows.Forms Form Designer.
    Me.InitializeComponent()

    ' clear
    Call ClearGraph()

    ' init caption
    Me.Caption = "Graph 2D"

    ' init data
    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
    mvarShowLegend = True
    mvarShowLabels = True
    mvarShowLabelsX = True
    mvarShowLabelsY = True
    mvarShowInverted = False
    mvarShowOutline = True
    mvarShowStacked = True
    mvarDrawGradient = False
    mvarDrawHatched = False
    mvarGridLinesAxisX = False
    mvarGridLinesAxisY = False
    mvarAxisXReversed = False
    mvarAxisYReversed = False
    mvarAxisXVisible = True
    mvarAxisYVisible = True
    mvarShow3D = False
    mvarShow3DDepth = 10
    mvarShow3DElevation = 10
    mvarShow3DRotation = 10
    mvarOffset = 25
    mvarLastMeasure = ""

    ' Reading GraphControl.Handle creates the window handle if it does not exist yet, so the
    ' tooltip is tied to the 2D chart from construction onward.
    mvarTooltip = New Tooltips(GraphControl.Handle.ToInt32, "", False)

  End Sub

  Public Sub New(ByRef MyIQueryGraphStyle As IQueryGraphStyle)

    ' Chains to the parameterless constructor first, so every default is in place before the
    ' style's values overwrite them.
    Me.New()

    mvarIQueryGraphStyle = MyIQueryGraphStyle
    Call InitialiseGraphStyle()

  End Sub

#End Region

#Region "Initialisation"

  ''' <summary>
  ''' Copies settings from mvarIQueryGraphStyle into the mvar fields and does nothing when no style
  ''' was supplied. Any exception is swallowed, so fields copied before the failing property keep
  ''' their new values and later ones keep their defaults.
  ''' </summary>
  Protected Overridable Sub InitialiseGraphStyle()

    Dim i As Integer, j As Integer

    If Not mvarIQueryGraphStyle Is Nothing Then

      Try

        ' graph type
        With mvarIQueryGraphStyle
          ' Translates the style's integer code into a chart type; codes 2 and 10 both give Bar. A
          ' code with no matching case leaves mvarGraphType as it was, which is Bar after
          ' construction.
          Select Case .QueryGraph2DType
            Case 3 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Area
            Case 2 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
            Case 6 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.HiLo
            Case 9 : mvarGraphType = CType(9, C1.Win.C1Chart.Chart2DTypeEnum)
            Case 10 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
            Case 7 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose
            Case 8 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Candle
            Case 1 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Pie
            Case 4 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Polar
            Case 5 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Radar
            Case 0 : mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
          End Select

          ' show legend
          mvarShowLegend = .ShowLegend

          ' Besides the field, the ShowLegend property is assigned, so the setter's side effects
          ' run as well.
          ShowLegend = .ShowLegend

          ' Point values and labels are both driven by the style's ShowLabels flag.
          mvarShowPointValues = .ShowLabels
          mvarShowLabels = .ShowLabels
          mvarShowLabelsX = .ShowLabelsX
          mvarShowLabelsY = .ShowLabelsY
          mvarShowInverted = .ShowInverted
          mvarShowOutline = .ShowOutline
          mvarShowStacked = .ShowStacked
          mvarDrawGradient = .DrawGradient
          mvarDrawHatched = .DrawHatched
          mvarGridLinesAxisX = .GridLinesAxisX
          mvarGridLinesAxisY = .GridLinesAxisY
          mvarAxisXReversed = .AxisXReversed
          mvarAxisYReversed = .AxisYReversed
          mvarAxisXVisible = .AxisXVisible
          mvarAxisYVisible = .AxisYVisible

          ' extended
          mvarShow3D = .Show3D
          mvarShow3DDepth = .Show3DDepth
          mvarShow3DElevation = .Show3DElevation
          mvarShow3DRotation = .Show3DRotation
          mvarOffset = .Offset

          ' Only shading codes 0 to 2 are copied; any other value leaves mvarShow3DShading
          ' unchanged.
          Select Case .Show3DShading
            Case 0 : mvarShow3DShading = CType(0, C1.Win.C1Chart.ShadingEnum)
            Case 1 : mvarShow3DShading = CType(1, C1.Win.C1Chart.ShadingEnum)
            Case 2 : mvarShow3DShading = CType(2, C1.Win.C1Chart.ShadingEnum)
          End Select

          mvarClusterOverlap = .ClusterOverlap
          mvarClusterWidth = .ClusterWidth

          mvarLastMeasure = .LastMeasure

          QueryGraphColorSchema = .GetColorSchema("")

        End With

      Catch ex As Exception

      End Try

    End If

  End Sub


  '''' <summary>
  '''' recalculate source
  '''' </summary>
  '''' <remarks></remarks>
  Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)

    ' recalculate
    MyBase.Recalculate(mvarShowHeaders)

    ' set location
    If GraphControl Is Nothing Then

      ' do not set
      ' wait until chart control is initialized
    Else
      ' variables
      Dim NewPosition As Point
      ' While GraphControl is Nothing the panel keeps its current bounds; otherwise Panel1 is
      ' moved and sized to mvarPanelRect after the base recalculation.
      Dim NewSize As Size

      ' set position
      NewPosition = New Point(Me.mvarPanelRect.Left, Me.mvarPanelRect.Top)
      NewSize = New Size(Me.mvarPanelRect.Width, Me.mvarPanelRect.Height)

      ' set location and size
      Me.Panel1.Location = NewPosition
      Me.Panel1.Size = NewSize

    End If

  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Empties the series of both 2D chart groups and leaves axes and labels untouched.
  ''' </summary>
  Protected Overridable Sub ClearGraph()

    GraphControl.ChartGroups.Group0.ChartData.SeriesList.Clear()
    GraphControl.ChartGroups.Group1.ChartData.SeriesList.Clear()

  End Sub

  ''' <summary>
  ''' Acts only when the Tag's runtime type is exactly QueryGraph2DAllMember, because a GetType
  ''' comparison rejects subclasses. Each of the three layouts (pair measures, stacked, plain) finds
  ''' the Y maximum before setting the X and Y axes. The shared SetGraphProperties call then runs
  ''' for every layout.
  ''' </summary>
  Protected Overridable Sub SetGraphProperties()

    Dim MyAllMember As QueryGraph2DAllMember

    ' test
    If Me.menuSelectedMeasure.Tag Is Nothing Then
      ' exit
      Exit Sub

      ' test
    ElseIf Not Me.menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
      ' exit
      Exit Sub
    Else

      ' mark as all member
      MyAllMember = CType(Me.menuSelectedMeasure.Tag, QueryGraph2DAllMember)

      ' check if pair measure
      If MyAllMember.IsPairMeasure Then

        ' get max value
        Call MyAllMember.FindAxisYMaxValue_PairMeasures()

        ' set axis
        Call MyAllMember.SetAxisXForGraph_PairMeasure()
        Call MyAllMember.SetAxisYForGraph_PairMeasure()

      ElseIf MyAllMember.IfStacked Then

        ' get max values
        Call MyAllMember.FindAxisYMaxValue_ColumnsAsOnePoint()

        ' set axis
        Call MyAllMember.SetAxisXForGraph_ColumnsAsOneAxis()
        Call MyAllMember.SetAxisYForGraph_ColumnAsOnePoint()

      Else

        ' get max value
        Call MyAllMember.FindAxisYMaxValue()

        ' set axis
        Call MyAllMember.SetAxisXForGraph()
        Call MyAllMember.SetAxisYForGraph()

      End If

      ' set all other properties
      Call MyAllMember.SetGraphProperties()

    End If

  End Sub

  ''' <summary>
  ''' Uses the same Tag guard as SetGraphProperties, then reinitialises the 2D chart and rebuilds
  ''' the 3D layout. With no matching Tag the 3D chart is not touched.
  ''' </summary>
  Public Overridable Sub ResetGraphProperties()

    Dim MyAllMember As QueryGraph2DAllMember

    ' test
    If Me.menuSelectedMeasure.Tag Is Nothing Then
      ' exit
      Exit Sub

      ' test
    ElseIf Not Me.menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
      ' exit
      Exit Sub
    Else

      ' mark as all member
      MyAllMember = CType(Me.menuSelectedMeasure.Tag, QueryGraph2DAllMember)

      ' reset chart properties
      MyAllMember.InitialiseChart2d()

      Call PrepareGraph3D()

    End If

  End Sub

#Region "3D Graphs"

  ''' <summary>
  ''' Stores the split as a percentage of the panel width, so it scales when the panel is later a
  ''' different size. Visual Basic's / gives a Double that is rounded on assignment to Integer: a
  ''' split of 300 on an 800-wide panel gives 37.5, which rounds to 38.
  ''' </summary>
  Private Sub AfterSplitterMoves(ByVal sender As Object, ByVal e As System.EventArgs) Handles Splitter1.SplitterMoved

    Dim SplitterPosition As Integer, AsPercentOfPanel As Integer

    ' get splitter position
    SplitterPosition = Splitter1.SplitPosition
    ' save splitter position
    LastSplitterPosition = SplitterPosition


    ' save data for print
    AsPercentOfPanel = SplitterPosition / Panel1.Width * 100

    ' The flag and the percentage go into the table style, while QueryStaticResult receives only
    ' the percentage that PrepareGraph3D reads back.
    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave3DsplitterPosition", True)
    Me.CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Splitter3DPositionPercent", AsPercentOfPanel)

    QueryStaticResult.Graph3DSplitterPosition = AsPercentOfPanel

  End Sub


  Private Sub OGraph3D_Resize(ByVal sebnder As Object, ByVal e As System.EventArgs) Handles GraphControl3D.Resize

    Dim SplitterRightPosition As Integer = 0
    Dim OGraph3D As C1.Win.C1Chart3D.C1Chart3D = GraphControl3D

    OGraph3D = Nothing

  End Sub

  ''' <summary>
  ''' Hides both charts and the splitter and suspends redraws before changing the layout. Every path
  ''' that continues past the null check restores visibility and ResizeRedraw at the end.
  ''' </summary>
  Protected Sub PrepareGraph3D()

    ' variables
    Dim MyA As QueryMeasure
    Dim GraphRect As Size, ImagesRect As Size
    Dim JustSetSplitterPosition As Integer
    Dim Survey3DSize As Size
    Dim Chart3DDataSet As C1.Win.C1Chart3D.Chart3DDataSetGrid
    Dim MyGroup As Integer, MyEntry As Integer
    Dim MyGroupName As String
    Dim MyEntryName As String
    Dim MyLabelIndex As Integer
    Dim MyLabel As C1.Win.C1Chart3D.Chart3DAxisLabel
    Dim MyValue As C1.Win.C1Chart.ValueLabel
    Dim i As Integer
    Dim SeriesAxisLabel As C1.Win.C1Chart3D.Chart3DAxisLabel
    Dim SerieDataSeries As C1.Win.C1Chart.ChartDataSeries

    ' do not resize for the moment
    Me.ResizeRedraw = False

    ' begin update
    GraphControl.BeginUpdate()

    ' set visible to false
    GraphControl.Visible = False     ' flickering
    GraphControl3D.Visible = False     ' flickering
    Splitter1.Visible = False

    ' are we showin 3D
    If Not QueryStaticResult.Graph3D Then

      ' remove from panel
      If Panel1.Controls.ContainsKey("Graphcontrol3D") Then

        ' remove
        Call Panel1.Controls.RemoveByKey("GraphControl3D")

      End If

      If Panel1.Controls.ContainsKey("Splitter1") Then

        ' remove
        Call Panel1.Controls.RemoveByKey("Splitter1")

      End If

      ' set visible to false
      GraphControl3D.Visible = False     ' flickering
      Splitter1.Visible = False

      GraphControl.Dock = DockStyle.Fill

      ' end update
      GraphControl.EndUpdate()

      ' set visible to true
      GraphControl.Visible = True     ' flickering

      ' set resize to true
      Me.ResizeRedraw = True

      ' exit subroutine
      Exit Sub

    End If

    ' test if both graphs are available
    If GraphControl3D Is Nothing Then

      ' exit
      Exit Sub

    End If

    ' position 3d in left half
    If Not Panel1.Controls.ContainsKey("Splitter1") Then

      ' set flags
      GraphControl.Dock = DockStyle.Left
      Splitter1.Dock = DockStyle.Right

      ' add
      Panel1.Controls.Add(Splitter1)

      ' total left half of graph area (2/3 can be specified by user)
      ImagesRect = New Size(CInt(Panel1.Width / 2), Panel1.Height)

      ' set size of 3d graph
      '-> set LEFT and WIDTH
      If Not QueryStaticResult Is Nothing AndAlso QueryStaticResult.DoWeHave3DsplitterPosition Then

        Survey3DSize = New Size(Panel1.Width, Panel1.Height)
        ' Turns the stored percentage back into pixels: with a width of 800 and a stored 38, the
        ' split becomes 800 × 0.38 = 304. Without a stored value the panel is split in half.
        JustSetSplitterPosition = Panel1.Width * (QueryStaticResult.Graph3DSplitterPosition / 100)
        Splitter1.SplitPosition = JustSetSplitterPosition

      Else

        Splitter1.SplitPosition = CInt(Panel1.Width / 2)

      End If

    End If

    ' begin update
    GraphControl3D.BeginUpdate()

    ' add it
    If Not Panel1.Controls.ContainsKey("Graphcontrol3D") Then
      ' panel
      Panel1.Controls.Add(GraphControl3D)
      ' set size of panel
      Survey3DSize = New Size(CInt(Panel1.Width / 2), Panel1.Height)

      GraphControl3D.Dock = DockStyle.Right
      GraphControl3D.Size = Survey3DSize
      GraphControl.Dock = DockStyle.Fill
    End If

    ' set size of 3d graph
    '-> set LEFT and WIDTH
    If Not QueryStaticResult Is Nothing AndAlso QueryStaticResult.DoWeHave3DsplitterPosition Then

      GraphRect = New Size(Panel1.Width, Panel1.Height)
      JustSetSplitterPosition = Panel1.Width * (QueryStaticResult.Graph3DSplitterPosition / 100)
      Splitter1.SplitPosition = JustSetSplitterPosition

    Else

      Splitter1.SplitPosition = CInt(Panel1.Width / 2)

    End If

    Try

      ' create tooltip
      If mvarChart3DTooltips Is Nothing Then
        ' Creates the 3D tooltip only once and reuses it on later calls.
        mvarChart3DTooltips = New Tooltips(GraphControl3D.Handle.ToInt32, "", False, 1000, True, Color.LightYellow, Color.Black)
      End If

      ' refresh
      GraphControl3D.Refresh()

      ' clear
      GraphControl3D.ChartArea.AxisX.ValueLabels.Clear()
      GraphControl3D.ChartArea.AxisY.ValueLabels.Clear()
      GraphControl3D.ChartArea.AxisZ.ValueLabels.Clear()

      ' find MyA
      For Each MyA In QueryStaticResult.QueryMeasures : If MyA.MeasureName.ToUpper = QueryGraph2DAllMember.GraphUniqueName.ToUpper Then Exit For
      Next
      If Not MyA Is Nothing AndAlso MyA.MeasureName.ToUpper <> QueryGraph2DAllMember.GraphUniqueName.ToUpper Then MyA = Nothing

      ' exit if measure not found
      If MyA Is Nothing Then
        ' exit
        Exit Try
      End If

      With GraphControl3D

        ' do not repaint on setting each property
        .Repaint = False

        ' interactive
        .ChartArea.View.IsInteractive = True
        .ChartArea.View.PreviewMethod = CType(1, C1.Win.C1Chart3D.PreviewMethodEnum)

        ' colors
        .ChartArea.Style.BackColor = GraphControl.ChartArea.Style.BackColor
        GraphControl3D.BackColor = GraphControl.BackColor

        ' viewport
        .ChartArea.View.ViewportScale = 1.6
        .ChartArea.View.ViewportHorizontalShift = 0.2
        .ChartArea.View.ViewportVerticalShift = -0.15

        ' axis
        .ChartArea.AxisX.Visible = True
        .ChartArea.AxisY.Visible = True

        ' labels
        .ChartArea.AxisX.AnnoMethod = CType(1, C1.Win.C1Chart3D.AnnotationMethodEnum)
        .ChartArea.AxisY.AnnoMethod = CType(1, C1.Win.C1Chart3D.AnnotationMethodEnum)

        .ChartArea.AxisY.AnnoRotated = True
        .ChartArea.AxisX.AnnoRotated = True
        .ChartArea.AxisZ.AnnoRotated = True

        .ChartArea.AxisX.AnnoPosition = CType(2, C1.Win.C1Chart3D.AnnoPositionEnum)
        .ChartArea.AxisY.AnnoPosition = CType(2, C1.Win.C1Chart3D.AnnoPositionEnum)
        .ChartArea.AxisZ.AnnoPosition = CType(2, C1.Win.C1Chart3D.AnnoPositionEnum)

        ' grid X-Z
        .ChartArea.AxisZ.MajorGrid.IsOnXZPlane = True
        .ChartArea.AxisZ.MajorGrid.IsOnYZPlane = True

        ' set axis y
        With .ChartArea.AxisY

          ' set axis y labels
          .AnnoMethod = CType(1, C1.Win.C1Chart3D.AnnotationMethodEnum)
          .AnnoFormat = CType(2, C1.Win.C1Chart3D.FormatEnum)
          .AutoMax = True
          .AutoMin = True
          .UnitMajor = 1

          ' index
          MyLabelIndex = 0

          ' rows
          For Each MyValue In GraphControl.ChartArea.AxisX.ValueLabels
            ' new label
            MyLabel = New C1.Win.C1Chart3D.Chart3DAxisLabel()
            ' add value
            MyLabel.Text = MyValue.Text
            MyLabel.Value = MyLabelIndex
            ' add
            .ValueLabels.Add(MyLabel)
            ' count
            MyLabelIndex += 1
          Next

        End With

        ' set contour properties
        GraphControl3D.ChartGroups.ContourStyles.ColorSet = CType(2, C1.Win.C1Chart3D.ColorSetEnum)

        ' set group names
        MyGroupName = ""
        MyEntryName = ""

        ' set series names
        With .ChartArea.AxisX

          ' label
          i = 0

          ' columns
          For Each SerieDataSeries In GraphControl.ChartGroups.Group0.ChartData.SeriesList
            ' new label
            SeriesAxisLabel = New C1.Win.C1Chart3D.Chart3DAxisLabel()
            ' add value
            SeriesAxisLabel.Text = SerieDataSeries.Label
            SeriesAxisLabel.Value = i
            ' add
            .ValueLabels.Add(SeriesAxisLabel)
            ' count
            i += 1
          Next

        End With

        ' set contour
        .ChartArea.AxisZ.ShouldSerializeMax()
        .ChartArea.AxisZ.ShouldSerializeMin()
        .ChartArea.AxisZ.ShouldSerializeUnitMajor()
        .ChartArea.AxisZ.ShouldSerializeUnitMinor()

        ' register the dataset
        Chart3DDataSet = CType(.ChartGroups.Group0.ChartData.Set, C1.Win.C1Chart3D.Chart3DDataSetGrid)

        ' set record count
        Chart3DDataSet.RowCount = QueryGraph2DAllMember.Data.GetUpperBound(1) - QueryGraph2DAllMember.Data.GetLowerBound(1) + 1
        Chart3DDataSet.ColumnCount = QueryGraph2DAllMember.Data.GetUpperBound(0) - QueryGraph2DAllMember.Data.GetLowerBound(0) + 1

        Chart3DDataSet.RowOrigin = 0
        Chart3DDataSet.ColumnOrigin = 0
        Chart3DDataSet.RowDelta = 1
        Chart3DDataSet.ColumnDelta = 1

        ' draw points
        For MyEntry = QueryGraph2DAllMember.Data.GetLowerBound(0) To QueryGraph2DAllMember.Data.GetUpperBound(0)

          ' set values
          For MyGroup = QueryGraph2DAllMember.Data.GetLowerBound(1) To QueryGraph2DAllMember.Data.GetUpperBound(1)

            ' add columns
            Chart3DDataSet(MyEntry - 1, MyGroup - 1) = QueryGraph2DAllMember.Data.GetValue(MyEntry, MyGroup)

          Next

        Next

        ' set axis z
        With .ChartArea.AxisZ

          ' set auto major to true
          .AutoMajor = True
          .AnnoMethod = CType(2, C1.Win.C1Chart3D.AnnotationMethodEnum)

          ' set owm max min
          .AutoMax = False
          .AutoMin = False

          ' set high and low
          If MyA.MeasureMaxValue >= 0 Then
            GraphControl3D.ChartArea.AxisZ.Max = MyA.MeasureMaxValue * 1.1
          Else
            GraphControl3D.ChartArea.AxisZ.Max = 0
          End If

          If MyA.MeasureMinValue >= 0 Then
            GraphControl3D.ChartArea.AxisZ.Min = 0
          Else
            GraphControl3D.ChartArea.AxisZ.Min = MyA.MeasureMinValue * 1.1
          End If

          ' set format of labels
          .AnnoFormat = CType(0, C1.Win.C1Chart3D.FormatEnum)
          ' Runs after Max is set, because SetAxisFormats picks the label format from that value.
          SetAxisFormats(GraphControl3D.ChartArea.AxisZ, MyA.FormatStringToUse)

          ' double the unit because of 3d distance
          .UnitMajor = .UnitMajor * 2

        End With

        ' set color scheme
        With .ChartGroups
          GraphControl3D.ChartGroups.ContourStyles.Colors.RemoveAt(0)
        End With

        ' set color scheme
        With .ChartGroups.Group0
          ' color
          .Elevation.MeshTopColor = Color.Gainsboro

          ' 3d
          'JUST COMMENTING BECAUSE IF HERE ARE AREAS WITH UNDEFINED VALUES, THE PLAIN COLOR ALSO COLORS THEM WHITE
          .Elevation.IsShaded = True

          ' extra
          .Elevation.IsMeshed = True
          .Elevation.Transparency = 200
          .Contour.IsZoned = True

        End With

        ' repaint set true
        .Repaint = True

      End With

    Catch ex As Exception

    End Try

    ' end update
    GraphControl.EndUpdate()
    GraphControl3D.EndUpdate()

    ' set visible to true
    GraphControl.Visible = True     ' flickering
    GraphControl3D.Visible = True     ' flickering
    Splitter1.Visible = True

    ' set resize to true
    Me.ResizeRedraw = True

  End Sub

  ''' <summary>
  ''' A format containing % is always used as given. Otherwise Max decides: below 1000 keeps
  ''' Mformat, and values from 1000 up to a million switch to thousands. In .NET custom numeric
  ''' formats each comma before the decimal point divides by 1000, so a value of 5500 shows as 5.50
  ''' K. Values of a million or more show in millions, and a negative Max falls back to Mformat.
  ''' </summary>
  Private Sub SetAxisFormats(ByRef A As C1.Win.C1Chart3D.Chart3DAxis, ByVal Mformat As String)

    If Mformat.Contains("%") Then
      'is a percentage measure, format the y axis appropriately
      A.AnnoFormatString = Mformat
      Exit Sub

    ElseIf (A.Max >= 0 AndAlso A.Max < 1000) Then
      A.AnnoFormatString = Mformat
      Exit Sub

    ElseIf (A.Max >= 1000 AndAlso A.Max < 1000000) Then
      A.AnnoFormatString = "#,#0,.00 K"
      Exit Sub

    ElseIf A.Max >= 1000000 Then
      A.AnnoFormatString = "#,#0,,.00 M"
      Exit Sub

    Else
      A.AnnoFormatString = Mformat
      Exit Sub

    End If

  End Sub

#End Region

#End Region

End Class
End Namespace
