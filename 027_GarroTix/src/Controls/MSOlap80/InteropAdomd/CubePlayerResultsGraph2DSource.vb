' Drives a two-dimensional graph from the query result held in a CubePlayerResultsTableSource,
' extending CubePlayerGraph2DSource with query execution, measure-change handling and splitter
' tracking. ExecuteQuery checks the measures and fills the graph data from the table's grid on its
' first pass only. It then raises executing and executed notifications and rebuilds the measure
' menus, with AddPeriods switched on for every graph member only around those menu calls, before
' handing over to PrepareGraph3D. OnPropertyChanged re-raises each notification as PropertyChanged
' and, when the graph measure changes, keeps the pair-measure settings in QueryTableResult and the
' shared table style in step. The splitter handler stores the splitter position as a percentage of
' the panel width in both places.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports COLE = C1.Win.C1Chart
Imports CL = C1.Win.C1Chart.ChartLabel
Imports C3D = C1.Win.C1Chart3D
Imports C3ST = C1.Win.C1Chart3D.SequenceTypeEnum

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource

#Region " Component Designer generated code "

    ''' <summary>
    ''' MyBase.Dispose sits in the Finally block, so the base class is disposed even when disposing
    ''' the designer container throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then

                If Not (components Is Nothing) Then
                    components.Dispose()
                End If

            End If
        Catch ex As Exception

        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    End Sub

#End Region
#Region " Global Variables "
    ''' <summary>
    ''' Raised by OnPropertyChanged for every property value, before this class does its own
    ''' handling of that value.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangeHandler

    ''' <summary>
    ''' Holds -1 until the user first moves Splitter1; AfterSplitterMoves then stores the pixel
    ''' position here.
    ''' </summary>
    Private LastSplitterPosition As Integer = -1
    Private LastSplitter3DPositionPercent As Integer = -1
    Private mvarGraph3DMouseRow As Integer
    Private mvarGraph3DMouseColumn As Integer
    Private mvarIQueryGraph2DStyle As IQueryGraph2DStyle
#End Region
#Region " Initialization and termination "
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' The graph style is handed to the base constructor before the designer setup runs, so
    ''' InitializeComponent sees a base that is already configured.
    ''' </summary>
    Public Sub New(ByRef MyIQueryGraphStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle)
        MyBase.New(MyIQueryGraphStyle)

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
#End Region
#Region " Private Functions "

    ''' <summary>
    ''' Copies dictionary keys 1 to 50 into DataPoint1Color to DataPoint50Color, key 190 into
    ''' BackgroundColor and key 200 into PlotAreaColor. For example, dd(7) becomes DataPoint7Color.
    ''' The indexer throws KeyNotFoundException for any absent key, so dd must hold all 52 keys.
    ''' </summary>
    Private Function GraphSchemaToCollection(ByVal dd As Dictionary(Of Integer, Color)) As QueryGraphColorSchema

        Dim mvarColorSchema As New QueryGraphColorSchema
        If mvarColorSchema Is Nothing Then Return Nothing
        With mvarColorSchema

            .DataPoint1Color = dd(1)
            .DataPoint2Color = dd(2)
            .DataPoint3Color = dd(3)
            .DataPoint4Color = dd(4)
            .DataPoint5Color = dd(5)
            .DataPoint6Color = dd(6)
            .DataPoint7Color = dd(7)
            .DataPoint8Color = dd(8)
            .DataPoint9Color = dd(9)
            .DataPoint10Color = dd(10)
            .DataPoint11Color = dd(11)
            .DataPoint12Color = dd(12)
            .DataPoint13Color = dd(13)
            .DataPoint14Color = dd(14)
            .DataPoint15Color = dd(15)
            .DataPoint16Color = dd(16)
            .DataPoint17Color = dd(17)
            .DataPoint18Color = dd(18)
            .DataPoint19Color = dd(19)
            .DataPoint20Color = dd(20)
            .DataPoint21Color = dd(21)
            .DataPoint22Color = dd(22)
            .DataPoint23Color = dd(23)
            .DataPoint24Color = dd(24)
            .DataPoint25Color = dd(25)
            .DataPoint26Color = dd(26)
            .DataPoint27Color = dd(27)
            .DataPoint28Color = dd(28)
            .DataPoint29Color = dd(29)
            .DataPoint30Color = dd(30)
            .DataPoint31Color = dd(31)
            .DataPoint32Color = dd(32)
            .DataPoint33Color = dd(33)
            .DataPoint34Color = dd(34)
            .DataPoint35Color = dd(35)
            .DataPoint36Color = dd(36)
            .DataPoint37Color = dd(37)
            .DataPoint38Color = dd(38)
            .DataPoint39Color = dd(39)
            .DataPoint40Color = dd(40)
            .DataPoint41Color = dd(41)
            .DataPoint42Color = dd(42)
            .DataPoint43Color = dd(43)
            .DataPoint44Color = dd(44)
            .DataPoint45Color = dd(45)
            .DataPoint46Color = dd(46)
            .DataPoint47Color = dd(47)
            .DataPoint48Color = dd(48)
            .DataPoint49Color = dd(49)
            .DataPoint50Color = dd(50)
            .BackgroundColor = dd(190)
            .PlotAreaColor = dd(200)
        End With
        Return mvarColorSchema

    End Function
#End Region
#Region " Methods of Interface IGraphSurface "
    ''' <summary>
    ''' The event fires first, so subscribers see every change, including executing and executed
    ''' notices, before the measure state below is updated. Only Graph2DMeasureChanged gets further
    ''' handling here.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)

        RaiseEvent PropertyChanged(Me, MyProperty, MyData)

        Select Case MyProperty

            Case PropertyEnum.Graph2DMeasureChanged

                If MyData Is Nothing Then Exit Sub
                ' The check compares exact types, so an object of a type derived from
                ' QueryGraph2DAllMember is ignored here.
                If Not MyData.GetType Is GetType(QueryGraph2DAllMember) Then Exit Sub
                If QueryTableResult Is Nothing Then Exit Sub

                ' The measure name is recorded on the result even when no graph style is set; the
                ' style and mvarLastMeasure are updated only when one is present.
                QueryTableResult.LastMeasureName = DirectCast(MyData, QueryGraph2DAllMember).GraphName
                If mvarIQueryGraphStyle IsNot Nothing Then

                    mvarIQueryGraphStyle.LastMeasure = QueryTableResult.LastMeasureName
                    mvarLastMeasure = QueryTableResult.LastMeasureName

                    Dim QueryGraphSvi As QueryGraph2DAllMember = CType(MyData, QueryGraph2DAllMember)

                    ' Both unique names and formats are written to QueryTableResult and to the
                    ' shared table style under the same string keys. This lets the table view and
                    ' a later ExecuteQuery pick up the same pair.
                    If QueryGraphSvi.IsPairMeasure = True Then


                        QueryTableResult.DoWeHavePairs = True
                        QueryTableResult.PairsM1UN = QueryGraphSvi.Measure1UniqueName
                        QueryTableResult.PairsM2UN = QueryGraphSvi.Measure2UniqueName
                        QueryTableResult.PairsM1Format = QueryGraphSvi.Measure1Format
                        QueryTableResult.PairsM2Format = QueryGraphSvi.Measure2Format

                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHavePairs", QueryTableResult.DoWeHavePairs)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1UN", QueryTableResult.PairsM1UN)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2UN", QueryTableResult.PairsM2UN)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1Format", QueryTableResult.PairsM1Format)
                        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2Format", QueryTableResult.PairsM2Format)

                    Else

                        ' A non-pair measure clears all five pair settings in both places, so no
                        ' stale pair survives a switch away from a pair measure.
                        QueryTableResult.DoWeHavePairs = False
                        QueryTableResult.PairsM1UN = ""
                        QueryTableResult.PairsM2UN = ""
                        QueryTableResult.PairsM1Format = ""
                        QueryTableResult.PairsM2Format = ""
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
    ''' A Nothing source returns at once without touching any state, and PrepareGraph3D is not
    ''' called. A source whose QueryTableResult is Nothing skips straight to PrepareGraph3D.
    ''' </summary>
    Public Sub ExecuteQuery(ByRef MyQueryTableSource As CubePlayerResultsTableSource)

        If MyQueryTableSource Is Nothing Then Exit Sub

        QueryTableSource = MyQueryTableSource

        If QueryTableResult IsNot Nothing Then

            ' The remembered measure is put back on the result only when a style exists and a
            ' measure name was recorded earlier.
            If mvarIQueryGraphStyle IsNot Nothing AndAlso Not mvarLastMeasure.Equals(String.Empty) Then QueryTableResult.SetLastMeasure(mvarLastMeasure)

            If QueryTableResult.QueryMeasures IsNot Nothing Then
                For Each MeasureItem As QueryMeasure In QueryTableResult.QueryMeasures
                    ' The first failed measure shows a warning and ends the whole execution. In
                    ' that case neither the notifications nor the menus nor PrepareGraph3D run.
                    If MeasureItem.IsFailedMeasure Then
                        MessageBox.Show(My.Resources.CubePlayerLocalization.ELEMENT_MEASURE & ":" & vbCrLf & "               " & MeasureItem.MeasureCaption & vbCrLf & _
                                        My.Resources.CubePlayerLocalization.Z0030_MEASURE_CONTAINS_1 & "." & vbCrLf & _
                                        My.Resources.CubePlayerLocalization.Z0030_MEASURE_CONTAINS_2 & ".", _
                                        "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Next
            End If

            OnPropertyChanged(PropertyEnum.GraphQueryExecuting, Nothing)

            ' The flag is set to True once the grid data has been prepared. Later calls for the
            ' same result skip PrepareGraphData and reuse the existing QueryGraph2DAllMembers.
            If Not QueryTableResult.GraphExecutionFirstPass Then
                Grid = MyQueryTableSource.GridQueryControl
                Dim GridControl As C1.Win.C1FlexGrid.C1FlexGrid = MyQueryTableSource.GridQueryControl
                QueryTableResult.PrepareGraphData(GridControl, GraphType, GraphControl.ChartGroups)
                QueryGraphSviMemberi = QueryTableResult.QueryGraph2DAllMembers
                QueryTableResult.GraphExecutionFirstPass = True
            End If

            ' Reassigned on every call, so the member list also reflects a result that was
            ' prepared on an earlier pass.
            QueryGraphSviMemberi = QueryTableResult.QueryGraph2DAllMembers

            OnPropertyChanged(PropertyEnum.GraphQueryExecuted, Nothing)

            PrepareGraphMeasureMenus_AddPeriods()

            ' Copies the result's stacked setting onto each graph member before the pair and menu
            ' logic uses them.
            For Each GraphMember As QueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                GraphMember.IfStacked = QueryTableResult.IfStacked
            Next

            ' Each stored unique name is matched against MeasureName, and only the first match is
            ' taken. PairMeasures therefore always lists measure 1 before measure 2.
            If QueryTableResult.DoWeHavePairs Then

                Dim FoundMeasure1 As Boolean = False
                Dim FoundMeasure2 As Boolean = False
                Dim PairMeasures As New QueryMeasures

                For Each MeasureItem As QueryMeasure In QueryTableResult.QueryMeasures
                    If MeasureItem.MeasureName = QueryTableResult.PairsM1UN Then
                        FoundMeasure1 = True
                        PairMeasures.Add(MeasureItem)
                        Exit For
                    End If
                Next

                For Each MeasureItem As QueryMeasure In QueryTableResult.QueryMeasures
                    If MeasureItem.MeasureName = QueryTableResult.PairsM2UN Then
                        FoundMeasure2 = True
                        PairMeasures.Add(MeasureItem)
                        Exit For
                    End If
                Next

                Dim GraphMembers As QueryGraph2DAllMembers = QueryTableResult.QueryGraph2DAllMembers

                ' AddPeriods is True only for the duration of ResetGraphPairMeasures and
                ' PrepareGraphMeasureMenus_NoExecute and is reset to False afterwards.
                If FoundMeasure1 AndAlso FoundMeasure2 Then

                    For Each GraphMember As QueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                        GraphMember.AddPeriods = True
                    Next

                    ResetGraphPairMeasures(QueryTableResult.DoWeHavePairs, 0, "", QueryTableResult.DoWeHaveAverage, QueryTableResult.QueryMeasures, PairMeasures, GraphMembers, QueryTableResult.ScatterGraph, QueryTableResult.MeasureAsLabel, QueryTableResult.StDev, QueryTableResult.MeasurePairSeparatePoints)
                    PrepareGraphMeasureMenus_NoExecute()

                    For Each GraphMember As QueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                        GraphMember.AddPeriods = False
                    Next

                Else

                    ' If either measure of the pair is no longer in the query, the pair is dropped
                    ' from the result and the shared style. The menus are then built the same way
                    ' as when no pair was set.
                    QueryTableResult.DoWeHavePairs = False
                    QueryTableResult.PairsM1UN = ""
                    QueryTableResult.PairsM2UN = ""
                    QueryTableResult.PairsM1Format = ""
                    QueryTableResult.PairsM2Format = ""
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHavePairs", False)
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1UN", "")
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2UN", "")
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM1Format", "")
                    CubePlayerResultsTableSource.IQueryTableStyle.SetValue("PairsM2Format", "")

                    For Each GraphMember As QueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                        GraphMember.AddPeriods = True
                    Next

                    PrepareGraphMeasureMenus()

                    For Each GraphMember As QueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                        GraphMember.AddPeriods = False
                    Next

                End If

            Else

                ' Same bracketing as the pair case: AddPeriods is True only while
                ' PrepareGraphMeasureMenus runs.
                For Each GraphMember As QueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                    GraphMember.AddPeriods = True
                Next

                PrepareGraphMeasureMenus()

                For Each GraphMember As QueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                    GraphMember.AddPeriods = False
                Next

            End If

            ' Display mode is taken from the result only after the menus are built.
            mvarDisplayMode = QueryTableResult.DisplayMode

        End If

        ' Runs after a normal pass and also when QueryTableResult is Nothing, but not after either
        ' early exit above.
        PrepareGraph3D()

    End Sub

    Public Sub GraphSetVisible()
        Me.GraphControl.Visible = True
    End Sub
    ''' <summary>
    ''' When the result is in 3D mode, the splitter is placed at half the panel width. For example,
    ''' an 801-pixel panel gives 400.5, which CInt rounds to the even value 400. Otherwise nothing
    ''' changes.
    ''' </summary>
    Private Sub SetGRaphContolSpliter()
        If Me.QueryTableResult.Graph3D = True Then
            Me.Splitter1.SplitPosition = CInt(Me.Panel1.Width / 2)
        Else
            Return
        End If
    End Sub

    Private Sub AfterSplitterMoves(ByVal sender As Object, ByVal e As System.EventArgs) Handles Splitter1.SplitterMoved
        LastSplitterPosition = Splitter1.SplitPosition
        ' The quotient is a Double, so for example position 300 in an 800-pixel panel gives 37.5,
        ' which CInt rounds to even, giving 38. A zero panel width yields infinity or NaN, which
        ' CInt cannot convert.
        Dim SplitterPercent As Integer = CInt(LastSplitterPosition / Panel1.Width * 100)
        ' The flag is stored together with the percentage, so a saved value of 0 can be told apart
        ' from no saved position.
        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("DoWeHave3DsplitterPosition", True)
        CubePlayerResultsTableSource.IQueryTableStyle.SetValue("Splitter3DPositionPercent", SplitterPercent)
        QueryTableResult.Graph3DSplitterPosition = SplitterPercent
    End Sub
#End Region
End Class
End Namespace
