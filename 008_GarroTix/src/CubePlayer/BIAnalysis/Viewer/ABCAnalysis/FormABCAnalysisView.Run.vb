' Runs the ABC analysis when the Run ribbon button is clicked and repaints three views of the
' selected measure: the query result grid, a pair of detail views for one segment, and a 3D bar
' chart. The handler relies on form state set elsewhere: ABCAnalysisMeasure and its cells, the
' Pressed state of the three analysis-mode ribbon buttons, the named cell styles of
' GridQueryResults, and the fixed row and column counts. The table sources are prepared before the
' graph sources, because two graph calls take the simulation their table source holds. The grid
' pass then chooses one style, and that style tells the detail stage which segment to gather. The
' chart reuses the grid's style colours so each bar matches its grid cell.
#Region " Imports "

Imports System.Runtime.InteropServices

Imports C1.Win.C1Ribbon
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D

Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Common.AlphaImageList
Imports CubesPlayerResizeBar

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ServerSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParameter
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FunctionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParser

Imports GarroTix.BIAnalysis.ABC

#End Region

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Partial Public Class FormABCAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region " Private sub RBRun.Click "

        ''' <summary>
        ''' Handles the Run ribbon button. The view is rebuilt in three stages, each in its own Try:
        ''' colour the result grid, build the detail views for one segment, then colour the 3D
        ''' chart. The wait cursor and status text set here are reset on the last lines of the
        ''' method.
        ''' </summary>
        Private Sub OnRBRun(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBRun.Click

            'Set cursor
            Me.Cursor = Cursors.WaitCursor

            ' Set panel status
            SetPanelStatus("Preparing the ABC+ Analysis view, please wait...")

            ' Clear axis controls
            ClearAxisControls(True, True)

            'Add viewer here
            Dim aStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

            ' Grid stage. aStyle is declared above this Try because it carries the result into the
            ' next stage. It stays Nothing unless this stage colours at least one cell with a
            ' segment style.
            Try

                ' Set GridQueryResults style and data
                Dim theStyleData As C1.Win.C1FlexGrid.CellStyle = Nothing
                ' Inside this With block every leading dot refers to GridQueryResults, so all the
                ' style lookups by name in the grid stage read this grid's style collection. The
                ' chart stage reads the same collection by naming GridQueryResults explicitly, so
                ' grid and chart share one set of segment colours. Redraw is turned off inside the
                ' block and turned back on both at the block's end and in the Finally, so the grid
                ' is not left frozen when an exception escapes.
                With GridQueryResults
                    'Get Style Data
                    If Not (.Styles("DataStyle") Is Nothing) Then
                        ' If the grid has no "DataStyle", the reset loop below changes nothing.
                        ' Colours from an earlier run then stay on cells this run does not colour.
                        theStyleData = .Styles("DataStyle")
                    End If

                    'Turn off redraw property
                    .Redraw = False
                    ' Segment work needs a measure with at least one cell. Without one, only the
                    ' autosizing below runs and aStyle stays Nothing, so the detail views are not
                    ' built either.
                    If (Not (ABCAnalysisMeasure Is Nothing)) _
                       AndAlso (ABCAnalysisMeasure.ABCAnalysisCells.Count > 0) Then

                        'Get Cells Value
                        ABCAnalysisTableSource.PrepareGrid(ABCAnalysisMeasure)
                        ' The table sources are prepared ahead of the graph sources. The expected
                        ' and found graph calls below read CurrentABCAnalysisSimulation from these
                        ' two sources.
                        ABCAnalysisTableExpectedSource.PrepareGrid(ABCAnalysisMeasure)
                        ' All three table sources receive the same measure object, and nothing
                        ' here checks what they return. An exception from any of these calls jumps
                        ' straight to the Catch. That skips the remaining graph preparation, the
                        ' DataStyle reset, all segment colouring and also the autosizing further
                        ' down, because all of these sit in the same Try.
                        ABCAnalysisTableFoundSource.PrepareGrid(ABCAnalysisMeasure)
                        ' The standard graph source gets only the measure in this call, with no
                        ' simulation argument, unlike the expected and found graph sources after
                        ' it. If this call throws, the expected and found graph sources are not
                        ' prepared in this run, and aStyle stays Nothing, so the detail stage
                        ' builds nothing either.
                        ABCAnalysisGraph2DSourceSegments.PrepareGraphABC(ABCAnalysisMeasure)
                        ' Takes its simulation from the expected table source, so this call
                        ' follows that source's PrepareGrid call.
                        ABCAnalysisGraph2DSourceSegmentsExpected.PrepareGraphABCExpected(ABCAnalysisMeasure, _
                                               ABCAnalysisTableExpectedSource.CurrentABCAnalysisSimulation)
                        ' Takes its simulation from the found table source, so this call follows
                        ' that source's PrepareGrid call.
                        ABCAnalysisGraph2DSourceSegmentsFound.PrepareGraphABCFound(ABCAnalysisMeasure,
                                               ABCAnalysisTableFoundSource.CurrentABCAnalysisSimulation)

                        'Clear Back Color for Query Results Grid
                        For Row As Integer = 0 To .Rows.Count - 1
                            ' Every cell whose user data is a Cell or QueryTableCell goes back to
                            ' DataStyle, fixed rows and columns included. This stops segment
                            ' colours from a previous run or mode staying on cells the new pass
                            ' leaves alone.
                            For Col As Integer = 0 To .Cols.Count - 1

                                'Applied the style here
                                If (Not (.GetUserData(Row, Col) Is Nothing)) Then
                                    ' The test is an exact match on the runtime type, so user data
                                    ' of a type derived from Cell or QueryTableCell is not reset.
                                    ' Cells with no user data are skipped as well.
                                    If (GetType(Cell) Is _
                                        .GetUserData(Row, Col).GetType) Then
                                        ' At most one of the two type branches can run for a cell,
                                        ' because GetType returns a single exact runtime type.
                                        ' GetUserData is read again for each comparison, so a cell
                                        ' is tested against Cell first and only then against
                                        ' QueryTableCell.
                                        If Not (theStyleData Is Nothing) Then
                                            ' SetCellStyle takes grid coordinates, so Row and Col
                                            ' here count the fixed rows and columns too. A fixed
                                            ' cell whose user data is an exact Cell is therefore
                                            ' reset to DataStyle along with the data area, which
                                            ' can replace a header style on such a cell.
                                            .SetCellStyle(Row, Col, theStyleData)
                                        End If
                                    ElseIf (GetType(QueryTableCell) Is _
                                        .GetUserData(Row, Col).GetType) Then
                                        ' This branch does the same work as the Cell branch. The
                                        ' two types are listed separately because the exact-type
                                        ' test cannot match both with one comparison, and a type
                                        ' derived from either one matches neither branch.
                                        If Not (theStyleData Is Nothing) Then
                                            ' The whole reset runs before any segment colour is
                                            ' applied. A cell that belongs to a coloured segment
                                            ' in this run therefore ends on its segment style,
                                            ' while a cell that belonged to a segment in an
                                            ' earlier run but not in this one ends on DataStyle.
                                            .SetCellStyle(Row, Col, theStyleData)
                                        End If
                                    End If
                                End If

                            Next
                        Next

                        'Set back color
                        For Each measureCell As ABCAnalysisCell In _
                                 ABCAnalysisMeasure.ABCAnalysisCells

                            ' This is a Select Case True test: each Case compares a ribbon
                            ' button's Pressed value with True, and only the first match runs. If
                            ' more than one button is pressed, the order standard, expected, found
                            ' decides which mode wins. If none is pressed, no cell is coloured and
                            ' aStyle stays Nothing.
                            Dim isPressedABCRibbonTab As Boolean = True
                            ' isPressedABCRibbonTab is a new local set to True for every cell, and
                            ' it is the value each Case expression is compared with. The Pressed
                            ' properties are read again for every cell, so all cells in one run go
                            ' through the same mode unless a button's state changes during the
                            ' loop.
                            Select Case isPressedABCRibbonTab

                                ' Standard mode reads SegmentType and only knows A, B and C,
                                ' whatever the simulation is. A cell in any other segment keeps
                                ' its reset style.
                                Case RTBAnalysisABC.Pressed
                                    ' The standard segment is read from each cell in turn. There
                                    ' is no Case Else, so a value such as D, E or F matches
                                    ' nothing. That cell keeps DataStyle, or keeps its earlier
                                    ' style when the grid has no DataStyle, and it cannot set
                                    ' aStyle.
                                    Select Case measureCell.SegmentType

                                        ' The literal "AStyle" must stay the same here, in the
                                        ' detail stage and in the chart stage. The detail stage
                                        ' chooses its segment by comparing aStyle.Name with this
                                        ' exact text, and the chart looks up its bar colour under
                                        ' the same name.
                                        Case ABCSegmentTypeEnum.A
                                            ' Styles are looked up by name. When a name is not
                                            ' defined in the grid, cells of that segment are not
                                            ' coloured and that style can never become aStyle.
                                            If Not (.Styles("AStyle") Is Nothing) Then
                                                ' The cell is addressed by its own Row and Column,
                                                ' which are grid coordinates. The chart stage uses
                                                ' the same two values minus the fixed row and column
                                                ' counts to find this cell's bar, so the grid cell
                                                ' and its bar get the same colour.
                                                .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                              .Styles("AStyle"))
                                                ' aStyle holds the style of the first cell coloured
                                                ' in this pass, in ABCAnalysisCells order. The
                                                ' detail views are built for that cell's segment,
                                                ' which need not be A. For example, if the cells
                                                ' come as C, A, B, the details show the C segment.
                                                If (aStyle Is Nothing) Then
                                                    ' Only the first coloured cell assigns aStyle, and
                                                    ' later cells leave it alone even when their segment
                                                    ' differs. For example, with cells ordered A, B, A
                                                    ' the value is AStyle after the first cell and stays
                                                    ' AStyle, and the detail stage then gathers both A
                                                    ' cells.
                                                    aStyle = .Styles("AStyle")
                                                End If
                                            End If
                                        ' Segment B follows the same rules as A. The cell is
                                        ' coloured only when the grid defines BStyle, and BStyle
                                        ' is copied into aStyle only when no earlier cell in this
                                        ' pass was coloured.
                                        Case ABCSegmentTypeEnum.B
                                            ' If the grid does not define BStyle, B cells stay on
                                            ' DataStyle and BStyle can never become aStyle, so the
                                            ' B segment is never shown in the detail views in this
                                            ' mode.
                                            If Not (.Styles("BStyle") Is Nothing) Then
                                                .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                              .Styles("BStyle"))
                                                ' Worked case: in standard mode with cells ordered
                                                ' D, B, C, the D cell matches no Case and is
                                                ' skipped. The B cell is the first one coloured, so
                                                ' aStyle becomes BStyle, and the C cell after it is
                                                ' coloured without changing aStyle.
                                                If (aStyle Is Nothing) Then
                                                    aStyle = .Styles("BStyle")
                                                End If
                                            End If
                                        ' C is the last segment standard mode handles. It is the
                                        ' highest segment this mode can hand to the detail stage,
                                        ' whatever Simulation value the measure holds.
                                        Case ABCSegmentTypeEnum.C
                                            If Not (.Styles("CStyle") Is Nothing) Then
                                                .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                              .Styles("CStyle"))
                                                ' When the measure's cells contain only C cells in
                                                ' standard mode, CStyle is taken from the very first
                                                ' cell and the detail views show the C segment.
                                                If (aStyle Is Nothing) Then
                                                    aStyle = .Styles("CStyle")
                                                End If
                                            End If

                                    End Select

                                ' Expected mode is tested only when the standard button is not
                                ' pressed, because Select Case stops at the first Case that equals
                                ' True. With both buttons pressed, cells are coloured by
                                ' SegmentType and the expected segments are not used in this run.
                                Case RTBAnalysisABCExpected.Pressed
                                    ' Expected mode reads ExpectedSegmentType, and the Simulation
                                    ' value caps how many segments get a colour. A Simulation
                                    ' value not listed below colours nothing in this mode.
                                    Select Case ABCAnalysisMeasure.Simulation
                                        ' OneA colours three segments, A to C. A cell in D or
                                        ' beyond keeps DataStyle.
                                        Case SimulationType.OneA
                                            ' Under OneA the cell's expected segment decides its
                                            ' style, not its standard segment. A cell whose
                                            ' SegmentType is A but whose ExpectedSegmentType is B
                                            ' is therefore coloured with BStyle in this mode.
                                            Select Case measureCell.ExpectedSegmentType
                                                Case ABCSegmentTypeEnum.A
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            ' The first-coloured rule holds in expected mode as
                                                            ' well, so the segment shown in the detail views
                                                            ' follows the order of ABCAnalysisCells, not the
                                                            ' order of the segments.
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If
                                                ' Under OneA an expected C cell is the highest one
                                                ' coloured. A cell whose expected segment is D, E or
                                                ' F matches no Case here and keeps DataStyle.
                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' TwoAB colours four segments, A to D.
                                        Case SimulationType.TwoAB
                                            ' Worked case for TwoAB: cells with expected segments
                                            ' E, D, A are handled as no colour, DStyle and AStyle.
                                            ' aStyle becomes DStyle, because the E cell comes
                                            ' first but lies above the D cap and so is skipped.
                                            Select Case measureCell.ExpectedSegmentType
                                                Case ABCSegmentTypeEnum.A
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If
                                                ' D is the first segment outside the standard range.
                                                ' In expected mode a cell gets DStyle only under
                                                ' TwoAB, TwoABC or TwoABCD, because OneA has no D
                                                ' case.
                                                Case ABCSegmentTypeEnum.D
                                                    If Not (.Styles("DStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("DStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            ' When DStyle becomes aStyle here, the detail stage
                                                            ' finds it under its D case, which has branches only
                                                            ' for expected and found mode. That agrees with the
                                                            ' grid stage, because only those two modes can
                                                            ' assign DStyle.
                                                            aStyle = .Styles("DStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' TwoABC colours five segments, A to E.
                                        Case SimulationType.TwoABC
                                            ' TwoABC covers the same segments as TwoAB plus E. An
                                            ' expected segment of F still matches no Case, so an F
                                            ' cell keeps DataStyle under this simulation.
                                            Select Case measureCell.ExpectedSegmentType
                                                Case ABCSegmentTypeEnum.A
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.D
                                                    If Not (.Styles("DStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("DStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("DStyle")
                                                        End If
                                                    End If
                                                ' E is coloured in expected mode only under TwoABC
                                                ' and TwoABCD. Under OneA or TwoAB the same cell
                                                ' would stay on DataStyle.
                                                Case ABCSegmentTypeEnum.E
                                                    If Not (.Styles("EStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("EStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            ' EStyle becomes aStyle only when the first coloured
                                                            ' cell in this pass has expected segment E. The
                                                            ' detail stage then gathers every cell whose
                                                            ' ExpectedSegmentType is E.
                                                            aStyle = .Styles("EStyle")
                                                        End If
                                                    End If
                                            End Select
                                        ' TwoABCD colours all six segments, A to F.
                                        Case SimulationType.TwoABCD
                                            ' TwoABCD has no cap below F, so every expected
                                            ' segment from A to F is coloured when the grid
                                            ' defines its style.
                                            Select Case measureCell.ExpectedSegmentType
                                                Case ABCSegmentTypeEnum.A
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.D
                                                    If Not (.Styles("DStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("DStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("DStyle")
                                                        End If
                                                    End If
                                                Case ABCSegmentTypeEnum.E
                                                    If Not (.Styles("EStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("EStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("EStyle")
                                                        End If
                                                    End If
                                                ' FStyle can be applied in the grid stage only here
                                                ' and in the TwoABCD branch of found mode. That is
                                                ' why the detail stage's F case has branches only
                                                ' for expected and found mode.
                                                Case ABCSegmentTypeEnum.F
                                                    If Not (.Styles("FStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("FStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            ' With cells ordered F, A under TwoABCD, the F cell
                                                            ' comes first, so aStyle becomes FStyle and the
                                                            ' detail views are built for the F segment.
                                                            aStyle = .Styles("FStyle")
                                                        End If
                                                    End If
                                            End Select
                                    End Select

                                ' Found mode matches expected mode but reads FoundSegmentType. The
                                ' caps are the same: OneA A to C, TwoAB A to D, TwoABC A to E,
                                ' TwoABCD A to F. Other Simulation values colour nothing.
                                Case RTBAnalysisABCFound.Pressed
                                    ' Found mode reaches this Select only when neither the
                                    ' standard button nor the expected button is pressed. It then
                                    ' caps colours by the same Simulation values as expected mode.
                                    Select Case ABCAnalysisMeasure.Simulation

                                        Case SimulationType.OneA
                                            ' The found segment is read separately from the
                                            ' expected one. A cell whose expected segment is A and
                                            ' whose found segment is C gets CStyle in this mode.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    ' As in the other modes, AStyle is applied only when
                                                    ' the grid defines it. Without it, found A cells
                                                    ' keep DataStyle and the A segment is never passed
                                                    ' to the detail views.
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If

                                                ' Under OneA a found C cell is the highest one
                                                ' coloured. Found segments from D upward match no
                                                ' Case and keep DataStyle.
                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If

                                            End Select
                                        ' TwoAB colours four segments, A to D.
                                        Case SimulationType.TwoAB
                                            ' Worked case for TwoAB in found mode: found segments
                                            ' C, E, D give CStyle, no colour, DStyle. aStyle
                                            ' becomes CStyle from the first cell, so the detail
                                            ' views list every found-C cell.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If

                                                ' A found D cell is coloured only under TwoAB and
                                                ' the larger simulations, the same cap that expected
                                                ' mode uses for its D cells.
                                                Case ABCSegmentTypeEnum.D
                                                    If Not (.Styles("DStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("DStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("DStyle")
                                                        End If
                                                    End If

                                            End Select
                                        ' TwoABC colours five segments, A to E.
                                        Case SimulationType.TwoABC
                                            ' TwoABC in found mode colours found segments A to E.
                                            ' A found F cell under this simulation keeps
                                            ' DataStyle, so its chart bar also stays without a
                                            ' segment colour.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.D
                                                    If Not (.Styles("DStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("DStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("DStyle")
                                                        End If
                                                    End If

                                                ' EStyle can be applied in found mode only under
                                                ' TwoABC and TwoABCD.
                                                Case ABCSegmentTypeEnum.E
                                                    If Not (.Styles("EStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("EStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("EStyle")
                                                        End If
                                                    End If

                                            End Select
                                        ' TwoABCD colours all six segments, A to F.
                                        Case SimulationType.TwoABCD
                                            ' TwoABCD in found mode colours every found segment
                                            ' from A to F when the grid defines the matching
                                            ' style.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (.Styles("AStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("AStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("AStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (.Styles("BStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("BStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("BStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (.Styles("CStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("CStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("CStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.D
                                                    If Not (.Styles("DStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("DStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("DStyle")
                                                        End If
                                                    End If

                                                Case ABCSegmentTypeEnum.E
                                                    If Not (.Styles("EStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("EStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            aStyle = .Styles("EStyle")
                                                        End If
                                                    End If

                                                ' This is the only found-mode branch that can apply
                                                ' FStyle, so the detail stage's F case gathers found
                                                ' cells only after a TwoABCD run.
                                                Case ABCSegmentTypeEnum.F
                                                    If Not (.Styles("FStyle") Is Nothing) Then
                                                        .SetCellStyle(measureCell.Row, measureCell.Column, _
                                                                      .Styles("FStyle"))
                                                        If (aStyle Is Nothing) Then
                                                            ' When all six styles exist and the first cell's
                                                            ' found segment is within the cap, aStyle is settled
                                                            ' on the first pass of the loop. Every later cell is
                                                            ' still coloured, but none of them changes which
                                                            ' segment the detail views show.
                                                            aStyle = .Styles("FStyle")
                                                        End If
                                                    End If

                                            End Select
                                    End Select

                            End Select
                        Next
                    End If

                    'Autosize the Row
                    For Row As Integer = .Rows.Fixed To .Rows.Count - 1
                        ' Rows are autosized from the first scrollable row, so fixed header rows
                        ' keep their height. The column loop below starts at 0, so fixed columns
                        ' are autosized too.
                        .AutoSizeRow(Row)
                    Next Row

                    'Autosize the Col
                    For Col As Integer = 0 To .Cols.Count - 1
                        ' Columns are autosized from index 0, so fixed columns are sized as well.
                        ' This runs while Redraw is still off, so the grid does not repaint after
                        ' each row or column as it is sized.
                        .AutoSizeCol(Col)
                    Next Col

                    'Turn on redraw property
                    .Redraw = True
                End With

            Catch exp As Exception
                ' The error message is shown in a box titled with the form's caption, and the
                ' method continues. aStyle keeps whatever it held when the exception struck, so if
                ' a cell had already been coloured the detail stage still runs for that segment.
                MessageBox.Show(exp.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Redraw is restored here even when the exception came after it was turned off. On
                ' the normal path this repeats the assignment made at the end of the With block,
                ' which leaves the grid unchanged.
                GridQueryResults.Redraw = True
            End Try

            ' Prepare graphs for X Axis
            Try
                ' Detail stage. aStyle is only non-Nothing if the grid stage coloured a cell. That
                ' also means ABCAnalysisMeasure was set and had cells, so the measure is not
                ' checked again here.
                If Not aStyle Is Nothing Then
                    ' A new, empty collection is made on every run, so cells gathered in an
                    ' earlier run never reach this run's detail views.
                    Dim cabcAnalysisCells As New ABCAnalysisCells
                    ' The caption starts empty and only a matching style-name Case sets it. It is
                    ' used only when cells were gathered, and cells can only be gathered inside a
                    ' Case that has already set the caption.
                    Dim strSegmentType As String = ""
                    ' The segment is matched by style name, so the grid's style names ("AStyle" to
                    ' "FStyle") must match the names tested here and in the grid stage. A name not
                    ' listed here leaves cabcAnalysisCells empty, and the detail views are not
                    ' built.
                    Select Case aStyle.Name
                        ' For AStyle, cells are gathered by the same segment field the grid stage
                        ' used in whichever mode set aStyle, so the detail views receive the cells
                        ' that were coloured A.
                        Case "AStyle"
                            ' This label is passed as the segment caption to both detail views.
                            strSegmentType = "A Segment"
                            ' Each style-name Case declares its own isPressedABCRibbonTab. The
                            ' Case blocks are separate scopes, so the repeated declaration is
                            ' allowed.
                            Dim isPressedABCRibbonTab As Boolean = True
                            ' This uses the same Select Case True test, in the same order, as the
                            ' grid stage. The cells gathered therefore come from the mode that
                            ' coloured the grid.
                            Select Case isPressedABCRibbonTab

                                ' Standard mode gathers by SegmentType, the field the standard
                                ' grid pass coloured by, and it does not look at Simulation,
                                ' matching the grid pass.
                                Case RTBAnalysisABC.Pressed
                                    ' This is a second full pass over the measure's cells. With n
                                    ' cells, the detail stage makes n comparisons, in addition to
                                    ' the n cells the grid stage already walked.
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        ' Every cell of the chosen segment is gathered, not only
                                        ' the one that set aStyle. For example, with cells ordered
                                        ' B, A, B the grid stage picks BStyle, and both B cells
                                        ' are gathered here.
                                        If (measureCell.SegmentType = ABCSegmentTypeEnum.A) Then
                                            ' Cells are added in ABCAnalysisCells order, so the
                                            ' detail graph and grid receive the segment's cells in
                                            ' the measure's own order.
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                ' Expected mode does not check Simulation again here. If aStyle is
                                ' AStyle, the grid pass coloured an expected A cell, and every
                                ' listed simulation colours A, so every expected A cell was
                                ' coloured as well.
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        ' The test reads ExpectedSegmentType, so a cell whose
                                        ' standard segment is A but whose expected segment is B is
                                        ' not gathered for the A segment in this mode.
                                        If (measureCell.ExpectedSegmentType = ABCSegmentTypeEnum.A) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                ' Found mode gathers by FoundSegmentType, the field the found grid
                                ' pass coloured by, so the detail views match the found colouring
                                ' on the grid.
                                Case RTBAnalysisABCFound.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.FoundSegmentType = ABCSegmentTypeEnum.A) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                            End Select
                        ' The B case repeats the A pattern with the B value in each mode and sets
                        ' the caption "B Segment".
                        Case "BStyle"
                            strSegmentType = "B Segment"
                            Dim isPressedABCRibbonTab As Boolean = True
                            Select Case isPressedABCRibbonTab

                                Case RTBAnalysisABC.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        ' Worked case: in standard mode with segments B, A, B, C,
                                        ' the two B cells are gathered in their original order,
                                        ' and the A and C cells are left out.
                                        If (measureCell.SegmentType = ABCSegmentTypeEnum.B) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        ' As in the A case, the expected B cells gathered here are
                                        ' exactly those the grid coloured, because B is inside
                                        ' every listed simulation's cap.
                                        If (measureCell.ExpectedSegmentType = ABCSegmentTypeEnum.B) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.FoundSegmentType = ABCSegmentTypeEnum.B) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                            End Select
                        ' The C case is the last one with a standard-mode branch, because C is the
                        ' highest segment standard mode can give to aStyle.
                        Case "CStyle"
                            strSegmentType = "C Segment"
                            Dim isPressedABCRibbonTab As Boolean = True
                            Select Case isPressedABCRibbonTab

                                Case RTBAnalysisABC.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.SegmentType = ABCSegmentTypeEnum.C) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        ' Gathers the expected C cells. Because OneA and every
                                        ' larger simulation colour C, these are the same cells the
                                        ' grid pass coloured C.
                                        If (measureCell.ExpectedSegmentType = ABCSegmentTypeEnum.C) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.FoundSegmentType = ABCSegmentTypeEnum.C) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next

                            End Select
                        ' D, E and F have no standard-mode branch. Standard mode only colours A to
                        ' C, so aStyle cannot be DStyle, EStyle or FStyle in that mode.
                        Case "DStyle"
                            ' The D Segment caption is reachable only from expected or found mode.
                            ' If the standard button were pressed, no Case below would match and
                            ' the collection would stay empty.
                            strSegmentType = "D Segment"
                            Dim isPressedABCRibbonTab As Boolean = True
                            Select Case isPressedABCRibbonTab

                                ' Expected D cells are gathered by ExpectedSegmentType. DStyle is
                                ' assigned only under TwoAB and the larger simulations, and each
                                ' of these colours every D cell, so the cells gathered match the D
                                ' cells on the grid.
                                Case RTBAnalysisABCExpected.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.ExpectedSegmentType = ABCSegmentTypeEnum.D) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                ' Found D cells follow the same reasoning, with FoundSegmentType
                                ' in place of the expected segment.
                                Case RTBAnalysisABCFound.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.FoundSegmentType = ABCSegmentTypeEnum.D) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                            End Select
                        ' The E Segment case can only be reached after a TwoABC or TwoABCD run in
                        ' expected or found mode, since only those simulations assign EStyle.
                        Case "EStyle"
                            strSegmentType = "E Segment"
                            Dim isPressedABCRibbonTab As Boolean = True
                            Select Case isPressedABCRibbonTab

                                Case RTBAnalysisABCExpected.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.ExpectedSegmentType = ABCSegmentTypeEnum.E) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.FoundSegmentType = ABCSegmentTypeEnum.E) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                            End Select
                        ' The F Segment case can only be reached after a TwoABCD run in expected
                        ' or found mode.
                        Case "FStyle"
                            strSegmentType = "F Segment"
                            Dim isPressedABCRibbonTab As Boolean = True
                            Select Case isPressedABCRibbonTab

                                Case RTBAnalysisABCExpected.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        ' All expected F cells are gathered, and under TwoABCD
                                        ' every one of them was coloured FStyle in the grid pass.
                                        If (measureCell.ExpectedSegmentType = ABCSegmentTypeEnum.F) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                                Case RTBAnalysisABCFound.Pressed
                                    For Each measureCell As ABCAnalysisCell In _
                                             ABCAnalysisMeasure.ABCAnalysisCells
                                        If (measureCell.FoundSegmentType = ABCSegmentTypeEnum.F) Then
                                            cabcAnalysisCells.Add(measureCell)
                                        End If
                                    Next
                            End Select
                    End Select
                    ' Both detail views are built only for a non-empty set. Otherwise they stay as
                    ' ClearAxisControls left them at the top of the method.
                    If cabcAnalysisCells.Count > 0 Then
                        ' The graph is prepared before the grid. Both receive the same collection
                        ' object and the same caption, for example "B Segment" when aStyle was
                        ' BStyle.
                        PrepareAxisXGraph(cabcAnalysisCells, strSegmentType)
                        ' An exception in the graph call skips this grid call, because both sit in
                        ' the same Try. The segment grid then stays as ClearAxisControls left it
                        ' at the start of the method.
                        PrepareAxisXGrid(cabcAnalysisCells, strSegmentType)
                    End If
                End If
            Catch exp As Exception
                ' A failure in the detail stage is reported the same way as a grid failure. The
                ' chart stage below still runs, so the bars are coloured even when the detail
                ' views failed.
                MessageBox.Show(exp.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

            'Add chart here
            Try
                ' Chart stage. It runs whether or not the earlier stages coloured anything.
                With ChartControl3D
                    ' Repaint stays off while bar colours change, so the chart redraws once at the
                    ' end of this block.
                    .Repaint = False

                    'Reset Bar Colors
                    With .ChartGroups.Group0.Bar
                        ' Clearing the bar colours first stops colours from a previous run staying
                        ' on bars this run does not colour.
                        .Colors.Clear()
                        ' Row and column formats are set to Group again on every run.
                        .RowFormat = BarFormatEnum.Group
                        ' Both formats are set before any SetBarColor call below, so every colour
                        ' in this run is applied with Group formats in place.
                        .ColumnFormat = BarFormatEnum.Group
                    End With

                    ' With no measure or no cells, the chart keeps the cleared colours and its
                    ' previous header text.
                    If (Not ABCAnalysisMeasure Is Nothing) AndAlso (ABCAnalysisMeasure.ABCAnalysisCells.Count > 0) Then
                        ' The chart walks the same cells in the same order as the grid pass and
                        ' makes at most one SetBarColor call for each cell.
                        For Each measureCell As ABCAnalysisCell In _
                                 ABCAnalysisMeasure.ABCAnalysisCells
                            ' The mode is chosen by the same Select Case True test, in the same
                            ' order, as the grid stage.
                            Dim isPressedABCRibbonTab As Boolean = True
                            ' The mode is chosen again for each cell, in the same order as the
                            ' grid stage, so grid and chart agree on which segment field and which
                            ' caps apply.
                            Select Case isPressedABCRibbonTab

                                ' When standard mode is pressed, the header becomes "ABC : "
                                ' followed by the measure caption. Its Visible state is not
                                ' changed in this method.
                                Case RTBAnalysisABC.Pressed
                                    'Set header
                                    With .Header
                                        ' The header is set inside the per-cell loop, so the same
                                        ' text is written once per cell. It only changes when
                                        ' there is at least one cell and one of the three modes is
                                        ' pressed.
                                        .Text = "ABC : " & ABCAnalysisMeasure.Caption
                                    End With
                                    'Set back color
                                    Select Case measureCell.SegmentType

                                        ' Standard bars use SegmentType only and stop at C, like
                                        ' the standard grid pass, so a D to F cell keeps the
                                        ' cleared bar colour.
                                        Case ABCSegmentTypeEnum.A
                                            ' The colour comes from the grid's style collection,
                                            ' looked up by name. If the grid does not define the
                                            ' style, that segment's bars get no colour from this
                                            ' method, just as its grid cells keep DataStyle.
                                            If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                ' SetBarColor takes chart data coordinates, so the
                                                ' fixed header rows and columns are subtracted from
                                                ' the grid position. For example, with
                                                ' mvarFixedRowCount 1 and mvarFixedColumnCount 2,
                                                ' grid cell row 4, column 5 colours bar row 3,
                                                ' column 3. Using the grid style's BackColor gives
                                                ' each bar the same colour as its grid cell.
                                                .ChartGroups.Group0.Bar.SetBarColor( _
                                                    measureCell.Row - mvarFixedRowCount, _
                                                    measureCell.Column - mvarFixedColumnCount, _
                                                    GridQueryResults.Styles("AStyle").BackColor)
                                            End If
                                        ' Worked case: with mvarFixedRowCount 1 and
                                        ' mvarFixedColumnCount 1, a B cell at grid row 1, column 1
                                        ' colours bar 0, 0, the first data bar.
                                        Case ABCSegmentTypeEnum.B
                                            If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                .ChartGroups.Group0.Bar.SetBarColor( _
                                                    measureCell.Row - mvarFixedRowCount, _
                                                    measureCell.Column - mvarFixedColumnCount, _
                                                    GridQueryResults.Styles("BStyle").BackColor)
                                            End If
                                        ' C is the last standard segment to get a bar colour.
                                        Case ABCSegmentTypeEnum.C
                                            If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                .ChartGroups.Group0.Bar.SetBarColor( _
                                                    measureCell.Row - mvarFixedRowCount, _
                                                    measureCell.Column - mvarFixedColumnCount, _
                                                    GridQueryResults.Styles("CStyle").BackColor)
                                            End If

                                    End Select

                                ' Expected mode uses the same simulation caps as the grid stage,
                                ' so the bars coloured are those whose grid cells were coloured in
                                ' the expected pass.
                                Case RTBAnalysisABCExpected.Pressed
                                    'Set header
                                    With .Header
                                        ' Worked case: for a measure captioned Sales, the header
                                        ' reads "ABC+ Expected : Sales".
                                        .Text = "ABC+ Expected : " & ABCAnalysisMeasure.Caption
                                    End With
                                    'Set back color
                                    Select Case ABCAnalysisMeasure.Simulation

                                        ' OneA colours bars for A to C only.
                                        Case SimulationType.OneA

                                            ' OneA limits bar colours to A to C. A cell with
                                            ' expected segment D keeps the cleared bar colour,
                                            ' just as its grid cell keeps DataStyle.
                                            Select Case measureCell.ExpectedSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                ' Under OneA the expected C bars are the last ones
                                                ' coloured, which matches the OneA branch of the
                                                ' grid pass.
                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                            End Select

                                        ' TwoAB colours bars for A to D.
                                        Case SimulationType.TwoAB

                                            ' Worked case for TwoAB: with mvarFixedRowCount 2 and
                                            ' mvarFixedColumnCount 1, an expected D cell at grid
                                            ' row 2, column 1 colours bar 0, 0.
                                            Select Case measureCell.ExpectedSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                                ' Expected D bars are coloured only under TwoAB and
                                                ' the larger simulations, the same cap the grid pass
                                                ' uses.
                                                Case ABCSegmentTypeEnum.D
                                                    If Not (GridQueryResults.Styles("DStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("DStyle").BackColor)
                                                    End If

                                            End Select

                                        ' TwoABC colours bars for A to E.
                                        Case SimulationType.TwoABC

                                            ' TwoABC adds expected E to the bars coloured.
                                            ' Expected F bars keep the cleared colour under this
                                            ' simulation.
                                            Select Case measureCell.ExpectedSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.D
                                                    If Not (GridQueryResults.Styles("DStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("DStyle").BackColor)
                                                    End If

                                                ' The expected E bar takes EStyle's BackColor, so it
                                                ' matches the E colour in the grid for the same
                                                ' cell.
                                                Case ABCSegmentTypeEnum.E
                                                    If Not (GridQueryResults.Styles("EStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("EStyle").BackColor)
                                                    End If

                                            End Select

                                        ' TwoABCD colours bars for all six segments, A to F.
                                        Case SimulationType.TwoABCD

                                            ' TwoABCD colours bars for every expected segment from
                                            ' A to F whose style the grid defines.
                                            Select Case measureCell.ExpectedSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.D
                                                    If Not (GridQueryResults.Styles("DStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("DStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.E
                                                    If Not (GridQueryResults.Styles("EStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("EStyle").BackColor)
                                                    End If

                                                ' The F bar colour is applied in expected mode only
                                                ' under TwoABCD, like FStyle in the grid pass.
                                                Case ABCSegmentTypeEnum.F
                                                    If Not (GridQueryResults.Styles("FStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("FStyle").BackColor)
                                                    End If

                                            End Select

                                    End Select

                                ' Found mode reads FoundSegmentType with the same caps as expected
                                ' mode. Other Simulation values leave the bars uncoloured.
                                Case RTBAnalysisABCFound.Pressed
                                    'Set header
                                    With .Header
                                        ' Worked case: for a measure captioned Sales, the header
                                        ' reads "ABC+ Found : Sales".
                                        .Text = "ABC+ Found : " & ABCAnalysisMeasure.Caption
                                    End With
                                    'Set back color
                                    Select Case ABCAnalysisMeasure.Simulation

                                        ' OneA colours bars for A to C only.
                                        Case SimulationType.OneA

                                            ' In found mode under OneA, bars are coloured by
                                            ' FoundSegmentType up to C, so a bar's colour can
                                            ' differ from the one it gets in expected mode when
                                            ' the two segments differ.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                            End Select

                                        ' TwoAB colours bars for A to D.
                                        Case SimulationType.TwoAB

                                            ' TwoAB in found mode colours bars for found segments
                                            ' A to D. A found E or F bar keeps the cleared colour.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.D
                                                    If Not (GridQueryResults.Styles("DStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("DStyle").BackColor)
                                                    End If

                                            End Select

                                        ' TwoABC colours bars for A to E.
                                        Case SimulationType.TwoABC

                                            ' TwoABC in found mode colours bars for found segments
                                            ' A to E, the same cap the grid pass uses.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.D
                                                    If Not (GridQueryResults.Styles("DStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("DStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.E
                                                    If Not (GridQueryResults.Styles("EStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("EStyle").BackColor)
                                                    End If

                                            End Select

                                        ' TwoABCD colours bars for all six segments, A to F.
                                        Case SimulationType.TwoABCD

                                            ' TwoABCD in found mode colours bars for every found
                                            ' segment from A to F.
                                            Select Case measureCell.FoundSegmentType

                                                Case ABCSegmentTypeEnum.A
                                                    If Not (GridQueryResults.Styles("AStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("AStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.B
                                                    If Not (GridQueryResults.Styles("BStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("BStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.C
                                                    If Not (GridQueryResults.Styles("CStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("CStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.D
                                                    If Not (GridQueryResults.Styles("DStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("DStyle").BackColor)
                                                    End If

                                                Case ABCSegmentTypeEnum.E
                                                    If Not (GridQueryResults.Styles("EStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("EStyle").BackColor)
                                                    End If

                                                ' Found F bars are coloured only here, which matches
                                                ' the single found-mode branch that applies FStyle
                                                ' in the grid.
                                                Case ABCSegmentTypeEnum.F
                                                    If Not (GridQueryResults.Styles("FStyle") Is Nothing) Then
                                                        .ChartGroups.Group0.Bar.SetBarColor( _
                                                            measureCell.Row - mvarFixedRowCount, _
                                                            measureCell.Column - mvarFixedColumnCount, _
                                                            GridQueryResults.Styles("FStyle").BackColor)
                                                    End If

                                            End Select

                                    End Select

                            End Select
                        Next
                    End If
                    ' Repaint is turned back on at the end of the normal path, so the chart draws
                    ' all the new bar colours in one repaint.
                    .Repaint = True
                End With
            Catch exp As Exception
                ' A chart failure is reported like the failures in the other stages. Because the
                ' exception is caught, the status text and cursor are still reset on the lines
                ' below.
                MessageBox.Show(exp.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' The Finally turns Repaint back on even when an exception came between turning it
                ' off and the normal reset, so the chart does not stay frozen.
                ChartControl3D.Repaint = True
            End Try

            ' Clear panel status
            SetPanelStatus("")

            'Set cursor
            Me.Cursor = Cursors.Default

        End Sub

#End Region

    End Class

End Namespace
