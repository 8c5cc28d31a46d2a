' Fills a C1FlexGrid, framed by a titled header control, with the expected split of a measure's
' cells into three to six ranked segments, plus their totals. PrepareGrid is the entry point. It
' clears the grid, clones the measure's simulation into a working copy, turns the entered
' percentages into member counts, stamps each cell with its expected segment by position, and sums
' the cell values per segment. It then passes the measure and the working copy to the one builder
' that matches the simulation type. Each builder styles the header and the segment rows, writes
' one row per cell, has the grid insert a grand total and per-segment subtotal rows, and relabels
' those rows with member counts and formatted percentages. Both simulation fields are set only by
' PrepareGrid and are exposed read-only, while Recalculate and ShowHeaders keep the grid sized to
' the panel.
Imports GarroTix.BIAnalysis.ABC
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Public Class StaticABCAnalysisTableExpectedSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl
    ''' <summary>
    ''' The designer title is replaced by the localized text.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SHTitle.Text = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
    End Sub

#Region "Fields"

    ''' <summary>
    ''' Backs ShowHeaders and is the value Recalculate passes to the base class, so the stored
    ''' header setting decides the layout rather than any argument given to Recalculate. It is False
    ''' until ShowHeaders is set, because Boolean fields start False.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    ''' <summary>
    ''' Backs ShowToolTip. Setting it only stores the value and causes no relayout, unlike
    ''' ShowHeaders.
    ''' </summary>
    Protected mvarShowTooltip As Boolean
    ''' <summary>
    ''' Shadows hides the base member of the same name. Base code still uses its own, so ShowMenu
    ''' only sets this field.
    ''' </summary>
    Protected Shadows mvarShowMenu As Boolean

    ''' <summary>
    ''' Column indices. Column 0 holds no data; it is the outline column and the grouping key for
    ''' the grand total.
    ''' </summary>
    Protected Const FIELD_SUBTOTAL As Integer = 0
    ''' <summary>
    ''' The segment letter column. It is fixed and mergeable, so runs of equal letters join, and it
    ''' is the group-on column for the per-segment subtotals. The builders also write it through the
    ''' literal index 1, so changing this constant alone does not move those writes.
    ''' </summary>
    Protected Const FIELD_SEGMENT As Integer = 1
    ''' <summary>
    ''' Holds each cell's caption in data rows and the member-count text in total rows. It is the
    ''' last fixed column, since the builders set Cols.Fixed to 3.
    ''' </summary>
    Protected Const FIELD_NAME As Integer = 2
    ''' <summary>
    ''' The only column the builders sum. It receives the raw cell value and carries the "n" format,
    ''' so the grand total and the segment totals show with group separators.
    ''' </summary>
    Protected Const FIELD_VALUE As Integer = 3
    ''' <summary>
    ''' Holds text: the cell's formatted percentage in data rows and the simulation's formatted
    ''' percentage in total rows. As the last of five columns it sits past Cols.Count - 2, where the
    ''' subtotal loop stops.
    ''' </summary>
    Protected Const FIELD_PERCENTAGE As Integer = 4

#End Region

#Region "Methods"

    ''' <summary>
    ''' Places the grid in mvarPanelRect once the base recalculation has run.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        ' The optional argument is passed over in favour of the field. A bare Recalculate() from
        ' ShowHeaders and a call with an explicit argument therefore lay out the base control the
        ' same way for a given setting.
        MyBase.Recalculate(mvarShowHeaders)

        ' Exits if the grid has not been created yet.
        If GridQueryResults Is Nothing Then
            Exit Sub
        End If

        ' The grid takes the rectangle's corner and extent, so it covers the rectangle exactly and
        ' is placed again on every recalculation.
        Dim MyPoint As Point = New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim MySize As Size = New Size(mvarPanelRect.Width, mvarPanelRect.Height)

        GridQueryResults.Location = MyPoint
        GridQueryResults.Size = MySize
    End Sub

    ''' <summary>
    ''' The source simulation as received from the measure. It is assigned by reference, not copied,
    ''' and this class only reads it afterwards. Its SegmentNumber_ fields keep the entered
    ''' percentages, which each PrepareGrid call turns into counts on a fresh clone.
    ''' </summary>
    Private mvarABCAnalysisSimulation As StaticABCAnalysisSimulation
    ' to change while working with simulated table
    Private mvarCurrentABCAnalysisSimulation As StaticABCAnalysisSimulation

    ''' <summary>
    ''' Rebuilds the whole grid for one measure. Results flow two ways: each cell of the measure
    ''' gets its ExpectedSegmentType set, and the working copy gets member counts and per-segment
    ''' value sums. The chosen builder then reads both. The cells must already be in ranked order,
    ''' since the first cells go to A. The parameter is never reassigned, so ByRef leaves the
    ''' caller's variable as it was. A simulation type outside the four handled ones leaves an empty
    ''' grid, but both simulation fields are still replaced.
    ''' </summary>
    Friend Sub PrepareGrid(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)
        ' Only the clearing and the two style settings are guarded. The checks and the
        ' segmentation below run outside this Try.
        Try
            ' The grid is cleared before the checks below. An early exit then leaves an empty grid
            ' rather than the rows of the previous measure. Errors from clearing are swallowed so
            ' the new layout still proceeds.
            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(Me.GridQueryResults)
            ' Called with ClearGrid before any of the exits below, so the reset happens whether or
            ' not a new grid gets built.
            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGridStyles(Me.GridQueryResults)

            ' Clearing every element of the Highlight style stops a selection from painting over
            ' the segment colours that the builders set.
            Me.GridQueryResults.Styles.Highlight.Clear(StyleElementFlags.All)
            ' Tints the empty area beyond the last row and column, which is all that shows when an
            ' exit below leaves the grid without rows.
            Me.GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue
        Catch ex As Exception
        End Try

        ' On this and the next two exits, mvarABCAnalysisSimulation and
        ' mvarCurrentABCAnalysisSimulation keep their values from the last successful call,
        ' because they are assigned only after all checks pass.
        If MyABCAnalysisMeasure Is Nothing Then
            ' There is nothing to segment, so the grid stays as it was just cleared.
            Exit Sub
        End If

        ' With no cells there are no positions to assign. Each builder makes the same check.
        If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
            Exit Sub
        End If

        ' The simulation supplies both the percentages and the type that picks the layout, so no
        ' segmentation can be done without it.
        If MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
            Exit Sub
        End If

        ' Held by reference, so AStaticBCAnalysisSimulation returns the measure's own simulation
        ' object, not a snapshot.
        mvarABCAnalysisSimulation = MyABCAnalysisMeasure.StaticABCAnalysisSimulation

        ' The clone is the copy that gets written. The source keeps the entered percentages and is
        ' read on every call, so repeated calls start from the same settings, not from counts
        ' written the time before.
        mvarCurrentABCAnalysisSimulation = mvarABCAnalysisSimulation.Clone

        ' Reset comes first, then ParentSum, RunningSum and Simulation are copied back from the
        ' source. These three therefore survive whatever Reset does; reversing the order would
        ' lose that.
        mvarCurrentABCAnalysisSimulation.Reset()
        mvarCurrentABCAnalysisSimulation.ParentSum = mvarABCAnalysisSimulation.ParentSum
        mvarCurrentABCAnalysisSimulation.RunningSum = mvarABCAnalysisSimulation.RunningSum
        mvarCurrentABCAnalysisSimulation.Simulation = mvarABCAnalysisSimulation.Simulation

        Dim MyRunningSum As Double = 0

        ' The segment layout is chosen by the source simulation's type. Each case sizes its
        ' segments, assigns every cell, then builds the matching grid.
        Select Case mvarABCAnalysisSimulation.Simulation
            ' Three segments. A and B come from entered percentages, and C takes the rest.
            Case SimulationType.ABC
                ' A share is a percentage of the cell count: count = percent × 0.01 × cells. With
                ' 10 cells, A at 20 and B at 30 give A = 2 and B = 3.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' The right side always reads the source, never the working copy. The same field
                ' name therefore means a percentage on one object and a member count on the other.
                ' Reading the copy here would multiply an already converted count.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' A share that works out to zero is raised to one, so each segment before the last
                ' gets at least one member.
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then
                    ' Only an exact zero is raised, as from an entered percentage of 0. A nonzero
                    ' count is kept as computed.
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then
                    ' B gets the same floor as A, so the loop below gives each of the first two
                    ' segments at least one position.
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                End If
                ' C is not taken from a percentage. It is whatever A and B leave, so together the
                ' counts cover every cell.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B)

                ' If a cell throws during the loop, assignment stops there. Later cells keep
                ' whatever ExpectedSegmentType they had before, and the sums hold only the cells
                ' already reached. PrepareGridABC still runs because it sits outside the Try.
                Try
                    ' The zero-based position of the current cell in the collection, compared
                    ' against the cumulative boundaries below.
                    Dim C As Integer = 0
                    ' Segments are decided by position in the collection, not by value. The first
                    ' SegmentNumber_A cells are A, the next SegmentNumber_B are B, and the rest
                    ' are C. With 10 cells and counts 2 and 3, indexes 0–1 become A, 2–4 become B
                    ' and 5–9 become C. Nothing here sorts, so the collection must already be in
                    ' ranked order.
                    For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                        ' Case Is clauses are tested from top to bottom and the first true one
                        ' wins. Each boundary therefore only needs an upper limit, because earlier
                        ' clauses have already taken the lower positions.
                        Select Case C
                            Case Is < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                ' This writes onto the measure's own cells, so the caller's cells
                                ' carry the expected segment after this runs. The PrepareGridX
                                ' methods read it back from there.
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.A
                                ' Segment sums build up on the working copy, starting from the
                                ' state Reset left.
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyCell.Value
                            ' The upper limit is cumulative, A plus B. With counts 2 and 3 it is
                            ' 5, so positions 2, 3 and 4 land here and position 5 falls through to
                            ' C.
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyCell.Value
                            ' Takes every position from A plus B onward. That is exactly
                            ' SegmentNumber_C cells, since C was computed as the remainder.
                            Case Else
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyCell.Value
                        End Select

                        ' Advanced after the Select, so the first cell is tested at position 0.
                        C += 1
                    Next
                Catch Ex As Exception
                End Try

                ' Receives the working copy and reads member counts and formatted percentages from
                ' it for the total rows. The segment of each data row comes from the cells stamped
                ' above.
                PrepareGridABC(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)

            ' Four segments. A, B and C come from entered percentages, and D takes the rest. With
            ' 20 cells and percentages of 10, 20 and 30, A = 2, B = 4, C = 6 and D = 20 - 12 = 8.
            Case SimulationType.ABCD
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' Unlike the three-segment case, C here is sized from its own entered percentage
                ' rather than taken as the remainder.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = mvarABCAnalysisSimulation.SegmentNumber_C * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' Each of A, B and C that works out to exactly zero is raised to 1. D, the
                ' remainder, is not raised.
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1
                End If
                ' D takes the remainder after A, B and C, as C does in the ABC case.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C)

                Try
                    ' Zero-based position, tested against boundaries that grow by one segment
                    ' count per clause.
                    Dim C As Integer = 0
                    For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                        Select Case C
                            ' With the counts 2, 4 and 6 from the example, positions 0 and 1 are
                            ' A.
                            Case Is < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.A
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyCell.Value
                            ' The cumulative limit A plus B is 6 in the example, so positions 2 to
                            ' 5 become B.
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyCell.Value
                            ' This is the third boundary; cells past it fall through to D.
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C)
                                ' With A plus B plus C at 12, positions 6 to 11 become C.
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyCell.Value
                            ' Everything from position 12 on, which is 8 cells up to position 19
                            ' in the example, matching the remainder computed for D.
                            Case Else
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.D
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D += MyCell.Value
                        End Select

                        ' Moves to the next position after the segment is chosen.
                        C += 1
                    Next
                Catch Ex As Exception
                End Try

                ' Builds the four-segment grid from the stamped cells and from the counts and sums
                ' on the working copy.
                PrepareGridABCD(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)

            ' Five segments. A to D come from entered percentages, and E takes the rest. With 10
            ' cells and 10 percent for each of the four, A to D are 1 each and E = 10 - 4 = 6.
            Case SimulationType.ABCDE
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = mvarABCAnalysisSimulation.SegmentNumber_C * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' D is sized from its own percentage here, whereas in the four-segment case it was
                ' the remainder.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = mvarABCAnalysisSimulation.SegmentNumber_D * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' Each of A to D that works out to exactly zero is raised to 1. E is left as the
                ' remainder.
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 1
                End If
                ' E takes the remainder after A to D.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_E = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D)

                Try
                    ' Zero-based position, tested against four cumulative limits.
                    Dim C As Integer = 0
                    For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                        Select Case C
                            ' In the example with A to D at 1 each, position 0 is A, 1 is B and 2
                            ' is C.
                            Case Is < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.A
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyCell.Value
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyCell.Value
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C)
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyCell.Value
                            ' Boundaries are cumulative; cells past A+B+C+D become E.
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D)
                                ' The fourth limit is 4 in the example, so position 3 becomes D.
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.D
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D += MyCell.Value
                            ' Positions 4 to 9 in the example, six cells, the same as the
                            ' remainder computed for E.
                            Case Else
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.E
                                mvarCurrentABCAnalysisSimulation.SegmentValue_E += MyCell.Value
                        End Select

                        ' Moves to the next position after the segment is chosen.
                        C += 1
                    Next
                Catch Ex As Exception
                End Try

                ' Builds the five-segment grid from the stamped cells and from the counts and sums
                ' on the working copy.
                PrepareGridABCDE(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)

            ' Six segments. A to E come from entered percentages, and F takes the rest. With 20
            ' cells and 10 percent for each of the five, A to E are 2 each and F = 20 - 10 = 10.
            Case SimulationType.ABCDEF
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = mvarABCAnalysisSimulation.SegmentNumber_C * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = mvarABCAnalysisSimulation.SegmentNumber_D * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' E is sized from its own percentage here, whereas in the five-segment case it was
                ' the remainder.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_E = mvarABCAnalysisSimulation.SegmentNumber_E * 0.01 * MyABCAnalysisMeasure.StaticABCAnalysisCells.Count
                ' Each of A to E that works out to exactly zero is raised to 1. F is left as the
                ' remainder.
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 1
                End If
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_E = 0 Then
                    mvarCurrentABCAnalysisSimulation.SegmentNumber_E = 1
                End If
                ' F takes the remainder after A to E.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_F = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D + mvarCurrentABCAnalysisSimulation.SegmentNumber_E)

                Try
                    ' Zero-based position, tested against five cumulative limits.
                    Dim C As Integer = 0
                    For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                        Select Case C
                            ' In the example with A to E at 2 each, positions 0 and 1 are A, 2 and
                            ' 3 are B, and 4 and 5 are C.
                            Case Is < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.A
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyCell.Value
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyCell.Value
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C)
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyCell.Value
                            ' The fourth limit is 8 in the example, so positions 6 and 7 become D.
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D)
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.D
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D += MyCell.Value
                            ' This is the fifth cumulative boundary; everything after it is F.
                            Case Is < (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D + mvarCurrentABCAnalysisSimulation.SegmentNumber_E)
                                ' The fifth limit is 10 in the example, so positions 8 and 9
                                ' become E.
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.E
                                mvarCurrentABCAnalysisSimulation.SegmentValue_E += MyCell.Value
                            ' Positions 10 to 19 in the example, ten cells, the same as the
                            ' remainder computed for F.
                            Case Else
                                MyCell.ExpectedSegmentType = ABCSegmentTypeEnum.F
                                mvarCurrentABCAnalysisSimulation.SegmentValue_F += MyCell.Value
                        End Select

                        ' Moves to the next position after the segment is chosen.
                        C += 1
                    Next
                Catch Ex As Exception
                End Try

                ' Builds the six-segment grid from the stamped cells and from the counts and sums
                ' on the working copy.
                PrepareGridABCDEF(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)

            ' Other types build nothing, so the grid stays cleared.
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Builds the grid for three segments from the cells' ExpectedSegmentType and the counts in
    ''' MyABCAnalysisSimulation. Columns are: 0 outline, 1 segment, 2 name, 3 value, 4 percentage.
    ''' The checks repeat those in PrepareGrid, so this can also be called on its own.
    ''' </summary>
    Private Sub PrepareGridABC(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As StaticABCAnalysisSimulation)
        ' Each exit here leaves the grid as PrepareGrid cleared it, with no columns, rows or
        ' styles added.
        If MyABCAnalysisMeasure Is Nothing Then
            Exit Sub
        End If

        If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
            Exit Sub
        End If

        'Style

        If MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
            ' Note that the check above tests the measure's own simulation, not the working copy
            ' passed in.
            Exit Sub
        End If

        ' StyleG is for the header row. StyleA to StyleC colour the data rows of each segment, and
        ' the builder adds its total-row styles in its last block.
        Dim StyleG As CellStyle
        Dim StyleA As CellStyle
        Dim StyleB As CellStyle
        Dim StyleC As CellStyle

        With Me.GridQueryResults
            ' Painting is suspended while styles and dimensions change and is turned back on at
            ' the end of the block. Each of the three blocks in this method follows the same
            ' pattern.
            .Redraw = False

            ' The header style for columns 1 to 4 of row 0: centred text on Honeydew with a
            ' ControlDark border.
            StyleG = .Styles.Add("RowHeaderStyle")
            ' A new Font built from the grid's own font with the Regular style, so every style
            ' here shares the grid's font face and size.
            StyleG.Font = New Font(.Font, FontStyle.Regular)
            StyleG.BackColor = Color.Honeydew
            StyleG.ForeColor = SystemColors.ControlText
            ' Only the header is centred. The segment styles keep the grid's default alignment.
            StyleG.TextAlign = TextAlignEnum.CenterCenter
            StyleG.Border.Color = SystemColors.ControlDark

            ' The measure's style wins when set. Only font, back colour and fore colour are
            ' copied; the border is always ControlDark.
            If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
                ' Takes the measure's font and colours but not its alignment, so a measure style
                ' cannot change how the numbers line up.
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = MyABCAnalysisMeasure.StyleA.Font
                StyleA.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                StyleA.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                StyleA.Border.Color = SystemColors.ControlDark
            Else
                ' The default look for A when the measure supplies none is LightBlue on the
                ' regular font.
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = New Font(.Font, FontStyle.Regular)
                StyleA.BackColor = Color.LightBlue
                StyleA.ForeColor = SystemColors.ControlText
                StyleA.Border.Color = SystemColors.ControlDark
            End If

            ' The same rule for B, where the measure's style wins if present. The default is
            ' Moccasin.
            If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = MyABCAnalysisMeasure.StyleB.Font
                StyleB.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                StyleB.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                StyleB.Border.Color = SystemColors.ControlDark
            Else
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = New Font(.Font, FontStyle.Regular)
                StyleB.BackColor = Color.Moccasin
                StyleB.ForeColor = SystemColors.ControlText
                StyleB.Border.Color = SystemColors.ControlDark
            End If

            ' The same rule for C. The default is LightGray.
            If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = MyABCAnalysisMeasure.StyleC.Font
                StyleC.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                StyleC.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                StyleC.Border.Color = SystemColors.ControlDark
            Else
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = New Font(.Font, FontStyle.Regular)
                StyleC.BackColor = Color.LightGray
                StyleC.ForeColor = SystemColors.ControlText
                StyleC.Border.Color = SystemColors.ControlDark
            End If

            ' Five columns, indexed by the FIELD_ constants. One row per cell plus header row 0,
            ' before Subtotal adds its rows.
            .Cols.Count = 5
            ' For example, 10 cells give 11 rows at this point. Subtotal later inserts its own
            ' rows on top of these.
            .Rows.Count = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count + 1

            ' Three fixed columns keep outline, segment and name in view when scrolling. They are
            ' also the only columns that can merge under FixedOnly below.
            .Cols.Fixed = 3
            ' One fixed header row. The total-row loop starts below it, and it is styled with
            ' StyleG.
            .Rows.Fixed = 1

            ' "n" shows the value with group separators, and subtotal sums in the same column get
            ' it too.
            .Cols(3).Format = "n"

            ' The first block ends here. Painting resumes before the data is written in the next
            ' block.
            .Redraw = True
        End With

        With Me.GridQueryResults
            ' Painting is suspended again for the bulk writes of header texts and data rows.
            .Redraw = False

            ' An exception while writing stops the filling at that row. Rows not yet reached stay
            ' empty, and merging, subtotals and sizing still run on what was written.
            Try
                ' Column headings are English literals, unlike the localized title set in the
                ' constructor.
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"

                ' Header styling starts at column 1; column 0 is styled later with StyleT.
                .SetCellStyle(0, 1, StyleG)
                .SetCellStyle(0, 2, StyleG)
                .SetCellStyle(0, 3, StyleG)
                .SetCellStyle(0, 4, StyleG)

                Dim I As Integer = 0
                Dim C As Integer = 0
                ' Data goes to row I + 1 because row 0 is the header.
                For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                    C += 1
                    ' The segment is cleared first. A cell whose segment this method does not list
                    ' keeps an empty segment and the grid's default style.
                    .Item(I + 1, 1) = ""

                    ' The letter written below becomes the group key for the segment subtotals, so
                    ' a row's letter decides which total its value counts toward.
                    Select Case MyCell.ExpectedSegmentType
                        Case ABCSegmentTypeEnum.A
                            ' Columns 1 to 4 take the segment style. Column 0 is left to the
                            ' column style, StyleT, applied in the last block.
                            .Item(I + 1, 1) = "A"
                            .SetCellStyle(I + 1, 1, StyleA)
                            .SetCellStyle(I + 1, 2, StyleA)
                            .SetCellStyle(I + 1, 3, StyleA)
                            .SetCellStyle(I + 1, 4, StyleA)
                        Case ABCSegmentTypeEnum.B
                            .Item(I + 1, 1) = "B"
                            .SetCellStyle(I + 1, 1, StyleB)
                            .SetCellStyle(I + 1, 2, StyleB)
                            .SetCellStyle(I + 1, 3, StyleB)
                            .SetCellStyle(I + 1, 4, StyleB)
                        Case ABCSegmentTypeEnum.C
                            .Item(I + 1, 1) = "C"
                            .SetCellStyle(I + 1, 1, StyleC)
                            .SetCellStyle(I + 1, 2, StyleC)
                            .SetCellStyle(I + 1, 3, StyleC)
                            .SetCellStyle(I + 1, 4, StyleC)
                    End Select

                    ' The caption goes into a fixed column, so it stays visible when the value and
                    ' percentage scroll.
                    .Item(I + 1, 2) = MyCell.Caption
                    ' The raw value is stored, not text, so Subtotal can sum it.
                    .Item(I + 1, 3) = MyCell.Value
                    ' The percentage is stored as formatted text, which is why column 4 is left
                    ' out of the sums.
                    .Item(I + 1, 4) = MyCell.FormattedPercentage

                    I += 1
                Next

            Catch ex As Exception
            End Try

            ' With sorting off, a user cannot reorder rows. That keeps each segment's rows in one
            ' block, which the subtotals group by.
            .AllowSorting = False
            ' With FixedOnly and merging on the fixed columns, adjacent equal letters in column 1
            ' merge into one cell per segment.
            .AllowMerging = AllowMergingEnum.FixedOnly

            ' Turns on merging for columns 0 to 2, the fixed columns that FixedOnly allows to
            ' merge.
            For I As Integer = 0 To .Cols.Fixed - 1
                .Cols(I).AllowMerging = True
            Next

            ' Sized once for the data rows; sized again after subtotals, whose texts are wider.
            For I As Integer = 0 To .Cols.Count - 1
                ' Sizes every column to the data rows and the header.
                .AutoSizeCol(I)
            Next
            ' Painting resumes before the outline and subtotals are built.
            .Redraw = True
        End With

        With Me.GridQueryResults
            ' The last block, which covers the outline, subtotals and their styling, runs with
            ' painting suspended.
            .Redraw = False

            ' The outline tree is drawn in column 0, which holds no data.
            .Tree.Column = 0
            ' AboveData places each total row above the rows it sums, so the grand total is at the
            ' top, followed by each segment's subtotal.
            .SubtotalPosition = SubtotalPositionEnum.AboveData

            ' StyleT is left-aligned on Honeydew. It becomes column 0's style and the style of the
            ' header corner cell.
            Dim StyleT As CellStyle = .Styles.Add("Subtotal0")
            StyleT.Font = New Font(.Font, FontStyle.Regular)
            StyleT.BackColor = Color.Honeydew
            StyleT.ForeColor = SystemColors.ControlText
            StyleT.TextAlign = TextAlignEnum.LeftCenter
            StyleT.Border.Color = SystemColors.ControlDark

            ' StyleNUM is the right-aligned companion of StyleT, used for columns 3 and 4 of every
            ' total row.
            Dim StyleNUM As CellStyle = .Styles.Add("NumStyle")
            StyleNUM.Font = New Font(.Font, FontStyle.Regular)
            StyleNUM.BackColor = Color.Honeydew
            StyleNUM.ForeColor = SystemColors.ControlText
            StyleNUM.TextAlign = TextAlignEnum.RightCenter
            StyleNUM.Border.Color = SystemColors.ControlDark

            ' Column 0 carries the outline, so it gets the subtotal style.
            .Cols(0).Style = StyleT

            ' R starts as an empty range and becomes column 0's header cell only when there are
            ' fixed rows and columns. StyleNew gives that cell its own style when it has none; the
            ' style is assigned only if different.
            Dim R As CellRange = New CellRange()
            ' Rows.Fixed is 1 and Cols.Fixed is 3 from the first block, so this test passes here
            ' and R becomes cell (0, 0).
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                R = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If R.StyleNew.Equals(StyleT) = False Then
                R.Style = StyleT
            End If

            ' The loop runs from Cols.Fixed to Cols.Count - 2, which with 3 fixed and 5 columns is
            ' only column 3 (Value). Column 4 holds percentage text, so it is not summed; its
            ' subtotal cells are filled from the simulation further down.
            For I As Integer = .Cols.Fixed To .Cols.Count - 2
                ' Subtotal takes (aggregate, level, group-on column, total-on column, caption).
                ' Level 0 groups on column 0, and no data row writes to column 0. So every row
                ' falls into one group, and the caption comes out as "Total " with a trailing
                ' space. The Select below matches that exact text.
                .Subtotal(AggregateEnum.Sum, 0, 0, I, "Total {0}")
                For J As Integer = 1 To .Cols.Fixed - 2
                    ' J runs from 1 to Cols.Fixed - 2, so only column 1 is used: one level-1
                    ' subtotal for each run of equal segment letters, captioned "Total A", "Total
                    ' B" and so on. Groups are built from adjacent equal values. Each segment gets
                    ' a single subtotal only because PrepareGrid assigns segments by position,
                    ' which keeps every letter in one contiguous block.
                    .Subtotal(AggregateEnum.Sum, J, J, I, "Total {0}")
                Next
            Next

            ' This runs after Subtotal has inserted its rows, so Rows.Count includes them. Row 0
            ' is the header and is skipped.
            For i As Integer = 1 To .Rows.Count - 1
                ' Rows that Subtotal inserted are outline nodes and data rows are not, so only
                ' total rows are relabelled and restyled.
                If .Rows(i).IsNode Then
                    ' If the working copy is missing, total rows keep the captions and sums the
                    ' grid produced.
                    If Not MyABCAnalysisSimulation Is Nothing Then
                        ' These captions come from the "Total {0}" format and the letters written
                        ' to column 1. If either is changed, no case matches, and the subtotal
                        ' rows keep only the summed value, with no member count or percentage.
                        Select .Rows(i).Caption
                            Case "Total "
                                ' The percentage text comes as the simulation formats it. This
                                ' method does no percentage arithmetic of its own.
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                ' Column 1 gets a plain label in place of the grid's text. The
                                ' match was made on the row caption, which was read before this
                                ' write.
                                .Item(i, 1) = "Total"
                                ' The three counts add back to the cell count, since C was set to
                                ' whatever A and B left.
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            ' The A total row gets its own formatted percentage, a label, and the
                            ' A count from the working copy.
                            Case "Total A"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(i, 1) = "A Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            ' The B total row, filled in the same way from the B fields.
                            Case "Total B"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(i, 1) = "B Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            ' The C total row. Its count is the remainder computed in PrepareGrid.
                            Case "Total C"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(i, 1) = "C Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                        End Select
                    End If

                    ' In subtotal rows, columns 3 and 4 get the right-aligned number style and the
                    ' rest are left-aligned. Column 0 keeps the column style set above.
                    Dim StyleS As CellStyle = .Styles.Add("Subtotal1")
                    StyleS.Font = New Font(.Font, FontStyle.Regular)
                    StyleS.BackColor = Color.Honeydew
                    StyleS.ForeColor = SystemColors.ControlText
                    StyleS.TextAlign = TextAlignEnum.LeftCenter
                    StyleS.Border.Color = SystemColors.ControlDark

                    ' Starts at column 1, so column 0 keeps StyleT from the column style.
                    For c As Integer = 1 To .Cols.Count - 1
                        Select Case c
                            Case 3, 4
                                .SetCellStyle(i, c, StyleNUM)
                            Case Else
                                .SetCellStyle(i, c, StyleS)
                        End Select
                    Next
                End If

            Next

            ' Sizes the columns again, because labels such as "A Segment" and texts such as "3
            ' Members" are now in place.
            For I As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(I)
            Next

            ' Opens the outline to level 1, the segment subtotals created above.
            .Tree.Show(1)

            ' Painting resumes with the outline opened to the segment totals.
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Same as PrepareGridABC with a fourth segment, D.
    ''' </summary>
    Private Sub PrepareGridABCD(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As StaticABCAnalysisSimulation)
        ' PrepareGrid calls this only for the four-segment type. Each exit leaves the cleared grid
        ' untouched.
        If MyABCAnalysisMeasure Is Nothing Then
            Exit Sub
        End If

        If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
            Exit Sub
        End If

        'Style

        If MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
            Exit Sub
        End If

        ' The same styles as the three-segment builder, plus StyleD for the fourth segment's rows.
        Dim StyleG As CellStyle
        Dim StyleA As CellStyle
        Dim StyleB As CellStyle
        Dim StyleC As CellStyle
        Dim StyleD As CellStyle

        With Me.GridQueryResults
            ' Painting stays off while the styles and grid dimensions are set.
            .Redraw = False

            ' The header style is centred on Honeydew, as in the three-segment builder.
            StyleG = .Styles.Add("RowHeaderStyle")
            StyleG.Font = New Font(.Font, FontStyle.Regular)
            StyleG.BackColor = Color.Honeydew
            StyleG.ForeColor = SystemColors.ControlText
            StyleG.TextAlign = TextAlignEnum.CenterCenter
            StyleG.Border.Color = SystemColors.ControlDark

            ' A, B and C follow the same rule as in PrepareGridABC: the measure's font and colours
            ' if given, otherwise the regular font on LightBlue, Moccasin and LightGray.
            If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = MyABCAnalysisMeasure.StyleA.Font
                StyleA.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                StyleA.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                StyleA.Border.Color = SystemColors.ControlDark
            Else
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = New Font(.Font, FontStyle.Regular)
                StyleA.BackColor = Color.LightBlue
                StyleA.ForeColor = SystemColors.ControlText
                StyleA.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = MyABCAnalysisMeasure.StyleB.Font
                StyleB.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                StyleB.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                StyleB.Border.Color = SystemColors.ControlDark
            Else
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = New Font(.Font, FontStyle.Regular)
                StyleB.BackColor = Color.Moccasin
                StyleB.ForeColor = SystemColors.ControlText
                StyleB.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = MyABCAnalysisMeasure.StyleC.Font
                StyleC.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                StyleC.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                StyleC.Border.Color = SystemColors.ControlDark
            Else
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = New Font(.Font, FontStyle.Regular)
                StyleC.BackColor = Color.LightGray
                StyleC.ForeColor = SystemColors.ControlText
                StyleC.Border.Color = SystemColors.ControlDark
            End If

            ' D falls back to LightSteelBlue, the same colour PrepareGrid gives the grid's empty
            ' area.
            If Not MyABCAnalysisMeasure.StyleD Is Nothing Then
                StyleD = .Styles.Add("DStyle")
                StyleD.Font = MyABCAnalysisMeasure.StyleD.Font
                StyleD.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
                StyleD.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
                StyleD.Border.Color = SystemColors.ControlDark
            Else
                StyleD = .Styles.Add("DStyle")
                StyleD.Font = New Font(.Font, FontStyle.Regular)
                StyleD.BackColor = Color.LightSteelBlue
                StyleD.ForeColor = SystemColors.ControlText
                StyleD.Border.Color = SystemColors.ControlDark
            End If

            ' Same layout as the three-segment grid.
            .Cols.Count = 5
            ' One row per cell plus the header, before the subtotal rows are inserted.
            .Rows.Count = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count + 1

            ' Three fixed columns and one fixed header row, matching PrepareGridABC.
            .Cols.Fixed = 3
            .Rows.Fixed = 1

            ' The value column is the only one formatted and the only one summed.
            .Cols(3).Format = "n"

            .Redraw = True
        End With

        With Me.GridQueryResults
            ' Painting stays off while the header texts and data rows are written.
            .Redraw = False

            ' A failure while writing stops the filling at that row, and the rest of the method
            ' still runs.
            Try
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"

                .SetCellStyle(0, 1, StyleG)
                .SetCellStyle(0, 2, StyleG)
                .SetCellStyle(0, 3, StyleG)
                .SetCellStyle(0, 4, StyleG)

                Dim I As Integer = 0
                Dim C As Integer = 0
                For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                    C += 1
                    .Item(I + 1, 1) = ""

                    ' D has its own case here, so rows stamped D get a letter and StyleD. Cells
                    ' stamped with other segments get none.
                    Select Case MyCell.ExpectedSegmentType
                        Case ABCSegmentTypeEnum.A
                            .Item(I + 1, 1) = "A"
                            .SetCellStyle(I + 1, 1, StyleA)
                            .SetCellStyle(I + 1, 2, StyleA)
                            .SetCellStyle(I + 1, 3, StyleA)
                            .SetCellStyle(I + 1, 4, StyleA)
                        Case ABCSegmentTypeEnum.B
                            .Item(I + 1, 1) = "B"
                            .SetCellStyle(I + 1, 1, StyleB)
                            .SetCellStyle(I + 1, 2, StyleB)
                            .SetCellStyle(I + 1, 3, StyleB)
                            .SetCellStyle(I + 1, 4, StyleB)
                        Case ABCSegmentTypeEnum.C
                            .Item(I + 1, 1) = "C"
                            .SetCellStyle(I + 1, 1, StyleC)
                            .SetCellStyle(I + 1, 2, StyleC)
                            .SetCellStyle(I + 1, 3, StyleC)
                            .SetCellStyle(I + 1, 4, StyleC)
                        ' D rows get the letter "D", which becomes their subtotal group key.
                        Case ABCSegmentTypeEnum.D
                            .Item(I + 1, 1) = "D"
                            .SetCellStyle(I + 1, 1, StyleD)
                            .SetCellStyle(I + 1, 2, StyleD)
                            .SetCellStyle(I + 1, 3, StyleD)
                            .SetCellStyle(I + 1, 4, StyleD)
                    End Select

                    ' Caption, raw value and formatted percentage fill columns 2 to 4, the same as
                    ' in the three-segment grid.
                    .Item(I + 1, 2) = MyCell.Caption
                    .Item(I + 1, 3) = MyCell.Value
                    .Item(I + 1, 4) = MyCell.FormattedPercentage

                    I += 1
                Next

            Catch ex As Exception
            End Try

            ' Sorting stays off, so each letter's rows stay in one block for grouping.
            .AllowSorting = False
            .AllowMerging = AllowMergingEnum.FixedOnly

            ' Merging is enabled on the three fixed columns.
            For I As Integer = 0 To .Cols.Fixed - 1
                .Cols(I).AllowMerging = True
            Next

            ' First sizing, before any subtotal text exists.
            For I As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(I)
            Next
            .Redraw = True
        End With

        With Me.GridQueryResults
            .Redraw = False

            ' The outline sits in column 0, with totals placed above the rows they sum.
            .Tree.Column = 0
            .SubtotalPosition = SubtotalPositionEnum.AboveData

            ' StyleT and StyleNUM are built the same way as in PrepareGridABC.
            Dim StyleT As CellStyle = .Styles.Add("Subtotal0")
            StyleT.Font = New Font(.Font, FontStyle.Regular)
            StyleT.BackColor = Color.Honeydew
            StyleT.ForeColor = SystemColors.ControlText
            StyleT.TextAlign = TextAlignEnum.LeftCenter
            StyleT.Border.Color = SystemColors.ControlDark

            Dim StyleNUM As CellStyle = .Styles.Add("NumStyle")
            StyleNUM.Font = New Font(.Font, FontStyle.Regular)
            StyleNUM.BackColor = Color.Honeydew
            StyleNUM.ForeColor = SystemColors.ControlText
            StyleNUM.TextAlign = TextAlignEnum.RightCenter
            StyleNUM.Border.Color = SystemColors.ControlDark

            ' Column 0 takes StyleT, which also covers its cells in total rows.
            .Cols(0).Style = StyleT

            Dim R As CellRange = New CellRange()
            ' This test passes here, so R is the corner header cell (0, 0).
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                R = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If R.StyleNew.Equals(StyleT) = False Then
                R.Style = StyleT
            End If

            ' Same subtotal setup: the grand total groups on empty column 0, and segments group on
            ' column 1.
            For I As Integer = .Cols.Fixed To .Cols.Count - 2
                ' The grand total groups on column 0. The inner loop adds one total for each block
                ' of equal letters in column 1.
                .Subtotal(AggregateEnum.Sum, 0, 0, I, "Total {0}")
                For J As Integer = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, J, J, I, "Total {0}")
                Next
            Next

            ' This runs after the subtotals exist, so the row count includes the inserted total
            ' rows.
            For i As Integer = 1 To .Rows.Count - 1
                If .Rows(i).IsNode Then
                    ' Without the working copy, total rows keep the grid's own captions.
                    If Not MyABCAnalysisSimulation Is Nothing Then

                        ' Captions must match the "Total {0}" format, including the trailing space
                        ' on the grand total.
                        Select .Rows(i).Caption
                            Case "Total "
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                .Item(i, 1) = "Total"
                                ' A to D add back to the cell count, since D was the remainder.
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                            Case "Total A"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(i, 1) = "A Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            Case "Total B"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(i, 1) = "B Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            Case "Total C"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(i, 1) = "C Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            ' The D total row gets D's formatted percentage and the remainder
                            ' count computed for D.
                            Case "Total D"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                                .Item(i, 1) = "D Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                        End Select
                    End If

                    ' StyleS is the left-aligned style for the label and count columns of each
                    ' total row.
                    Dim StyleS As CellStyle = .Styles.Add("Subtotal1")
                    StyleS.Font = New Font(.Font, FontStyle.Regular)
                    StyleS.BackColor = Color.Honeydew
                    StyleS.ForeColor = SystemColors.ControlText
                    StyleS.TextAlign = TextAlignEnum.LeftCenter
                    StyleS.Border.Color = SystemColors.ControlDark

                    ' Columns 3 and 4 take StyleNUM and columns 1 and 2 take StyleS, while column
                    ' 0 keeps StyleT.
                    For c As Integer = 1 To .Cols.Count - 1
                        Select Case c
                            Case 3, 4
                                .SetCellStyle(i, c, StyleNUM)
                            Case Else
                                .SetCellStyle(i, c, StyleS)
                        End Select
                    Next
                End If

            Next

            ' Sizes the columns again to fit the total-row labels and counts.
            For I As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(I)
            Next

            ' Opens the outline to show the segment totals.
            .Tree.Show(1)

            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Same as PrepareGridABC with segments D and E.
    ''' </summary>
    Private Sub PrepareGridABCDE(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As StaticABCAnalysisSimulation)
        ' PrepareGrid calls this only for the five-segment type. Each exit leaves the cleared grid
        ' untouched.
        If MyABCAnalysisMeasure Is Nothing Then
            Exit Sub
        End If

        If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
            Exit Sub
        End If

        'Style

        If MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
            Exit Sub
        End If

        ' The styles of the four-segment builder plus StyleE for the fifth segment.
        Dim StyleG As CellStyle
        Dim StyleA As CellStyle
        Dim StyleB As CellStyle
        Dim StyleC As CellStyle
        Dim StyleD As CellStyle
        Dim StyleE As CellStyle

        With Me.GridQueryResults
            ' Painting stays off while the styles and dimensions are set.
            .Redraw = False

            StyleG = .Styles.Add("RowHeaderStyle")
            StyleG.Font = New Font(.Font, FontStyle.Regular)
            StyleG.BackColor = Color.Honeydew
            StyleG.ForeColor = SystemColors.ControlText
            StyleG.TextAlign = TextAlignEnum.CenterCenter
            StyleG.Border.Color = SystemColors.ControlDark

            ' A to D follow the rule used in the other builders: the measure's font and colours if
            ' given, otherwise the regular defaults.
            If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = MyABCAnalysisMeasure.StyleA.Font
                StyleA.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                StyleA.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                StyleA.Border.Color = SystemColors.ControlDark
            Else
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = New Font(.Font, FontStyle.Regular)
                StyleA.BackColor = Color.LightBlue
                StyleA.ForeColor = SystemColors.ControlText
                StyleA.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = MyABCAnalysisMeasure.StyleB.Font
                StyleB.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                StyleB.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                StyleB.Border.Color = SystemColors.ControlDark
            Else
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = New Font(.Font, FontStyle.Regular)
                StyleB.BackColor = Color.Moccasin
                StyleB.ForeColor = SystemColors.ControlText
                StyleB.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = MyABCAnalysisMeasure.StyleC.Font
                StyleC.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                StyleC.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                StyleC.Border.Color = SystemColors.ControlDark
            Else
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = New Font(.Font, FontStyle.Regular)
                StyleC.BackColor = Color.LightGray
                StyleC.ForeColor = SystemColors.ControlText
                StyleC.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleD Is Nothing Then
                StyleD = .Styles.Add("DStyle")
                StyleD.Font = MyABCAnalysisMeasure.StyleD.Font
                StyleD.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
                StyleD.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
                StyleD.Border.Color = SystemColors.ControlDark
            Else
                StyleD = .Styles.Add("DStyle")
                StyleD.Font = New Font(.Font, FontStyle.Regular)
                StyleD.BackColor = Color.LightSteelBlue
                StyleD.ForeColor = SystemColors.ControlText
                StyleD.Border.Color = SystemColors.ControlDark
            End If

            ' E uses the measure's style when present and otherwise defaults to LightYellow on the
            ' regular font.
            If Not MyABCAnalysisMeasure.StyleE Is Nothing Then
                StyleE = .Styles.Add("EStyle")
                StyleE.Font = MyABCAnalysisMeasure.StyleE.Font
                StyleE.BackColor = MyABCAnalysisMeasure.StyleE.BackColor
                StyleE.ForeColor = MyABCAnalysisMeasure.StyleE.ForeColor
                StyleE.Border.Color = SystemColors.ControlDark
            Else
                StyleE = .Styles.Add("EStyle")
                StyleE.Font = New Font(.Font, FontStyle.Regular)
                StyleE.BackColor = Color.LightYellow
                StyleE.ForeColor = SystemColors.ControlText
                StyleE.Border.Color = SystemColors.ControlDark
            End If

            ' Same layout as the three-segment grid.
            .Cols.Count = 5
            ' One row per cell plus the header, before the subtotal rows are inserted.
            .Rows.Count = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count + 1

            ' Three fixed columns and one fixed header row, as in the other builders.
            .Cols.Fixed = 3
            .Rows.Fixed = 1

            .Cols(3).Format = "n"

            .Redraw = True
        End With

        With Me.GridQueryResults
            ' Painting stays off while the header and data rows are written.
            .Redraw = False

            ' A failure while writing stops the filling at that row, and the rest of the method
            ' still runs.
            Try
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"

                .SetCellStyle(0, 1, StyleG)
                .SetCellStyle(0, 2, StyleG)
                .SetCellStyle(0, 3, StyleG)
                .SetCellStyle(0, 4, StyleG)

                Dim I As Integer = 0
                Dim C As Integer = 0
                For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                    C += 1
                    .Item(I + 1, 1) = ""

                    ' A to E each have a case here, so every segment PrepareGrid assigns for this
                    ' type gets a letter and a style.
                    Select Case MyCell.ExpectedSegmentType
                        Case ABCSegmentTypeEnum.A
                            .Item(I + 1, 1) = "A"
                            .SetCellStyle(I + 1, 1, StyleA)
                            .SetCellStyle(I + 1, 2, StyleA)
                            .SetCellStyle(I + 1, 3, StyleA)
                            .SetCellStyle(I + 1, 4, StyleA)
                        Case ABCSegmentTypeEnum.B
                            .Item(I + 1, 1) = "B"
                            .SetCellStyle(I + 1, 1, StyleB)
                            .SetCellStyle(I + 1, 2, StyleB)
                            .SetCellStyle(I + 1, 3, StyleB)
                            .SetCellStyle(I + 1, 4, StyleB)
                        Case ABCSegmentTypeEnum.C
                            .Item(I + 1, 1) = "C"
                            .SetCellStyle(I + 1, 1, StyleC)
                            .SetCellStyle(I + 1, 2, StyleC)
                            .SetCellStyle(I + 1, 3, StyleC)
                            .SetCellStyle(I + 1, 4, StyleC)
                        Case ABCSegmentTypeEnum.D
                            .Item(I + 1, 1) = "D"
                            .SetCellStyle(I + 1, 1, StyleD)
                            .SetCellStyle(I + 1, 2, StyleD)
                            .SetCellStyle(I + 1, 3, StyleD)
                            .SetCellStyle(I + 1, 4, StyleD)
                        ' E rows get the letter "E" and StyleE on columns 1 to 4.
                        Case ABCSegmentTypeEnum.E
                            .Item(I + 1, 1) = "E"
                            .SetCellStyle(I + 1, 1, StyleE)
                            .SetCellStyle(I + 1, 2, StyleE)
                            .SetCellStyle(I + 1, 3, StyleE)
                            .SetCellStyle(I + 1, 4, StyleE)
                    End Select

                    ' Caption, raw value and formatted percentage fill columns 2 to 4, the same as
                    ' in the other builders.
                    .Item(I + 1, 2) = MyCell.Caption
                    .Item(I + 1, 3) = MyCell.Value
                    .Item(I + 1, 4) = MyCell.FormattedPercentage

                    I += 1
                Next

            Catch ex As Exception
            End Try

            ' Sorting stays off and merging is limited to the fixed columns.
            .AllowSorting = False
            .AllowMerging = AllowMergingEnum.FixedOnly

            For I As Integer = 0 To .Cols.Fixed - 1
                .Cols(I).AllowMerging = True
            Next

            ' First sizing, before any subtotal text exists.
            For I As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(I)
            Next
            .Redraw = True
        End With

        With Me.GridQueryResults
            .Redraw = False

            ' The outline sits in column 0, with totals placed above the rows they sum.
            .Tree.Column = 0
            .SubtotalPosition = SubtotalPositionEnum.AboveData

            Dim StyleT As CellStyle = .Styles.Add("Subtotal0")
            StyleT.Font = New Font(.Font, FontStyle.Regular)
            StyleT.BackColor = Color.Honeydew
            StyleT.ForeColor = SystemColors.ControlText
            StyleT.TextAlign = TextAlignEnum.LeftCenter
            StyleT.Border.Color = SystemColors.ControlDark

            Dim StyleNUM As CellStyle = .Styles.Add("NumStyle")
            StyleNUM.Font = New Font(.Font, FontStyle.Regular)
            StyleNUM.BackColor = Color.Honeydew
            StyleNUM.ForeColor = SystemColors.ControlText
            StyleNUM.TextAlign = TextAlignEnum.RightCenter
            StyleNUM.Border.Color = SystemColors.ControlDark

            ' Column 0 and the corner header cell take StyleT.
            .Cols(0).Style = StyleT

            Dim R As CellRange = New CellRange()
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                R = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If R.StyleNew.Equals(StyleT) = False Then
                R.Style = StyleT
            End If

            ' Same subtotal setup as the other variants.
            For I As Integer = .Cols.Fixed To .Cols.Count - 2
                ' The grand total groups on column 0, and the per-letter totals group on column 1.
                .Subtotal(AggregateEnum.Sum, 0, 0, I, "Total {0}")
                For J As Integer = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, J, J, I, "Total {0}")
                Next
            Next

            ' Walks every row below the header, including the rows Subtotal inserted.
            For i As Integer = 1 To .Rows.Count - 1
                If .Rows(i).IsNode Then
                    ' Without the working copy, total rows keep the grid's own captions.
                    If Not MyABCAnalysisSimulation Is Nothing Then

                        ' Captions must match the "Total {0}" format, including the trailing space
                        ' on the grand total.
                        Select .Rows(i).Caption
                            Case "Total "
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                .Item(i, 1) = "Total"
                                ' A to E add back to the cell count, since E was the remainder.
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D + MyABCAnalysisSimulation.SegmentNumber_E).ToString + " Members"
                            Case "Total A"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(i, 1) = "A Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            Case "Total B"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(i, 1) = "B Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            Case "Total C"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(i, 1) = "C Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            Case "Total D"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                                .Item(i, 1) = "D Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                            ' The E total row gets E's formatted percentage and the remainder
                            ' count computed for E.
                            Case "Total E"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageE
                                .Item(i, 1) = "E Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_E).ToString + " Members"
                        End Select
                    End If

                    ' StyleS is the left-aligned style for the label and count columns of each
                    ' total row.
                    Dim StyleS As CellStyle = .Styles.Add("Subtotal1")
                    StyleS.Font = New Font(.Font, FontStyle.Regular)
                    StyleS.BackColor = Color.Honeydew
                    StyleS.ForeColor = SystemColors.ControlText
                    StyleS.TextAlign = TextAlignEnum.LeftCenter
                    StyleS.Border.Color = SystemColors.ControlDark

                    ' Columns 3 and 4 take StyleNUM and columns 1 and 2 take StyleS, while column
                    ' 0 keeps StyleT.
                    For c As Integer = 1 To .Cols.Count - 1
                        Select Case c
                            Case 3, 4
                                .SetCellStyle(i, c, StyleNUM)
                            Case Else
                                .SetCellStyle(i, c, StyleS)
                        End Select
                    Next
                End If

            Next

            ' Sizes the columns again to fit the total-row labels and counts.
            For I As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(I)
            Next

            ' Opens the outline to show the segment totals.
            .Tree.Show(1)

            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Same as PrepareGridABC with segments D, E and F.
    ''' </summary>
    Private Sub PrepareGridABCDEF(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As StaticABCAnalysisSimulation)
        ' PrepareGrid calls this only for the six-segment type. Each exit leaves the cleared grid
        ' untouched.
        If MyABCAnalysisMeasure Is Nothing Then
            Exit Sub
        End If

        If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
            Exit Sub
        End If

        'Style

        If MyABCAnalysisMeasure.StaticABCAnalysisSimulation Is Nothing Then
            Exit Sub
        End If

        ' The styles of the five-segment builder plus StyleF for the sixth segment.
        Dim StyleG As CellStyle
        Dim StyleA As CellStyle
        Dim StyleB As CellStyle
        Dim StyleC As CellStyle
        Dim StyleD As CellStyle
        Dim StyleE As CellStyle
        Dim StyleF As CellStyle

        With Me.GridQueryResults
            ' Painting stays off while the styles and dimensions are set.
            .Redraw = False

            StyleG = .Styles.Add("RowHeaderStyle")
            StyleG.Font = New Font(.Font, FontStyle.Regular)
            StyleG.BackColor = Color.Honeydew
            StyleG.ForeColor = SystemColors.ControlText
            StyleG.TextAlign = TextAlignEnum.CenterCenter
            StyleG.Border.Color = SystemColors.ControlDark

            ' A to E follow the rule used in the other builders: the measure's font and colours if
            ' given, otherwise the regular defaults.
            If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = MyABCAnalysisMeasure.StyleA.Font
                StyleA.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                StyleA.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                StyleA.Border.Color = SystemColors.ControlDark
            Else
                StyleA = .Styles.Add("AStyle")
                StyleA.Font = New Font(.Font, FontStyle.Regular)
                StyleA.BackColor = Color.LightBlue
                StyleA.ForeColor = SystemColors.ControlText
                StyleA.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = MyABCAnalysisMeasure.StyleB.Font
                StyleB.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                StyleB.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                StyleB.Border.Color = SystemColors.ControlDark
            Else
                StyleB = .Styles.Add("BStyle")
                StyleB.Font = New Font(.Font, FontStyle.Regular)
                StyleB.BackColor = Color.Moccasin
                StyleB.ForeColor = SystemColors.ControlText
                StyleB.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = MyABCAnalysisMeasure.StyleC.Font
                StyleC.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                StyleC.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                StyleC.Border.Color = SystemColors.ControlDark
            Else
                StyleC = .Styles.Add("CStyle")
                StyleC.Font = New Font(.Font, FontStyle.Regular)
                StyleC.BackColor = Color.LightGray
                StyleC.ForeColor = SystemColors.ControlText
                StyleC.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleD Is Nothing Then
                StyleD = .Styles.Add("DStyle")
                StyleD.Font = MyABCAnalysisMeasure.StyleD.Font
                StyleD.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
                StyleD.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
                StyleD.Border.Color = SystemColors.ControlDark
            Else
                StyleD = .Styles.Add("DStyle")
                StyleD.Font = New Font(.Font, FontStyle.Regular)
                StyleD.BackColor = Color.LightSteelBlue
                StyleD.ForeColor = SystemColors.ControlText
                StyleD.Border.Color = SystemColors.ControlDark
            End If

            If Not MyABCAnalysisMeasure.StyleE Is Nothing Then
                StyleE = .Styles.Add("EStyle")
                StyleE.Font = MyABCAnalysisMeasure.StyleE.Font
                StyleE.BackColor = MyABCAnalysisMeasure.StyleE.BackColor
                StyleE.ForeColor = MyABCAnalysisMeasure.StyleE.ForeColor
                StyleE.Border.Color = SystemColors.ControlDark
            Else
                StyleE = .Styles.Add("EStyle")
                StyleE.Font = New Font(.Font, FontStyle.Regular)
                StyleE.BackColor = Color.LightYellow
                StyleE.ForeColor = SystemColors.ControlText
                StyleE.Border.Color = SystemColors.ControlDark
            End If

            ' F uses the measure's style when present and otherwise defaults to LightPink on the
            ' regular font.
            If Not MyABCAnalysisMeasure.StyleF Is Nothing Then
                StyleF = .Styles.Add("FStyle")
                StyleF.Font = MyABCAnalysisMeasure.StyleF.Font
                StyleF.BackColor = MyABCAnalysisMeasure.StyleF.BackColor
                StyleF.ForeColor = MyABCAnalysisMeasure.StyleF.ForeColor
                StyleF.Border.Color = SystemColors.ControlDark
            Else
                StyleF = .Styles.Add("FStyle")
                StyleF.Font = New Font(.Font, FontStyle.Regular)
                StyleF.BackColor = Color.LightPink
                StyleF.ForeColor = SystemColors.ControlText
                StyleF.Border.Color = SystemColors.ControlDark
            End If

            ' Same layout as the three-segment grid.
            .Cols.Count = 5
            ' One row per cell plus the header, before the subtotal rows are inserted.
            .Rows.Count = MyABCAnalysisMeasure.StaticABCAnalysisCells.Count + 1

            ' Three fixed columns and one fixed header row, as in the other builders.
            .Cols.Fixed = 3
            .Rows.Fixed = 1

            .Cols(3).Format = "n"

            .Redraw = True
        End With

        With Me.GridQueryResults
            ' Painting stays off while the header and data rows are written.
            .Redraw = False

            ' A failure while writing stops the filling at that row, and the rest of the method
            ' still runs.
            Try
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"

                .SetCellStyle(0, 1, StyleG)
                .SetCellStyle(0, 2, StyleG)
                .SetCellStyle(0, 3, StyleG)
                .SetCellStyle(0, 4, StyleG)

                Dim I As Integer = 0
                Dim C As Integer = 0
                For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisMeasure.StaticABCAnalysisCells
                    C += 1
                    .Item(I + 1, 1) = ""

                    ' A to F each have a case here, covering every segment PrepareGrid assigns for
                    ' this type.
                    Select Case MyCell.ExpectedSegmentType
                        Case ABCSegmentTypeEnum.A
                            .Item(I + 1, 1) = "A"
                            .SetCellStyle(I + 1, 1, StyleA)
                            .SetCellStyle(I + 1, 2, StyleA)
                            .SetCellStyle(I + 1, 3, StyleA)
                            .SetCellStyle(I + 1, 4, StyleA)
                        Case ABCSegmentTypeEnum.B
                            .Item(I + 1, 1) = "B"
                            .SetCellStyle(I + 1, 1, StyleB)
                            .SetCellStyle(I + 1, 2, StyleB)
                            .SetCellStyle(I + 1, 3, StyleB)
                            .SetCellStyle(I + 1, 4, StyleB)
                        Case ABCSegmentTypeEnum.C
                            .Item(I + 1, 1) = "C"
                            .SetCellStyle(I + 1, 1, StyleC)
                            .SetCellStyle(I + 1, 2, StyleC)
                            .SetCellStyle(I + 1, 3, StyleC)
                            .SetCellStyle(I + 1, 4, StyleC)
                        Case ABCSegmentTypeEnum.D
                            .Item(I + 1, 1) = "D"
                            .SetCellStyle(I + 1, 1, StyleD)
                            .SetCellStyle(I + 1, 2, StyleD)
                            .SetCellStyle(I + 1, 3, StyleD)
                            .SetCellStyle(I + 1, 4, StyleD)
                        Case ABCSegmentTypeEnum.E
                            .Item(I + 1, 1) = "E"
                            .SetCellStyle(I + 1, 1, StyleE)
                            .SetCellStyle(I + 1, 2, StyleE)
                            .SetCellStyle(I + 1, 3, StyleE)
                            .SetCellStyle(I + 1, 4, StyleE)
                        ' F rows get the letter "F" and StyleF on columns 1 to 4.
                        Case ABCSegmentTypeEnum.F
                            .Item(I + 1, 1) = "F"
                            .SetCellStyle(I + 1, 1, StyleF)
                            .SetCellStyle(I + 1, 2, StyleF)
                            .SetCellStyle(I + 1, 3, StyleF)
                            .SetCellStyle(I + 1, 4, StyleF)
                    End Select

                    ' Caption, raw value and formatted percentage fill columns 2 to 4, the same as
                    ' in the other builders.
                    .Item(I + 1, 2) = MyCell.Caption
                    .Item(I + 1, 3) = MyCell.Value
                    .Item(I + 1, 4) = MyCell.FormattedPercentage

                    I += 1
                Next

            Catch ex As Exception
            End Try

            ' Sorting stays off and merging is limited to the fixed columns.
            .AllowSorting = False
            .AllowMerging = AllowMergingEnum.FixedOnly

            For I As Integer = 0 To .Cols.Fixed - 1
                .Cols(I).AllowMerging = True
            Next

            ' First sizing, before any subtotal text exists.
            For I As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(I)
            Next
            .Redraw = True
        End With

        With Me.GridQueryResults
            .Redraw = False

            ' The outline sits in column 0, with totals placed above the rows they sum.
            .Tree.Column = 0
            .SubtotalPosition = SubtotalPositionEnum.AboveData

            Dim StyleT As CellStyle = .Styles.Add("Subtotal0")
            StyleT.Font = New Font(.Font, FontStyle.Regular)
            StyleT.BackColor = Color.Honeydew
            StyleT.ForeColor = SystemColors.ControlText
            StyleT.TextAlign = TextAlignEnum.LeftCenter
            StyleT.Border.Color = SystemColors.ControlDark

            Dim StyleNUM As CellStyle = .Styles.Add("NumStyle")
            StyleNUM.Font = New Font(.Font, FontStyle.Regular)
            StyleNUM.BackColor = Color.Honeydew
            StyleNUM.ForeColor = SystemColors.ControlText
            StyleNUM.TextAlign = TextAlignEnum.RightCenter
            StyleNUM.Border.Color = SystemColors.ControlDark

            ' Column 0 and the corner header cell take StyleT.
            .Cols(0).Style = StyleT

            Dim R As CellRange = New CellRange()
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                R = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If R.StyleNew.Equals(StyleT) = False Then
                R.Style = StyleT
            End If

            ' Same subtotal setup as the other variants.
            For I As Integer = .Cols.Fixed To .Cols.Count - 2
                ' The grand total groups on column 0, and the per-letter totals group on column 1.
                .Subtotal(AggregateEnum.Sum, 0, 0, I, "Total {0}")
                For J As Integer = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, J, J, I, "Total {0}")
                Next
            Next

            ' Walks every row below the header, including the rows Subtotal inserted.
            For i As Integer = 1 To .Rows.Count - 1
                If .Rows(i).IsNode Then
                    ' Without the working copy, total rows keep the grid's own captions.
                    If Not MyABCAnalysisSimulation Is Nothing Then

                        ' Captions must match the "Total {0}" format, including the trailing space
                        ' on the grand total.
                        Select .Rows(i).Caption
                            Case "Total "
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                .Item(i, 1) = "Total"
                                ' A to F add back to the cell count, since F was the remainder.
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D + MyABCAnalysisSimulation.SegmentNumber_E + MyABCAnalysisSimulation.SegmentNumber_F).ToString + " Members"
                            Case "Total A"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(i, 1) = "A Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            Case "Total B"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(i, 1) = "B Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            Case "Total C"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(i, 1) = "C Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            Case "Total D"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                                .Item(i, 1) = "D Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                            Case "Total E"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageE
                                .Item(i, 1) = "E Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_E).ToString + " Members"
                            ' The F total row gets F's formatted percentage and the remainder
                            ' count computed for F.
                            Case "Total F"
                                .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageF
                                .Item(i, 1) = "F Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_F).ToString + " Members"
                        End Select
                    End If

                    ' StyleS is the left-aligned style for the label and count columns of each
                    ' total row.
                    Dim StyleS As CellStyle = .Styles.Add("Subtotal1")
                    StyleS.Font = New Font(.Font, FontStyle.Regular)
                    StyleS.BackColor = Color.Honeydew
                    StyleS.ForeColor = SystemColors.ControlText
                    StyleS.TextAlign = TextAlignEnum.LeftCenter
                    StyleS.Border.Color = SystemColors.ControlDark

                    ' Columns 3 and 4 take StyleNUM and columns 1 and 2 take StyleS, while column
                    ' 0 keeps StyleT.
                    For c As Integer = 1 To .Cols.Count - 1
                        Select Case c
                            Case 3, 4
                                .SetCellStyle(i, c, StyleNUM)
                            Case Else
                                .SetCellStyle(i, c, StyleS)
                        End Select
                    Next
                End If

            Next

            ' Sizes the columns again to fit the total-row labels and counts.
            For I As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(I)
            Next

            ' Opens the outline to show the segment totals.
            .Tree.Show(1)

            .Redraw = True
        End With
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Reading returns the stored flag. Writing a new value stores it and lays the control out
    ''' again.
    ''' </summary>
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Layout is recalculated only when the value actually changes.
            If mvarShowHeaders <> Value Then
                mvarShowHeaders = Value
                ' Calls the override in this class, which passes the stored field to the base
                ' class and then places the grid in the recomputed panel rectangle.
                Recalculate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the shadowing field only. Nothing in this class lays the control out
    ''' again when it changes.
    ''' </summary>
    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            ' Only the field is written, so the base class's member of the same name keeps its own
            ' value.
            mvarShowMenu = Value
        End Set
    End Property

    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            ' The value is stored with no layout or grid change.
            mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the header title directly. The constructor sets the localized text first,
    ''' and setting Caption later replaces it.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' The source simulation as last passed in, with the entered percentages. It is Nothing until
    ''' PrepareGrid gets past its checks.
    ''' </summary>
    Public ReadOnly Property AStaticBCAnalysisSimulation() As StaticABCAnalysisSimulation
        Get
            ' It changes only when PrepareGrid gets past its checks, so an early exit keeps the
            ' previous measure's simulation here.
            Return mvarABCAnalysisSimulation
        End Get
    End Property


    ''' <summary>
    ''' Returns the live grid, not a copy. Changes made through it last until the next PrepareGrid
    ''' clears the grid.
    ''' </summary>
    Public ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return GridQueryResults
        End Get
    End Property

    ''' <summary>
    ''' The working copy, holding the member counts and segment sums computed by the last
    ''' PrepareGrid.
    ''' </summary>
    Public ReadOnly Property StaticCurrentABCAnalysisSimulation() As StaticABCAnalysisSimulation
        Get
            ' Nothing until PrepareGrid gets past its checks. After that it is a fresh clone on
            ' every successful call, so a reference taken earlier keeps the older counts and sums.
            Return mvarCurrentABCAnalysisSimulation
        End Get
    End Property
#End Region
End Class
End Namespace
