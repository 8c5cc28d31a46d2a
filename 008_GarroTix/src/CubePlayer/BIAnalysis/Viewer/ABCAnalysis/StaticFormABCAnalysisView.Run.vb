' Recolours an ABC analysis result in three passes when the Run button is clicked. First, cells of
' GridQueryResults get named segment styles. Next, the cells of one segment are passed to
' PrepareAxisXGraph and PrepareAxisXGrid. Last, the bars of ChartControl3D take those styles' back
' colours. StaticABCAnalysisMeasure supplies the cells, the pressed ribbon toggle picks
' SegmentType, ExpectedSegmentType or FoundSegmentType as each cell's segment, and the measure's
' Simulation caps how many segments are coloured in the Expected and Found views. The grid styles
' "AStyle" to "FStyle" are the shared colour source, and the local lCellA carries the grid pass's
' first applied style into the axis pass.
Imports C1.Win.C1Chart3D
Imports GarroTix.BIAnalysis.ABC
Imports GarroTixADOMDConstants
Imports GarroTixAdomdServer2000
Imports GarroTixInteropAdomdQueryContext
Imports GarroTixInteropAdomdSolution
Imports GarroTixInteropAdomdQueryParameter
Imports GarroTixInteropRepository
Imports GarroTix.Utility
Imports GarroTix.BIAnalysis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.SSAS.Wrapper
Imports GarroTix.SSAS.MetaData
Imports GarroTix.SSAS.Query

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Partial Public Class StaticFormABCAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

        ''' <summary>
        ''' Takes nothing from sender or e. Its inputs are all form state: StaticABCAnalysisMeasure,
        ''' the Pressed flags of RTBAnalysisABC, RTBAnalysisABCExpected and RTBAnalysisABCFound, the
        ''' named styles of GridQueryResults, and the fields mvarFixedRowCount and
        ''' mvarFixedColumnCount. Its outputs are grid cell styles and row and column sizes, the
        ''' axis controls, and the 3D chart's bar colours and header text.
        ''' </summary>
        Private Sub OnRBRun(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBRun.Click
            ' Cursor and status are restored at the end of the method. Each of the three stages
            ' below has its own Catch, so an exception in one stage is reported and the next
            ' stage still runs.
            Me.Cursor = Cursors.WaitCursor
            ' The status text stays visible through all three passes and is cleared only by the
            ' empty-string call at the end of the handler.
            Me.SetPanelStatus("Preparing the ABC+ Analysis view, please wait...")

            ' Called before the first Try, so it sits outside all three exception handlers. Apart
            ' from PrepareAxisXGraph and PrepareAxisXGrid, which the axis pass skips when it finds
            ' no cells, this is the only call in the handler made on the axis controls.
            ClearAxisControls(True, True)
            ' Declared outside the first Try because the axis-list stage reads it. It holds the
            ' first segment style applied to any cell in this run, or Nothing if no cell was
            ' coloured.
            Dim lCellA As C1.Win.C1FlexGrid.CellStyle = Nothing

            'Set the color for triangles
            Try
                ' Holds the grid's "DataStyle" when it exists. It is the neutral style that report
                ' and table cells are reset to before segment colours go on, and the same style
                ' object is assigned to every reset cell.
                Dim lCellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
                ' Used as the row index in every loop below, despite the name.
                Dim lX As Integer
                ' Used as the column index in every loop below.
                Dim lY As Integer
                ' Every grid call up to End With targets GridQueryResults, including the Styles
                ' lookups by name used for both the reset and the colouring.
                With Me.GridQueryResults
                    ' Named styles are looked up by name and tested against Nothing before use,
                    ' here and at every segment style below.
                    If Not .Styles("DataStyle") Is Nothing Then
                        lCellStyle = .Styles("DataStyle")
                    End If
                    ' Redraw is off while styles are set cell by cell and is switched back on at
                    ' the end of this block.
                    .Redraw = False
                    ' With no measure, or a measure with no cells, all preparation and colouring
                    ' is skipped. lCellA then stays Nothing, so no axis lists are built. Row and
                    ' column autosizing still runs.
                    If Not Me.StaticABCAnalysisMeasure Is Nothing AndAlso Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then
                        ' All three table sources get the same measure. The table calls come
                        ' before the graph calls because the Expected and Found graphs are passed
                        ' StaticCurrentABCAnalysisSimulation as it stands after the matching table
                        ' source's PrepareGrid has run.
                        Me.StaticABCAnalysisTableSource.PrepareGrid(Me.StaticABCAnalysisMeasure)
                        ' The Expected table source must be prepared before its
                        ' StaticCurrentABCAnalysisSimulation is read for the Expected graph two
                        ' calls below.
                        Me.StaticABCAnalysisTableExpectedSource.PrepareGrid(Me.StaticABCAnalysisMeasure)
                        ' The Found table source must be prepared before its
                        ' StaticCurrentABCAnalysisSimulation is read for the Found graph below.
                        Me.StaticABCAnalysisTableFoundSource.PrepareGrid(Me.StaticABCAnalysisMeasure)
                        ' The plain ABC graph takes only the measure and no simulation value, in
                        ' line with the ABC grid colouring, which does not look at Simulation.
                        Me.StaticABCAnalysisGraph2DSourceSegments.PrepareGraphABC(Me.StaticABCAnalysisMeasure)
                        ' The Expected graph gets the Expected table source's simulation value.
                        ' The grid colouring below reads Simulation from the measure itself, not
                        ' from this source.
                        Me.StaticABCAnalysisGraph2DSourceSegmentsExpected.PrepareGraphABCExpected(Me.StaticABCAnalysisMeasure, Me.StaticABCAnalysisTableExpectedSource.StaticCurrentABCAnalysisSimulation)
                        ' The Found graph gets the Found table source's simulation value, read
                        ' after that source's PrepareGrid.
                        Me.StaticABCAnalysisGraph2DSourceSegmentsFound.PrepareGraphABCFound(Me.StaticABCAnalysisMeasure, Me.StaticABCAnalysisTableFoundSource.StaticCurrentABCAnalysisSimulation)
                        ' Resets every cell that carries report or table user data to DataStyle,
                        ' so colours from an earlier run do not survive on cells that get no
                        ' segment this time. The type test is an exact match: a subclass of either
                        ' type is not reset.
                        For lX = 0 To .Rows.Count - 1
                            ' Both loops start at 0, so fixed rows and columns are scanned too.
                            ' Cells there are reset only if their user data passes the type test
                            ' below. Every grid cell is visited: for example, a grid of 200 rows
                            ' by 12 columns means 2,400 cells checked before colouring starts.
                            For lY = 0 To .Cols.Count - 1
                                ' AndAlso short-circuits, so GetType is called only after
                                ' GetUserData has returned something. A cell with no user data
                                ' skips both branches and keeps its style. GetUserData is called
                                ' again in each test rather than stored in a variable. For
                                ' example, a cell whose user data is a QueryTableCell fails this
                                ' test, matches the ElseIf, and is reset to DataStyle just the
                                ' same.
                                If Not .GetUserData(lX, lY) Is Nothing AndAlso True = (CType(.GetUserData(lX, lY), Object).GetType Is GetType(QueryStaticReportCell)) Then
                                    ' If the grid has no "DataStyle", nothing is reset. Cells keep
                                    ' whatever style they had before.
                                    If Not lCellStyle Is Nothing Then
                                        ' Assigns the shared DataStyle object, replacing any
                                        ' segment style the cell got in an earlier run.
                                        .SetCellStyle(lX, lY, lCellStyle)
                                    End If
                                ElseIf Not .GetUserData(lX, lY) Is Nothing AndAlso True = (CType(.GetUserData(lX, lY), Object).GetType Is GetType(QueryTableCell)) Then
                                    If Not lCellStyle Is Nothing Then
                                        .SetCellStyle(lX, lY, lCellStyle)
                                    End If
                                End If
                            Next
                        Next

                        ' Cells are coloured in collection order. If two cells share a Row and
                        ' Column, the later one's style is the one left on the grid.
                        For Each lQueryStaticReportCell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                            ' Select Case True picks the first pressed view in the order ABC,
                            ' Expected, Found. If none is pressed, no cell is coloured and lCellA
                            ' stays Nothing.
                            Select Case True
                                ' The plain ABC view colours by SegmentType and ignores the
                                ' simulation. Only A, B and C are handled, so cells in D, E or F
                                ' keep DataStyle.
                                Case RTBAnalysisABC.Pressed
                                    ' Worked case: a cell with SegmentType SegmentB gets "BStyle"
                                    ' at its Row and Column. A cell with SegmentType SegmentD
                                    ' matches no Case here, so it keeps the DataStyle it got from
                                    ' the reset, if it had qualifying user data.
                                    Select Case lQueryStaticReportCell.SegmentType
                                        Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                            ' A missing style means the cell is left as it is.
                                            ' That style can then never become lCellA.
                                            If Not .Styles("AStyle") Is Nothing Then
                                                ' Row and Column are used as grid coordinates as
                                                ' they stand, fixed rows and columns included. The
                                                ' chart pass below subtracts mvarFixedRowCount and
                                                ' mvarFixedColumnCount from the same two values.
                                                .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                ' Only the first style applied is kept. Which
                                                ' segment lists on the side axis therefore depends
                                                ' on the first coloured cell in collection order,
                                                ' not on segment rank. For example, if the first
                                                ' cell is in C and the second in A, the axis shows
                                                ' the C segment.
                                                If lCellA Is Nothing Then
                                                    ' Stores the style object taken from the Styles
                                                    ' collection. Its Name later reads "AStyle" and
                                                    ' selects the A branch of the axis pass.
                                                    lCellA = .Styles("AStyle")
                                                End If
                                            End If
                                        ' Each segment Case repeats the A pattern with its own
                                        ' style name: test the style, set it on the cell, and
                                        ' record it in lCellA only while lCellA is still Nothing.
                                        Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                            If Not .Styles("BStyle") Is Nothing Then
                                                .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                If lCellA Is Nothing Then
                                                    lCellA = .Styles("BStyle")
                                                End If
                                            End If
                                        Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                            If Not .Styles("CStyle") Is Nothing Then
                                                .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                If lCellA Is Nothing Then
                                                    lCellA = .Styles("CStyle")
                                                End If
                                            End If
                                    End Select
                                ' The Expected view colours by ExpectedSegmentType. The simulation
                                ' decides how many segments get a colour. A simulation value not
                                ' listed here colours nothing.
                                Case RTBAnalysisABCExpected.Pressed
                                    ' Worked case under NormaLity: cells with ExpectedSegmentType
                                    ' A, B, C and E get AStyle, BStyle, CStyle and no change
                                    ' respectively. With the measure's Simulation set to
                                    ' Pareto_Medium, the same E cell would get EStyle on the next
                                    ' run.
                                    Select Case Me.StaticABCAnalysisMeasure.Simulation
                                        ' NormaLity colours A to C. Any other expected segment is
                                        ' left unstyled.
                                        Case SimulationType.NormaLity
                                            ' ExpectedSegmentType and SegmentType are separate
                                            ' properties of the same cell. The Expected view can
                                            ' therefore colour a cell differently from the ABC
                                            ' view.
                                            Select Case lQueryStaticReportCell.ExpectedSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' Pareto_Light colours A to D.
                                        Case SimulationType.Pareto_Light
                                            ' Pareto_Light keeps the A, B and C Cases of NormaLity
                                            ' and adds D.
                                            Select Case lQueryStaticReportCell.ExpectedSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                                ' This D Case and those under Pareto_Medium and
                                                ' Pareto_Heavy are the only places in the Expected
                                                ' view where "DStyle" is applied. Under NormaLity, a
                                                ' cell whose expected segment is D keeps its reset
                                                ' style.
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                    If Not .Styles("DStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("DStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("DStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' Pareto_Medium colours A to E.
                                        Case SimulationType.Pareto_Medium
                                            ' Pareto_Medium repeats the Pareto_Light Cases and
                                            ' adds E.
                                            Select Case lQueryStaticReportCell.ExpectedSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                    If Not .Styles("DStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("DStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("DStyle")
                                                        End If
                                                    End If
                                                ' Example: under Pareto_Medium, a cell with
                                                ' ExpectedSegmentType SegmentF matches no Case and
                                                ' is left with its reset style. Under Pareto_Heavy
                                                ' the same cell gets FStyle.
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                    If Not .Styles("EStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("EStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("EStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' Pareto_Heavy colours A to F, the full range.
                                        Case SimulationType.Pareto_Heavy
                                            ' With Pareto_Heavy, each ExpectedSegmentType from A
                                            ' to F produces a colour when its named style exists
                                            ' in the grid.
                                            Select Case lQueryStaticReportCell.ExpectedSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                    If Not .Styles("DStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("DStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("DStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                    If Not .Styles("EStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("EStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("EStyle")
                                                        End If
                                                    End If
                                                ' In the Expected view, F is coloured only under
                                                ' Pareto_Heavy. This is the one place in that view
                                                ' that can set lCellA to "FStyle".
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentF
                                                    If Not .Styles("FStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("FStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("FStyle")
                                                        End If
                                                    End If
                                            End Select
                                    End Select
                                ' The Found view follows the same simulation-to-range rule as
                                ' Expected, but reads FoundSegmentType.
                                Case RTBAnalysisABCFound.Pressed
                                    ' Reads the same measure Simulation as the Expected branch. It
                                    ' does not use the Found table source's value that was passed
                                    ' to the Found graph.
                                    Select Case Me.StaticABCAnalysisMeasure.Simulation
                                        ' NormaLity colours A to C.
                                        Case SimulationType.NormaLity
                                            ' A cell can sit in different segments in the Expected
                                            ' and Found views. For example, ExpectedSegmentType
                                            ' SegmentB with FoundSegmentType SegmentD under
                                            ' Pareto_Light gives BStyle in the Expected view and
                                            ' DStyle here. Under NormaLity the same cell keeps its
                                            ' reset style here.
                                            Select Case lQueryStaticReportCell.FoundSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' Pareto_Light colours A to D.
                                        Case SimulationType.Pareto_Light
                                            ' Pareto_Light in the Found view adds D to the
                                            ' NormaLity Cases, as in the Expected view.
                                            Select Case lQueryStaticReportCell.FoundSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                                ' Found D cells are coloured under all three Pareto
                                                ' simulations and not under NormaLity.
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                    If Not .Styles("DStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("DStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("DStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' Pareto_Medium colours A to E.
                                        Case SimulationType.Pareto_Medium
                                            ' Pareto_Medium in the Found view adds E to the
                                            ' Pareto_Light Cases.
                                            Select Case lQueryStaticReportCell.FoundSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                    If Not .Styles("DStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("DStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("DStyle")
                                                        End If
                                                    End If
                                                ' E is coloured in the Found view under
                                                ' Pareto_Medium and Pareto_Heavy only.
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                    If Not .Styles("EStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("EStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("EStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' Pareto_Heavy colours A to F.
                                        Case SimulationType.Pareto_Heavy
                                            ' Pareto_Heavy covers A to F in the Found view.
                                            Select Case lQueryStaticReportCell.FoundSegmentType
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                    If Not .Styles("AStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("AStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                    If Not .Styles("BStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("BStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                    If Not .Styles("CStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("CStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("CStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                    If Not .Styles("DStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("DStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("DStyle")
                                                        End If
                                                    End If
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                    If Not .Styles("EStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("EStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("EStyle")
                                                        End If
                                                    End If
                                                ' In the Found view, F is coloured only here, so
                                                ' lCellA can hold "FStyle" from this view only under
                                                ' Pareto_Heavy.
                                                Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentF
                                                    If Not .Styles("FStyle") Is Nothing Then
                                                        .SetCellStyle(lQueryStaticReportCell.Row, lQueryStaticReportCell.Column, .Styles("FStyle"))
                                                        If lCellA Is Nothing Then
                                                            lCellA = .Styles("FStyle")
                                                        End If
                                                    End If
                                            End Select
                                    End Select
                            End Select
                        Next
                    End If

                    ' Starts at Rows.Fixed, so header rows keep their height. Columns start at 0,
                    ' so fixed columns are resized too.
                    For lX = .Rows.Fixed To .Rows.Count - 1
                        ' Autosizing runs while Redraw is still off, so the grid repaints once
                        ' with its final sizes. Row heights are fitted after this run's styles
                        ' have been set on the cells.
                        .AutoSizeRow(lX)
                    Next
                    For lY = 0 To .Cols.Count - 1
                        .AutoSizeCol(lY)
                    Next
                    ' Reached only when nothing above threw. On failure the Catch switches Redraw
                    ' back on instead.
                    .Redraw = True
                End With

            Catch ex As Exception
                ' Restores Redraw whether the exception came before or after it was switched off.
                ' Without this line, a failure during colouring would leave the grid without
                ' repainting until Redraw is set again elsewhere.
                Me.GridQueryResults.Redraw = True
                ' The modal message shows the exception text with the form's caption as its title.
                ' After it closes, the handler goes on to the axis pass with lCellA holding
                ' whatever the grid pass had set before the failure.
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            ' This pass reads lCellA, so it must follow the grid pass. If the grid pass threw
            ' after colouring some cells, lCellA may still hold a style and a list is still built.
            Try
                ' Runs only when the grid stage coloured at least one cell. With no coloured cell,
                ' no axis list is built.
                If Not lCellA Is Nothing Then
                    ' A fresh collection for each run. It receives the measure's cells that match
                    ' the chosen segment, in the measure's collection order.
                    Dim lListCells As New StaticABCAnalysisCells
                    ' Set to one of six captions by the Select below. If lCellA.Name matches none
                    ' of the six names, this stays empty, no cell is added, and nothing is passed
                    ' on.
                    Dim lDescription As String = ""
                    ' Matches on the style's name in the grid's Styles collection. Renaming
                    ' "AStyle" to "FStyle" in the grid breaks the colouring lookups above and this
                    ' match alike.
                    Select Case lCellA.Name
                        ' The A list takes every cell in the measure whose chosen segment property
                        ' is SegmentA, not just the first cell coloured.
                        Case "AStyle"
                            lDescription = "A Segment"
                            ' Uses the same pressed-view order as the grid stage, so the list is
                            ' drawn from the same view that produced lCellA.
                            Select Case True
                                ' The Pressed flags are read again here rather than kept from the
                                ' grid pass. No code in this handler changes them between the two
                                ' reads.
                                Case RTBAnalysisABC.Pressed
                                    ' Filters on the same property the view used for colouring.
                                    ' The listed cells are therefore exactly the cells shown in
                                    ' that segment's colour, within that view.
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        ' No Simulation check is made here. The ABC view's
                                        ' colouring never depends on it, so the list matches that
                                        ' colouring without one.
                                        If cell.SegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        ' Filters on ExpectedSegmentType only. All four listed
                                        ' simulations colour A, B and C, so for these segments the
                                        ' list and the colouring agree without a simulation check.
                                        If cell.ExpectedSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        ' Mirrors the Expected filter but reads FoundSegmentType.
                                        If cell.FoundSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                            End Select
                        ' Worked case: Expected view, NormaLity, with cells in order whose
                        ' ExpectedSegmentType is D, B and A. The D cell is not coloured and the B
                        ' cell is coloured first, so lCellA.Name is "BStyle". This branch then
                        ' lists every cell with ExpectedSegmentType SegmentB, described as "B
                        ' Segment", even though an A cell exists.
                        Case "BStyle"
                            lDescription = "B Segment"
                            Select Case True
                                Case RTBAnalysisABC.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.SegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.ExpectedSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.FoundSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                            End Select
                        ' C follows the same three-view filtering as A and B.
                        Case "CStyle"
                            lDescription = "C Segment"
                            Select Case True
                                Case RTBAnalysisABC.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.SegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.ExpectedSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.FoundSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                            End Select
                        ' D, E and F have no ABC-view branch, because the ABC view never assigns
                        ' those styles to lCellA.
                        Case "DStyle"
                            ' The D, E and F branches have only Expected and Found Cases. If
                            ' neither of those is pressed, nothing matches and the list stays
                            ' empty.
                            lDescription = "D Segment"
                            Select Case True
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        ' In the Expected view, lCellA can be "DStyle" only under
                                        ' a Pareto simulation, which is also when D cells are
                                        ' coloured. The cells listed here are therefore those the
                                        ' grid pass put into DStyle, wherever they landed on the
                                        ' grid.
                                        If cell.ExpectedSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.FoundSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                            End Select
                        Case "EStyle"
                            ' E has the same two-view filter. lCellA can reach this branch only
                            ' under Pareto_Medium or Pareto_Heavy.
                            lDescription = "E Segment"
                            Select Case True
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.ExpectedSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.FoundSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                            End Select
                        Case "FStyle"
                            lDescription = "F Segment"
                            Select Case True
                                ' The segment is not checked against the simulation here. lCellA
                                ' could only hold FStyle if the simulation allowed F, so the list
                                ' matches the colouring.
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.ExpectedSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentF Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each cell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                                        If cell.FoundSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentF Then
                                            lListCells.Add(cell)
                                        End If
                                    Next
                            End Select
                    End Select
                    ' An empty list leaves the axis controls untouched. lDescription is passed as
                    ' shown, for example "B Segment".
                    If lListCells.Count > 0 Then
                        ' The graph is prepared first, then the grid, both with the same list and
                        ' caption. Example: three cells in segment C under the ABC view give a
                        ' three-cell list described as "C Segment" to both calls.
                        PrepareAxisXGraph(lListCells, lDescription)
                        ' If PrepareAxisXGraph throws, this call is skipped and the Catch reports
                        ' the error. The chart pass below still runs.
                        PrepareAxisXGrid(lListCells, lDescription)
                    End If

                End If
            Catch ex As Exception
                ' Reports the failure and moves on to the chart pass. The axis controls keep
                ' whatever state the failing call left them in.
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            'Set the color for Bars of 3D and set the ABC+ Caption
            Try
                ' Bars take the BackColor of the same grid styles, so a bar and its grid cell show
                ' the same segment colour.
                Dim lChart As C1Chart3D = Me.ChartControl3D
                ' The chart pass does not read lCellA or the cells' grid styles, only the named
                ' styles' BackColor. It therefore colours bars even when the grid or axis pass
                ' failed. Repaint stays off while colours are set one bar at a time.
                lChart.Repaint = False
                ' All bar settings go to the Bar of ChartGroups.Group0. No other chart group is
                ' touched.
                With lChart.ChartGroups.Group0.Bar
                    ' Clearing first stops bars from keeping an earlier run's colour when their
                    ' cell falls into no coloured segment this time.
                    .Colors.Clear()
                    ' Both formats are set to the enum member with value 0 on every run, before
                    ' any bar colour is applied.
                    .RowFormat = CType(0, BarFormatEnum)
                    .ColumnFormat = CType(0, BarFormatEnum)
                End With

                ' When this guard fails, colours are already cleared but the header keeps its
                ' previous text.
                If Not Me.StaticABCAnalysisMeasure Is Nothing AndAlso Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells.Count > 0 Then
                    ' Makes at most one SetBarColor call per cell. Cells outside the colour range
                    ' for the current view and simulation leave their bar uncoloured after the
                    ' Clear above.
                    For Each lQueryStaticReportCell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
                        ' Same view order as the grid stage. With no view pressed, bars stay
                        ' uncoloured and the header is not changed.
                        Select Case True
                            Case RTBAnalysisABC.Pressed
                                ' Set once per cell, always to the same text. With a measure
                                ' caption of "Sales", this gives "ABC : Sales".
                                lChart.Header.Text = "ABC : " + Me.StaticABCAnalysisMeasure.Caption
                                ' ABC-view bars follow SegmentType with A, B and C only, matching
                                ' the grid pass. A D cell therefore gets neither a grid style nor
                                ' a bar colour here.
                                Select Case lQueryStaticReportCell.SegmentType
                                    Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                        ' Bar offsets use the form fields mvarFixedRowCount and
                                        ' mvarFixedColumnCount, not GridQueryResults.Rows.Fixed
                                        ' and Cols.Fixed. Those fields must equal the grid's fixed
                                        ' counts for each bar to line up with its cell.
                                        If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                            ' Grid positions include fixed rows and columns, but
                                            ' bar positions start at the first data cell. For
                                            ' example, with 2 fixed rows and 1 fixed column, grid
                                            ' cell (5, 3) maps to bar (3, 2).
                                            lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                        End If
                                    Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                        If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                            lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                        End If
                                    Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                        If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                            lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                        End If
                                End Select
                            ' The header is written for every cell before the simulation is
                            ' checked. It changes even when no cell's expected segment gets a
                            ' colour.
                            Case RTBAnalysisABCExpected.Pressed
                                ' With a caption of "Sales", the header reads "ABC+ Expected :
                                ' Sales".
                                lChart.Header.Text = "ABC+ Expected : " + Me.StaticABCAnalysisMeasure.Caption
                                ' Segment ranges per simulation match the grid stage: NormaLity A
                                ' to C, Pareto_Light A to D, Pareto_Medium A to E, Pareto_Heavy A
                                ' to F.
                                Select Case Me.StaticABCAnalysisMeasure.Simulation
                                    ' Example under NormaLity: a cell at grid (4, 2) with
                                    ' ExpectedSegmentType SegmentC, with one fixed row and one
                                    ' fixed column, colours bar (3, 1) with CStyle's BackColor.
                                    Case SimulationType.NormaLity
                                        Select Case lQueryStaticReportCell.ExpectedSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                        End Select
                                    ' Under Pareto_Light, a cell whose expected segment is E or F
                                    ' leaves its bar without a colour.
                                    Case SimulationType.Pareto_Light
                                        Select Case lQueryStaticReportCell.ExpectedSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                If Not Me.GridQueryResults.Styles("DStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("DStyle").BackColor)
                                                End If
                                        End Select
                                    ' Pareto_Medium adds E bars. F bars are coloured only under
                                    ' Pareto_Heavy.
                                    Case SimulationType.Pareto_Medium
                                        Select Case lQueryStaticReportCell.ExpectedSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                If Not Me.GridQueryResults.Styles("DStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("DStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                If Not Me.GridQueryResults.Styles("EStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("EStyle").BackColor)
                                                End If
                                        End Select
                                    ' Pareto_Heavy colours bars for each expected segment from A
                                    ' to F whose named style exists.
                                    Case SimulationType.Pareto_Heavy
                                        Select Case lQueryStaticReportCell.ExpectedSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                If Not Me.GridQueryResults.Styles("DStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("DStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                If Not Me.GridQueryResults.Styles("EStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("EStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentF
                                                If Not Me.GridQueryResults.Styles("FStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("FStyle").BackColor)
                                                End If
                                        End Select
                                End Select
                            ' Like the Expected header, this is written for each cell, whatever
                            ' that cell's segment.
                            Case RTBAnalysisABCFound.Pressed
                                ' With a caption of "Sales", the header reads "ABC+ Found :
                                ' Sales".
                                lChart.Header.Text = "ABC+ Found : " + Me.StaticABCAnalysisMeasure.Caption
                                ' Same ranges as the Expected branch, but read from
                                ' FoundSegmentType.
                                Select Case Me.StaticABCAnalysisMeasure.Simulation
                                    ' Bars here follow FoundSegmentType, so the same cell can
                                    ' colour its bar differently in the Found and Expected views.
                                    Case SimulationType.NormaLity
                                        Select Case lQueryStaticReportCell.FoundSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                        End Select
                                    ' Pareto_Light adds D bars in the Found view.
                                    Case SimulationType.Pareto_Light
                                        Select Case lQueryStaticReportCell.FoundSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                If Not Me.GridQueryResults.Styles("DStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("DStyle").BackColor)
                                                End If
                                        End Select
                                    ' Pareto_Medium adds E bars in the Found view.
                                    Case SimulationType.Pareto_Medium
                                        Select Case lQueryStaticReportCell.FoundSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                If Not Me.GridQueryResults.Styles("DStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("DStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                If Not Me.GridQueryResults.Styles("EStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("EStyle").BackColor)
                                                End If
                                        End Select
                                    ' Pareto_Heavy covers A to F bars in the Found view.
                                    Case SimulationType.Pareto_Heavy
                                        Select Case lQueryStaticReportCell.FoundSegmentType
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentA
                                                If Not Me.GridQueryResults.Styles("AStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("AStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentB
                                                If Not Me.GridQueryResults.Styles("BStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("BStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentC
                                                If Not Me.GridQueryResults.Styles("CStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("CStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentD
                                                If Not Me.GridQueryResults.Styles("DStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("DStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentE
                                                If Not Me.GridQueryResults.Styles("EStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("EStyle").BackColor)
                                                End If
                                            Case GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.SegmentF
                                                If Not Me.GridQueryResults.Styles("FStyle") Is Nothing Then
                                                    lChart.ChartGroups.Group0.Bar.SetBarColor(lQueryStaticReportCell.Row - Me.mvarFixedRowCount, lQueryStaticReportCell.Column - Me.mvarFixedColumnCount, Me.GridQueryResults.Styles("FStyle").BackColor)
                                                End If
                                        End Select
                                End Select
                        End Select
                    Next
                End If

                ' Reached only when the pass finished. The chart then redraws with the new colours
                ' and header.
                lChart.Repaint = True
            Catch ex As Exception
                ' Turns Repaint back on after a failure so the chart is not left without
                ' repainting. Bars coloured before the failure keep their colour.
                Me.ChartControl3D.Repaint = True
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


            ' Reached even when a stage above failed, because each stage catches its own
            ' exceptions.
            Me.SetPanelStatus("")
            ' The cursor returns to the default arrow, not to whatever cursor the form showed
            ' before the handler set WaitCursor.
            Me.Cursor = Cursors.Default
        End Sub

    End Class
End Namespace
