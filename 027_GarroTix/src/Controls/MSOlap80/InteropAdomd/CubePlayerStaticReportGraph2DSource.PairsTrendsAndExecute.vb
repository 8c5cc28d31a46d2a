' Builds and refreshes the 2D chart side of a static cube report. ExecuteQuery takes a table
' source, adopts its grid and query result, and has the result prepare graph data. It then either
' rebuilds a measure-pair graph through ResetGraphPairs, or marks every graph member for period
' addition and rebuilds the measure menus. ResetGraphPairs clones the all-measures member into a
' new pair member, swaps it into the member collection and stores it in menuSelectedMeasure.Tag,
' where ResetGraphTrends later finds it. OnPropertyChanged copies pair details from a chosen graph
' member into the query result and the table source's style, so the table and the chart agree.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.InteropAdomd
Imports C1.Win.C1Input
Imports C1.Win.C1Chart
Imports System.ComponentModel

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportGraph2DSource
    Inherits CubePlayerStaticReportBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle

    ''' <summary>
    ''' Does nothing when DoWe is False. Otherwise it builds a pair member from the first two
    ''' entries of QMs, which must hold at least two measures. With fewer, the indexing throws and
    ''' the outer empty Catch ends the method before any collection is touched. The whole body sits
    ''' in one Try, so any failure stops the rebuild at that point without being reported.
    ''' </summary>
    Public Overridable Sub ResetGraphPairs( _
 ByVal DoWe As Boolean _
, ByVal FPeriod As Integer _
, ByVal FType As String _
, ByVal DoWeHaveAverage As Boolean _
, ByVal QMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures _
, ByVal QMs As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures _
, ByVal QueryGraph2DAllM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMembers _
, ByVal IsScatter As Boolean _
, ByVal IsMeasureAsLabel As Boolean _
, ByVal IsItStDev As Boolean _
, ByVal MeasurePairSeparatePoints As Boolean _
, ByVal WatterFalls As Boolean _
)
        Dim QueryGraph2DAllMWithNewMeasures As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember("")
        Dim QueryMeasuresWithNewMeasures As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
        Dim ii1 As Integer
        Dim ii2 As Integer
        Dim Measure1_Index As Integer
        Dim Measure2_Index As Integer
        Dim cPairs As Integer
        Dim QG2AM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember
        Dim ex As Exception
        Dim ex1 As Exception

        If Not (DoWe) Then
            Exit Sub
        End If
        Try
            ' The pair member's name joins both captions. For example, captions "Sales" and "Cost"
            ' give "Sales - Cost".
            QueryGraph2DAllMWithNewMeasures = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember(QMs(0).MeasureCaption & " - " & QMs(1).MeasureCaption)
            ' Labels, groups, data and summary flags are copied from the first member flagged
            ' IsAllMeasure. If no member carries that flag, the new member keeps only the pair
            ' settings assigned after the loop.
            For Each QueryGraph2DMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In QueryGraph2DAllM
                If QueryGraph2DMember.IsAllMeasure Then
                    ' The new member's style interface points back at this control, so its chart
                    ' styling is answered by this instance.
                    QueryGraph2DAllMWithNewMeasures.IQueryGraph2DStyle = Me
                    For i32 As Integer = 0 To QueryGraph2DMember.LegendLabels.Count - 1
                        QueryGraph2DAllMWithNewMeasures.LegendLabels.Add(QueryGraph2DMember.LegendLabels(i32))
                    Next i32
                    For i33 As Integer = 0 To QueryGraph2DMember.DataLabels.Count - 1
                        QueryGraph2DAllMWithNewMeasures.DataLabels.Add(QueryGraph2DMember.DataLabels(i33))
                    Next i33
                    For i36 As Integer = 0 To QueryGraph2DMember.Groups.Count - 1
                        QueryGraph2DAllMWithNewMeasures.Groups.Add(QueryGraph2DMember.Groups(i36))
                    Next i36
                    For i37 As Integer = 0 To QueryGraph2DMember.GroupSetters.Count - 1
                        QueryGraph2DAllMWithNewMeasures.GroupSetters.Add(QueryGraph2DMember.GroupSetters(i37))
                    Next i37
                    ' The source member's Data is handed over through UpdateDataArray rather than
                    ' assigned directly.
                    QueryGraph2DAllMWithNewMeasures.UpdateDataArray(QueryGraph2DMember.Data)
                    QueryGraph2DAllMWithNewMeasures.DoWeHaveAverage = QueryGraph2DMember.DoWeHaveAverage
                    QueryGraph2DAllMWithNewMeasures.DoWeHaveMax = QueryGraph2DMember.DoWeHaveMax
                    QueryGraph2DAllMWithNewMeasures.DoWeHaveMin = QueryGraph2DMember.DoWeHaveMin
                    QueryGraph2DAllMWithNewMeasures.DoWeHaveTrends = QueryGraph2DMember.DoWeHaveTrends
                    QueryGraph2DAllMWithNewMeasures.ForecastPeriod = QueryGraph2DMember.ForecastPeriod
                    QueryGraph2DAllMWithNewMeasures.ForecastType = QueryGraph2DMember.ForecastType
                    ' All three branches leave QueryMeasuresInMDX holding exactly the entries of
                    ' QMeasures, in their original order. The list is created when Nothing, filled
                    ' when empty, and cleared and refilled otherwise, so no stale measures remain.
                    If QueryGraph2DAllMWithNewMeasures.QueryMeasuresInMDX Is Nothing Then
                        QueryGraph2DAllMWithNewMeasures.QueryMeasuresInMDX = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
                        For Each qm31 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QMeasures
                            QueryGraph2DAllMWithNewMeasures.QueryMeasuresInMDX.Add(qm31)
                        Next qm31
                    Else
                        If QueryGraph2DAllMWithNewMeasures.QueryMeasuresInMDX.Count < 1 Then
                            For Each qm31 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QMeasures
                                QueryGraph2DAllMWithNewMeasures.QueryMeasuresInMDX.Add(qm31)
                            Next qm31
                        Else
                            QueryGraph2DAllMWithNewMeasures.QueryMeasuresInMDX.Clear()
                            For Each qm31 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QMeasures
                                QueryGraph2DAllMWithNewMeasures.QueryMeasuresInMDX.Add(qm31)
                            Next qm31
                        End If

                    End If
                    ' Only the first all-measure member is used; any later ones are ignored.
                    Exit For
                End If
            Next QueryGraph2DMember
            QueryGraph2DAllMWithNewMeasures.IsAllMeasure = False
            QueryGraph2DAllMWithNewMeasures.IsPairMeasure = True
            QueryGraph2DAllMWithNewMeasures.IsItScatter = IsScatter
            QueryGraph2DAllMWithNewMeasures.IsMeasureAsLabel = IsMeasureAsLabel
            QueryGraph2DAllMWithNewMeasures.IsStDev = IsItStDev
            QueryGraph2DAllMWithNewMeasures.IsWatterFalls = WatterFalls
            QueryGraph2DAllMWithNewMeasures.MeasurePairSeparatePoints = MeasurePairSeparatePoints
            QueryGraph2DAllMWithNewMeasures.Measure1Format = QMs(0).FormatStringOriginal
            QueryGraph2DAllMWithNewMeasures.Measure2Format = QMs(1).FormatStringOriginal
            QueryGraph2DAllMWithNewMeasures.Measure1UniqueName = QMs(0).MeasureName
            QueryGraph2DAllMWithNewMeasures.Measure2UniqueName = QMs(1).MeasureName
            ' PairMeasureNames keeps both captions with a four-bar separator. For example, "Sales"
            ' and "Cost" give "Sales||||Cost".
            QueryGraph2DAllMWithNewMeasures.PairMeasureNames = QMs(0).MeasureCaption & "||||" & QMs(1).MeasureCaption
            ' Both indexes start at -1, which marks a measure not found in QMeasures.
            Measure1_Index = -1
            Measure2_Index = -1
            cPairs = 0
            ' Each index is the first position in QMeasures whose MeasureName matches. For
            ' example, with QMeasures [Sales, Cost, Margin] and QMs [Margin, Sales], Measure1index
            ' becomes 2 and Measure2index becomes 0.
            For ii1 = 0 To QMeasures.Count - 1
                If QMs(0).MeasureName = QMeasures(ii1).MeasureName Then
                    Measure1_Index = ii1
                    Exit For
                End If
            Next ii1
            For ii2 = 0 To QMeasures.Count - 1
                If QMs(1).MeasureName = QMeasures(ii2).MeasureName Then
                    Measure2_Index = ii2
                    Exit For
                End If
            Next ii2
            QueryGraph2DAllMWithNewMeasures.Measure1index = Measure1_Index
            QueryGraph2DAllMWithNewMeasures.Measure2index = Measure2_Index

            ' If either pair measure is missing from QMeasures, the method returns before
            ' touching QueryGraph2DAllM, so the existing pair member stays in place.
            If Measure1_Index = -1 Or Measure2_Index = -1 Then
                Exit Sub
            End If
            ' The loop exits right after Remove, so the enumeration never continues over the
            ' changed collection. At most one earlier pair member is removed per call.
            For Each QG2AM In QueryGraph2DAllM
                If QG2AM.IsPairMeasure Then
                    QueryGraph2DAllM.Remove(QG2AM)
                    Exit For
                End If
            Next QG2AM
            QueryGraph2DAllM.Add(QueryGraph2DAllMWithNewMeasures, True)
            ' Storing the member in the Tag makes it the selected measure. ResetGraphTrends and
            ' ExecuteQuery read it back from there.
            menuSelectedMeasure.Tag = QueryGraph2DAllMWithNewMeasures
            If menuSelectedMeasure.Tag Is Nothing Then
                Exit Sub
            End If
            If Not menuSelectedMeasure.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember) Then
                Exit Sub
            End If

            ' The control's caption follows the graph name of the new pair member.
            Caption = QueryGraph2DAllMWithNewMeasures.GraphName
            Try
                ' The 3D defaults are depth 10, rotation 10 and elevation 10. A graph style whose
                ' QueryGraph2DType is 1 gets elevation 75 instead. Errors while pushing these
                ' values to the style are discarded and the rebuild goes on.
                If Show3D AndAlso Not mvarIQueryGraphStyle Is Nothing Then
                    mvarShow3DDepth = 10
                    mvarShow3DElevation = 10
                    If mvarIQueryGraphStyle.QueryGraph2DType = 1 Then mvarShow3DElevation = 75
                    mvarShow3DRotation = 10
                    mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
                    mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
                    mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
                End If
            Catch ex1
            End Try
            QueryStaticResult.LastMeasureName = QueryGraph2DAllMember.GraphName
            mvarLastMeasure = QueryStaticResult.LastMeasureName
            ' mvarIQueryGraphStyle is updated only when a graph style is assigned.
            If Not mvarIQueryGraphStyle Is Nothing Then
                mvarIQueryGraphStyle.LastMeasure = QueryStaticResult.LastMeasureName
            End If

            ' AddPeriods is set True only around InitialiseChart2d and set back to False straight
            ' after. ResetGraphTrends and the normal path of ExecuteQuery bracket the chart build
            ' the same way.
            QueryGraph2DAllMWithNewMeasures.AddPeriods = True
            ' The member receives the query result's whole member collection, so it can reach the
            ' other graph members.
            QueryGraph2DAllMWithNewMeasures.QueryGraphSviMemberiKojeImam = QueryStaticResult.QueryGraph2DAllMembers

            ' Grid is assigned before InitialiseChart2d, so the chart build has the current grid
            ' available.
            QueryGraph2DAllMWithNewMeasures.Grid = Grid
            QueryGraph2DAllMWithNewMeasures.InitialiseChart2d()
            QueryGraph2DAllMWithNewMeasures.AddPeriods = False

        Catch ex
        End Try
    End Sub
    ''' <summary>
    ''' Applies forecast, average, max, min and stacking settings to whatever member is stored in
    ''' menuSelectedMeasure.Tag, then rebuilds its chart. The type test compares exact types, so a
    ''' Tag holding a derived type is ignored as well.
    ''' </summary>
    Public Overridable Sub ResetGraphTrends(ByVal DoWe As Boolean, ByVal FPeriod As Integer, ByVal FType As String, ByVal DoWeHaveAverage As Boolean, ByVal DoWeHaveMax As Boolean, ByVal DoWeHaveMin As Boolean, ByVal IfStacked As Boolean)
        Dim QueryGraph2DAllMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember
        If menuSelectedMeasure.Tag Is Nothing Then
            Exit Sub
        End If
        If Not menuSelectedMeasure.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember) Then
            Exit Sub
        End If

        QueryGraph2DAllMember = menuSelectedMeasure.Tag
        QueryGraph2DAllMember.DoWeHaveTrends = DoWe
        QueryGraph2DAllMember.ForecastType = FType
        QueryGraph2DAllMember.ForecastPeriod = FPeriod
        QueryGraph2DAllMember.DoWeHaveAverage = DoWeHaveAverage
        QueryGraph2DAllMember.DoWeHaveMax = DoWeHaveMax
        QueryGraph2DAllMember.DoWeHaveMin = DoWeHaveMin
        QueryGraph2DAllMember.IfStacked = IfStacked
        QueryGraph2DAllMember.AddPeriods = True
        ' The AddPeriods flag is raised only for this chart build and is lowered afterwards,
        ' matching the other rebuild paths.
        QueryGraph2DAllMember.InitialiseChart2d()
        QueryGraph2DAllMember.AddPeriods = False
    End Sub

    ''' <summary>
    ''' Reads the chart's current state back into the mvar fields. Only the first chart group is
    ''' consulted. The 3D values are refreshed only when Use3D is set; otherwise they keep their
    ''' earlier values. Any exception leaves the fields read so far and skips the rest.
    ''' </summary>
    Public Overridable Sub CheckGraphProperties()
        Try
            With Me
                .mvarShow3D = GraphControl.ChartGroups(0).Use3D
                If .mvarShow3D Then
                    .mvarShow3DDepth = GraphControl.ChartArea.PlotArea.View3D.Depth
                    .mvarShow3DElevation = GraphControl.ChartArea.PlotArea.View3D.Elevation
                    .mvarShow3DRotation = GraphControl.ChartArea.PlotArea.View3D.Rotation
                    .mvarShow3DShading = GraphControl.ChartArea.PlotArea.View3D.Shading
                End If
                .mvarShowInverted = GraphControl.ChartArea.Inverted
                ' A labels flag is True as soon as the axis has any value label. ShowLabels and
                ' ShowLabelsX are both read from the X axis.
                .mvarShowLabels = GraphControl.ChartArea.AxisX.ValueLabels.Count > 0
                .mvarShowLabelsX = GraphControl.ChartArea.AxisX.ValueLabels.Count > 0
                .mvarShowLabelsY = GraphControl.ChartArea.AxisY.ValueLabels.Count > 0
                .mvarShowLegend = GraphControl.Legend.Visible
                .mvarShowOutline = GraphControl.ChartGroups(0).ShowOutline
                .mvarShowStacked = GraphControl.ChartGroups(0).Stacked
                ' A grid-lines flag is True only when both the major and the minor grid of that
                ' axis are visible.
                .mvarGridLinesAxisX = (GraphControl.ChartArea.AxisX.GridMajor.Visible AndAlso GraphControl.ChartArea.AxisX.GridMinor.Visible)
                .mvarGridLinesAxisY = (GraphControl.ChartArea.AxisY.GridMajor.Visible AndAlso GraphControl.ChartArea.AxisY.GridMinor.Visible)
                .mvarAxisXVisible = GraphControl.ChartArea.AxisX.Visible
                .mvarAxisYVisible = GraphControl.ChartArea.AxisY.Visible
                .mvarAxisXReversed = GraphControl.ChartArea.AxisX.Reversed
                .mvarAxisYReversed = GraphControl.ChartArea.AxisY.Reversed
            End With
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Creates fresh menu items on each call. Only the seven chart-type items are attached, under
    ''' Graph Type. The selected-measure and style items are only created here.
    ''' </summary>
    Friend Overrides Sub PreparePopupMenu()
        menuGraphType = New ToolStripMenuItem("Graph Type")
        menuSelectedMeasure = New ToolStripMenuItem("Selected Measure")
        menuGraphStyle = New ToolStripMenuItem("menuGraphStyle")
        menuGraphStyleVisualStyle = New ToolStripMenuItem("menuGraphStyleVisualStyles")
        menuGraphStyleBackground = New ToolStripMenuItem("menuGraphStyleBackground")
        menuGraphStylePointSize = New ToolStripMenuItem("Point_size")
        menuGraphStyleLineThicknes = New ToolStripMenuItem("Line_thicknes")
        menuGraphStyleLabelAngle = New ToolStripMenuItem("Label_angle")
        menuGraphStyleLabelAngle_000 = New ToolStripMenuItem("Label_angle_000")
        menuGraphStyleLabelAngle_090 = New ToolStripMenuItem("Label_angle_090")
        menuGraphStyleLabelAngle_180 = New ToolStripMenuItem("Label_angle_180")
        menuGraphStyleLabelAngle_270 = New ToolStripMenuItem("Label_angle_270")
        menuGraphStyleLabelAngle_Reset = New ToolStripMenuItem("Label_angle_reset")

        menuGraphTypeBar = New ToolStripMenuItem("Bar")
        menuGraphTypeStackedbar = New ToolStripMenuItem("Stacked Bar")
        menuGraphTypePie = New ToolStripMenuItem("Pie")
        menuGraphTypeArea = New ToolStripMenuItem("Area")
        menuGraphTypeLine = New ToolStripMenuItem("Line")
        menuGraphTypePolar = New ToolStripMenuItem("Polar")
        menuGraphTypeRadar = New ToolStripMenuItem("Radar")

        menuGraphType.DropDownItems.Add(menuGraphTypeBar)
        menuGraphType.DropDownItems.Add(menuGraphTypeStackedbar)
        menuGraphType.DropDownItems.Add(menuGraphTypePie)
        menuGraphType.DropDownItems.Add(menuGraphTypeArea)
        menuGraphType.DropDownItems.Add(menuGraphTypeLine)
        menuGraphType.DropDownItems.Add(menuGraphTypePolar)
        menuGraphType.DropDownItems.Add(menuGraphTypeRadar)
    End Sub

    ''' <summary>
    ''' PropertyChanged is raised first for every property. Only Graph2DMeasureChanged gets further
    ''' handling, and only when MyData is exactly a QueryGraph2DAllMember and a query result exists.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
        RaiseEvent PropertyChanged(Me, MyProperty, MyData)
        Select Case MyProperty
            Case PropertyEnum.Graph2DMeasureChanged
                If MyData Is Nothing Then Exit Sub
                If Not MyData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember) Then Exit Sub
                If QueryStaticResult Is Nothing Then Exit Sub
                QueryStaticResult.LastMeasureName = CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember).GraphName
                ' Without an assigned graph style, only LastMeasureName on the query result
                ' changes. The pair state is synchronised only inside the style branch below.
                If Not mvarIQueryGraphStyle Is Nothing Then
                    mvarIQueryGraphStyle.LastMeasure = QueryStaticResult.LastMeasureName
                End If
                If Not mvarIQueryGraphStyle Is Nothing Then
                    mvarIQueryGraphStyle.LastMeasure = QueryStaticResult.LastMeasureName
                    mvarLastMeasure = QueryStaticResult.LastMeasureName
                    Dim QMEasureBemyGraph As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember = CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember)
                    ' For a pair member, its unique names and formats go to the query result and
                    ' then into the table style under matching keys. Any other member clears those
                    ' keys to False and empty strings. This relies on ExecuteQuery having set the
                    ' table source first.
                    If QMEasureBemyGraph.IsPairMeasure = True Then
                        QueryStaticResult.DoWeHavePairs = True
                        QueryStaticResult.PairsM1UN = QMEasureBemyGraph.Measure1UniqueName
                        QueryStaticResult.PairsM2UN = QMEasureBemyGraph.Measure2UniqueName
                        QueryStaticResult.PairsM1Format = QMEasureBemyGraph.Measure1Format
                        QueryStaticResult.PairsM2Format = QMEasureBemyGraph.Measure2Format

                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHavePairs", QueryStaticResult.DoWeHavePairs)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1UN", QueryStaticResult.PairsM1UN)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2UN", QueryStaticResult.PairsM2UN)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1Format", QueryStaticResult.PairsM1Format)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2Format", QueryStaticResult.PairsM2Format)
                    Else
                        QueryStaticResult.DoWeHavePairs = False
                        QueryStaticResult.PairsM1UN = ""
                        QueryStaticResult.PairsM2UN = ""
                        QueryStaticResult.PairsM1Format = ""
                        QueryStaticResult.PairsM2Format = ""
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHavePairs", False)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1UN", "")
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2UN", "")
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1Format", "")
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2Format", "")
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Exposes the menu item whose Tag holds the currently selected graph member.
    ''' </summary>
    Public ReadOnly Property SelectedMeasure() As System.Windows.Forms.ToolStripMenuItem
        Get
            Return menuSelectedMeasure
        End Get
    End Property
    Public ReadOnly Property SelectedGraphs() As System.Windows.Forms.ToolStripMenuItem
        Get
            Return menuGraphType
        End Get
    End Property

    ''' <summary>
    ''' The setter calls InitialiseGraphStyle right after storing the value, so a newly assigned
    ''' style takes effect at once.
    ''' </summary>
    Public Overridable Property IQueryGraphStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle
        Get
            Return mvarIQueryGraphStyle
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle)
            mvarIQueryGraphStyle = Value
            InitialiseGraphStyle()
        End Set
    End Property

    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerStaticReportTableSource
        Get
            Return mvarTableSource
        End Get
    End Property
    ''' <summary>
    ''' Grid is taken from the source before the query result is checked, so a source without a
    ''' result still changes Grid. The last measure is restored only when a graph style is assigned.
    ''' It uses mvarLastMeasure when that is not empty, and otherwise the first query measure's
    ''' name.
    ''' </summary>
    Public Overloads Sub ExecuteQuery(ByRef MyTableSource As CubePlayerStaticReportTableSource)
        Dim Ex As Exception
        If MyTableSource Is Nothing Then Exit Sub
        mvarTableSource = MyTableSource
        Me.Grid = mvarTableSource.GridQueryControl
        If MyTableSource.QueryStaticResult Is Nothing Then Exit Sub
        mvarQueryStaticResult = MyTableSource.QueryStaticResult
        If Not Me.mvarIQueryGraphStyle Is Nothing Then
            If Not mvarLastMeasure.Equals(String.Empty) Then
                Me.QueryStaticResult.SetLastMeasure(mvarLastMeasure)
            Else
                If MyTableSource.QueryStaticResult.QueryMeasures.Count > 0 Then Me.QueryStaticResult.SetLastMeasure(MyTableSource.QueryStaticResult.QueryMeasures(0).MeasureName)
            End If
        End If
        ' CubesGridRefreshed is raised before graph data is prepared, so listeners see the refresh
        ' ahead of the new graph data.
        MyBase.OnPropertyChanged(PropertyEnum.CubesGridRefreshed, Nothing)
        Try
            ' Failures in PrepareGraphData are discarded, and the method goes on with whatever
            ' graph members the result already holds.
            QueryStaticResult.PrepareGraphData(MyTableSource.GridQueryControl)
        Catch Ex
        End Try
        PrepareGraphMeasureMenus_PairMeasures()
        ' Every member receives the result's IfStacked value before either chart path runs.
        For Each qgA As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In QueryStaticResult.QueryGraph2DAllMembers
            qgA.IfStacked = QueryStaticResult.IfStacked
        Next qgA
        ' The stored pair names are looked up again in the fresh result. The local list gets M1
        ' first and M2 second, which is the order ResetGraphPairs reads as QMs(0) and QMs(1). For
        ' example, PairsM1UN Cost and PairsM2UN Sales give [Cost, Sales] whatever order the result
        ' lists them in.
        If QueryStaticResult.DoWeHavePairs Then
            Dim DoWeHaveM1 As Boolean = False
            Dim DoWeHaveM2 As Boolean = False
            Dim QueryMeasures As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures
            For Each QueMea As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                If QueMea.MeasureName = QueryStaticResult.PairsM1UN Then
                    DoWeHaveM1 = True
                    QueryMeasures.Add(QueMea)
                    Exit For
                End If
            Next QueMea
            For Each QueMea As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                If QueMea.MeasureName = QueryStaticResult.PairsM2UN Then
                    DoWeHaveM2 = True
                    QueryMeasures.Add(QueMea)
                    Exit For
                End If
            Next QueMea
            Dim QueryGraph2DAllMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMembers = QueryStaticResult.QueryGraph2DAllMembers
            ' The pair path runs only when both measures still exist. If either is missing, the
            ' normal path below runs even though DoWeHavePairs stays True.
            If DoWeHaveM1 AndAlso DoWeHaveM2 Then
                Me.Grid = mvarTableSource.GridQueryControl
                Me.ResetGraphPairs(QueryStaticResult.DoWeHavePairs _
                    , 0 _
                    , "" _
                    , QueryStaticResult.DoWeHaveAverage _
                    , QueryStaticResult.QueryMeasures _
                    , QueryMeasures _
                    , QueryGraph2DAllMembers _
                    , QueryStaticResult.ScatterGraph _
                    , QueryStaticResult.MeasureAsLabel _
                    , QueryStaticResult.StDev _
                    , QueryStaticResult.MeasurePairSeparatePoints _
                    , QueryStaticResult.WatterFalls _
                    )
                QueryStaticResult.LastMeasureName = QueryGraph2DAllMember.GraphName
                mvarLastMeasure = QueryStaticResult.LastMeasureName
                If Not mvarIQueryGraphStyle Is Nothing Then
                    mvarIQueryGraphStyle.LastMeasure = QueryStaticResult.LastMeasureName
                End If
                Dim KojeBira As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember = Nothing
                ' Listeners of Graph2DDataChanged receive the selected member's Data, or Nothing
                ' when the Tag is empty.
                KojeBira = CType(menuSelectedMeasure.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember)
                If Not KojeBira Is Nothing Then
                    MyBase.OnPropertyChanged(PropertyEnum.Graph2DDataChanged, KojeBira.Data)
                Else
                    MyBase.OnPropertyChanged(PropertyEnum.Graph2DDataChanged, Nothing)
                End If
                ' This early exit skips the AddPeriods toggling that the normal path does.
                PrepareGraphMeasureMenus_NoExecute()
                PrepareGraph3D()
                Exit Sub
            End If
        End If

        ' In the normal path, DrawMyChart is cleared and every member gets AddPeriods while the
        ' data-changed event and the menu rebuild run. The flag is then lowered for all members
        ' before the 3D setup.
        DrawMyChart = ""
        For Each qgA As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In QueryStaticResult.QueryGraph2DAllMembers
            qgA.AddPeriods = True
        Next qgA
        MyBase.OnPropertyChanged(PropertyEnum.Graph2DDataChanged, Nothing)
        PrepareGraphMeasureMenus()
        For Each qgA As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember In QueryStaticResult.QueryGraph2DAllMembers
            qgA.AddPeriods = False
        Next qgA
        PrepareGraph3D()
    End Sub
#Region "Run When Events Are Raised in"
    ''' <summary>
    ''' Handles the Area item in the Graph Type menu. SetGraphProperties runs after the chart and
    ''' mvarGraphType are set, and before the graph style is updated.
    ''' </summary>
    Public Overridable Sub OnMenuGraphTypeArea(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeArea.Click
        ' The type is kept in three places: the chart, mvarGraphType and the graph style. The
        ' style is written last, and only when a graph style is assigned.
        GraphControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Area
        mvarGraphType = Chart2DTypeEnum.Area
        SetGraphProperties()
        If Not mvarIQueryGraphStyle Is Nothing Then
            mvarIQueryGraphStyle.QueryGraph2DType = Chart2DTypeEnum.Area
        End If
    End Sub
#End Region
End Class
End Namespace
