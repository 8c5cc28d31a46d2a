' Shows a measure's cells in a titled grid, split by position into three to six segments, each
' with its own colour and subtotal row. PrepareGrid is the entry point. It clears the grid and
' clones the measure's simulation settings into a working copy. It then turns each segment's
' percentage into a cell count, tags every cell with its expected segment, and sums the cell
' values per segment. Finally it hands off to one of four grid builders, chosen by the simulation
' type. Each builder writes one styled row per cell, inserts a grand total and per-segment
' subtotal rows, and relabels those rows from the working copy; Recalculate keeps the grid sized
' to the panel area the base control computes.
Imports CP3 = GarroTix.CP3.Expressions
Imports OR3 = GarroTix.Orion
Imports SPM = GarroTix.MiniGraph
Imports SPUB = GarroTix.BIAnalysis.ABC
Imports SPMG = GarroTix.MiniGraph
Imports SCCC = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports SPU = GarroTix.Utility
Imports SPFL = GarroTix.FileLibrary
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Control that hosts the expected-segment grid. It keeps two simulation objects: the one read from
''' the last measure that passed PrepareGrid's guards, and a clone whose segment cell counts and
''' value sums are filled in for display. The grid builders are private and run only through
''' PrepareGrid, so callers rebuild the view by calling PrepareGrid again with a measure.
''' </summary>
Public Class ABCAnalysisTableExpectedSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

#Region "Constantes"
    ''' <summary>
    ''' Column indices of the grid. Column 0 holds no data and serves as the outline tree column for
    ''' subtotals. The builders set Cols.Fixed to FIELD_VALUE, so columns 0 to 2 stay fixed and only
    ''' Value and Percentage scroll. Cols.Count is set to FIELD_PERCENTAGE + 1, which is 5, so
    ''' renumbering these constants changes the fixed and total column counts too.
    ''' </summary>
    Protected Const FIELD_SUBTOTAL As Integer = 0
    ''' <summary>
    ''' Segment letter column. The second subtotal call groups on this column, so the letters
    ''' written here decide which per-segment total rows appear and what captions they get.
    ''' </summary>
    Protected Const FIELD_SEGMENT As Integer = 1
    ''' <summary>
    ''' Caption of each cell. On subtotal rows it is overwritten with a member count such as '30
    ''' Members'.
    ''' </summary>
    Protected Const FIELD_NAME As Integer = 2
    ''' <summary>
    ''' Value column. It is the only column the subtotal loops total, because they run from
    ''' Cols.Fixed (3) to Cols.Count − 2 (3).
    ''' </summary>
    Protected Const FIELD_VALUE As Integer = 3
    ''' <summary>
    ''' Percentage column, filled from each cell's FormattedPercentage text. Subtotal rows get the
    ''' simulation's formatted percentages instead of a computed sum.
    ''' </summary>
    Protected Const FIELD_PERCENTAGE As Integer = 4

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Builds the designer-made parts first, because the title label set on the next lines only
    ''' exists after InitializeComponent. The title starts as a localized resource text, and the
    ''' Caption property can replace it later.
    ''' </summary>
    Public Sub New()
        Call MyBase.New()

        'La llamada requerida por el Diseñador.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.SHTitle.Text = My.Resources.CubePlayerLocalization.Z00039_ABC_EXPECTED
    End Sub

#End Region

#Region "Variables miembro"

    ''' <summary>
    ''' Header flag passed to the base Recalculate. It changes only through ShowHeaders, which
    ''' relays out the control only when the value actually differs.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    ''' <summary>
    ''' The tooltip and menu flags are stored by ShowToolTip and ShowMenu. Setting either one
    ''' triggers no relayout.
    ''' </summary>
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean
    ''' <summary>
    ''' The simulation object read from the measure, kept as the same reference the measure holds.
    ''' Its SegmentNumber values are read as percentages of the cell count, and PrepareGrid never
    ''' writes to it.
    ''' </summary>
    Private mvarABCAnalysisSimulation As ABCAnalysisSimulation
    ''' <summary>
    ''' Working clone of the simulation. PrepareGrid resets it, copies the sums and type back in,
    ''' then fills it with per-segment cell counts and summed values. The grid builders read its
    ''' counts and formatted percentages when labelling subtotal rows.
    ''' </summary>
    Private mvarCurrentABCAnalysisSimulation As ABCAnalysisSimulation
#End Region

#Region "Sobrecarga de métodos"

    ''' <summary>
    ''' Lays out the grid over the panel rectangle. The base call always receives the stored
    ''' mvarShowHeaders, not the MyShowHeaders argument, so callers change header display only
    ''' through ShowHeaders.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        Call MyBase.Recalculate(Me.mvarShowHeaders)

        ' With no grid there is nothing to place, so layout stops after the base call has run.
        If GridQueryResults Is Nothing Then Exit Sub

        Dim MyLocation As Point
        Dim MySize As Size

        ' mvarPanelRect is an inherited field, read only after the base call. The grid is moved
        ' and sized to match it exactly, so the grid fills the area below whatever header the base
        ' control draws.
        MyLocation = New Point(Me.mvarPanelRect.Left, Me.mvarPanelRect.Top)
        MySize = New Size(Me.mvarPanelRect.Width, Me.mvarPanelRect.Height)

        GridQueryResults.Location = MyLocation
        GridQueryResults.Size = MySize

        ' Point and Size are structures, so assigning Nothing only resets these locals to empty
        ' values. The grid keeps the location and size it has already received.
        MyLocation = Nothing
        MySize = Nothing
    End Sub

#End Region

#Region "Propiedades"

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return Me.mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' The relayout is skipped when the value is unchanged, so setting the same value
            ' repeatedly does not reposition the grid.
            If Me.mvarShowHeaders <> Value Then
                Me.mvarShowHeaders = Value
                Call Me.Recalculate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain stored flag. Unlike ShowHeaders, setting it does not call Recalculate.
    ''' </summary>
    Public Overridable Property ShowMenu() As Boolean
        Get
            Return Me.mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowMenu = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain stored flag with no relayout when it changes.
    ''' </summary>
    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return Me.mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the title label text directly, so setting it replaces the localized title
    ''' assigned in the constructor.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return Me.SHTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.SHTitle.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the simulation taken from the measure, not the working copy. It is Nothing until a
    ''' PrepareGrid call gets past its guards, and it keeps the previous value when a later call
    ''' stops at a guard.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
        Get
            Return Me.mvarABCAnalysisSimulation
        End Get
    End Property

    ''' <summary>
    ''' Exposes the inner grid so callers can read or further format the rows and subtotals the
    ''' builders produced.
    ''' </summary>
    Public ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return Me.GridQueryResults
        End Get
    End Property


    ''' <summary>
    ''' Returns the working clone that holds the cell counts and summed values per segment. Each
    ''' PrepareGrid call that passes its guards replaces it with a new clone.
    ''' </summary>
    Public ReadOnly Property CurrentABCAnalysisSimulation() As ABCAnalysisSimulation
        Get
            Return Me.mvarCurrentABCAnalysisSimulation
        End Get
    End Property

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Entry point that rebuilds the whole view for one measure. It always runs the clearing
    ''' helpers first. A measure that fails the guards therefore leaves a cleared grid, and both
    ''' simulation fields keep their previous values. Otherwise it segments the cells by position
    ''' and calls the builder matching the simulation type. A Simulation value outside the four
    ''' handled types builds no rows.
    ''' </summary>
    Friend Sub PrepareGrid(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)
        Dim MyABCAnalysisCell As ABCAnalysisCell
        Dim SimulationValue As Double

        ' Any failure while clearing is swallowed, and the rebuild still proceeds. The EmptyArea
        ' colour is set before the guards, so it applies even when a guard stops the call.
        Try
            SCCC.GridHelperClass.ClearGrid(Me.GridQueryResults)
            SCCC.GridHelperClass.ClearGridStyles(Me.GridQueryResults)
            Me.GridQueryResults.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
            Me.GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue
        Catch ex As Exception

        End Try

        ' Guards: a missing measure, an empty cell collection or a missing simulation each end the
        ' call after clearing. The order matters, because the count check and the simulation check
        ' both dereference the measure.
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub

        ' Keep the measure's own simulation object. Its SegmentNumber values stay as the
        ' percentages the cases below read.
        Me.mvarABCAnalysisSimulation = MyABCAnalysisMeasure.ABCAnalysisSimulation
        ' The working copy is a clone, so the counts written into it below do not overwrite the
        ' percentages kept in the original.
        Me.mvarCurrentABCAnalysisSimulation = Me.mvarABCAnalysisSimulation.Clone
        ' Reset runs before the three copies that follow, so ParentSum, RunningSum and the
        ' Simulation type always come from the original, whatever Reset does to them. The
        ' SegmentValue sums accumulate on top of whatever Reset leaves.
        Me.mvarCurrentABCAnalysisSimulation.Reset()
        Me.mvarCurrentABCAnalysisSimulation.ParentSum = Me.mvarABCAnalysisSimulation.ParentSum
        Me.mvarCurrentABCAnalysisSimulation.RunningSum = Me.mvarABCAnalysisSimulation.RunningSum
        Me.mvarCurrentABCAnalysisSimulation.Simulation = Me.mvarABCAnalysisSimulation.Simulation
        SimulationValue = 0

        With Me.mvarABCAnalysisSimulation
            ' Each case converts the original's percentages into counts for every segment except
            ' the last, and raises any count of zero to 1. It gives the last segment the remaining
            ' cells, tags cells in enumeration order, and then calls the builder with the matching
            ' number of segments.
            Select Case .Simulation
                Case SPUB.SimulationType.SimulationA
                    ' Count = percentage × 0.01 × cell count. With 200 cells and A set to 15, A
                    ' gets 15 × 0.01 × 200 = 30 cells. The result is stored in the working copy's
                    ' SegmentNumber_A, whose type decides any rounding.
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = .SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = .SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    ' A segment that would get zero cells is raised to one, so A and B each claim
                    ' at least one position even when their percentage of the cell count is tiny.
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                    ' C takes whatever is left: 200 cells with A = 30 and B = 50 leaves C = 120.
                    ' With a single cell, A and B are forced to 1 each and C = 1 − 2 = −1. The
                    ' only cell then lands in A, and the Case Else branch receives none.
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                    ' A failure while tagging is swallowed. Cells after the failing one keep their
                    ' previous ExpectedSegmentType, the sums stop short, and the grid is still
                    ' built from whatever was tagged.
                    Try
                        Dim i As Integer = 0
                        ' Segment membership is purely positional. The first SegmentNumber_A cells
                        ' in the collection's enumeration order are A, the next SegmentNumber_B
                        ' are B, and the rest are C. Cell values never move a cell between
                        ' segments; they are only added to sums.
                        For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                            ' Select Case True takes the first case whose condition holds, testing
                            ' the half-open ranges [0, A), [A, A+B) and everything after. With A =
                            ' 30 and B = 50, indices 0–29 are A, 30–79 are B and 80 onward are C.
                            Select Case True
                                Case i < Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentA
                                    ' Each cell's value is added to its segment's running total in
                                    ' the working copy. The builders display per-segment totals
                                    ' computed by the grid itself, not these sums.
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyABCAnalysisCell.Value
                                ' The lower bound repeats what the first case already excluded.
                                ' The upper bound A + B closes B's range.
                                Case i >= Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentB
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyABCAnalysisCell.Value
                                Case Else
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentC
                                    ' Everything past A + B lands in C, including indices beyond
                                    ' the cell count if the counts overshoot.
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyABCAnalysisCell.Value
                            End Select
                            i += 1
                        Next
                    Catch ex As Exception

                    End Try
                    ' Three-segment layout. PrepareGridABC reads the ExpectedSegmentType values
                    ' set just above and the counts stored in the working copy.
                    Me.PrepareGridABC(MyABCAnalysisMeasure, Me.mvarCurrentABCAnalysisSimulation)
                ' Four segments: A, B and C are sized from percentages, and D takes the remainder.
                Case SPUB.SimulationType.SimulationAB
                    ' Example with 50 cells and percentages 10, 20 and 30: A = 5, B = 10 and C =
                    ' 15 cells.
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = .SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = .SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = .SegmentNumber_C * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    ' Each of the three sized segments is raised to one cell when its computed
                    ' count is zero.
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1
                    ' D receives every cell not claimed by A, B and C: 50 − (5 + 10 + 15) = 20 in
                    ' the example above.
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C)

                    Try
                        Dim i As Integer = 0
                        ' Same positional tagging as the three-segment case, now with cumulative
                        ' bounds A, A+B and A+B+C. In the example, indices 0–4 are A, 5–14 are B,
                        ' 15–29 are C and 30–49 are D.
                        For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                            Select Case True
                                Case i < Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentA
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyABCAnalysisCell.Value
                                Case i >= Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentB
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyABCAnalysisCell.Value
                                ' C's range starts where A and B together end, and stops before A
                                ' + B + C.
                                Case i >= (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B) And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentC
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyABCAnalysisCell.Value
                                Case Else
                                    ' Indices at or beyond A + B + C become D, the remainder
                                    ' segment of this mode.
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentD
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_D += MyABCAnalysisCell.Value

                            End Select
                            i += 1
                        Next
                    Catch ex As Exception

                    End Try

                    ' Builds the four-segment grid, which adds D rows and a 'Total D' subtotal
                    ' row.
                    Me.PrepareGridABCD(MyABCAnalysisMeasure, Me.mvarCurrentABCAnalysisSimulation)
                ' Five segments: A to D are sized from percentages, and E takes the remainder.
                Case SPUB.SimulationType.SimulationABC
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = .SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = .SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = .SegmentNumber_C * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count

                    ' D is sized the same way as the others; with 40 cells and D set to 25 it gets
                    ' 10 cells.
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D = .SegmentNumber_D * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1

                    ' D gets the same one-cell minimum as A to C.
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 1
                    ' E takes the cells left after A to D. With 40 cells and A, B, C at 10, 20 and
                    ' 20 percent, the counts are 4, 8, 8 and 10, so E gets 40 − 30 = 10.
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_E = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D)

                    Try
                        Dim i As Integer = 0
                        For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                            Select Case True
                                Case i < Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentA
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyABCAnalysisCell.Value
                                Case i >= Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentB
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyABCAnalysisCell.Value
                                ' C spans from A + B up to A + B + C; in the example above that is
                                ' indices 12 to 19.
                                Case i >= (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B) And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentC
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyABCAnalysisCell.Value
                                ' D covers indices from A + B + C up to A + B + C + D. In the
                                ' example that is 20 to 29, and E gets 30 to 39.
                                Case i >= (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C) And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentD
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_D += MyABCAnalysisCell.Value
                                Case Else
                                    ' The fallthrough collects the remaining positions as E.
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentE
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_E += MyABCAnalysisCell.Value
                            End Select
                            i += 1
                        Next
                    Catch ex As Exception

                    End Try
                    ' Builds the five-segment grid, which adds E rows and a 'Total E' subtotal
                    ' row.
                    Me.PrepareGridABCDE(MyABCAnalysisMeasure, Me.mvarCurrentABCAnalysisSimulation)
                ' Six segments: A to E are sized from percentages, and F takes the remainder.
                Case SPUB.SimulationType.SimulationABCD
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = .SegmentNumber_A * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = .SegmentNumber_B * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = .SegmentNumber_C * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D = .SegmentNumber_D * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_E = .SegmentNumber_E * 0.01 * MyABCAnalysisMeasure.ABCAnalysisCells.Count
                    ' All five sized segments receive the one-cell minimum before the remainder is
                    ' taken.
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 1
                    If Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_E = 0 Then Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_E = 1
                    ' F takes what A to E leave. With 100 cells and percentages 10, 10, 20, 20 and
                    ' 20, A to E get 10, 10, 20, 20 and 20 cells, and F gets 100 − 80 = 20.
                    Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_F = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_E)

                    Try
                        Dim i As Integer = 0
                        For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                            Select Case True
                                Case i < Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentA
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_A += MyABCAnalysisCell.Value
                                Case i >= Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentB
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_B += MyABCAnalysisCell.Value
                                Case i >= (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B) And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentC
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_C += MyABCAnalysisCell.Value
                                ' D runs from A + B + C to A + B + C + D: indices 40 to 59 in the
                                ' example above.
                                Case i >= (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C) And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentD
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_D += MyABCAnalysisCell.Value
                                ' E's range ends at the sum of A to E, which is 80 in the example.
                                ' Any index at or beyond it falls through to F.
                                Case i >= (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D) And i < (Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_A + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_B + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_C + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_D + Me.mvarCurrentABCAnalysisSimulation.SegmentNumber_E)
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentE
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_E += MyABCAnalysisCell.Value
                                ' Case Else collects every remaining index, so the last segment
                                ' absorbs any cells the percentage counts leave unclaimed.
                                Case Else
                                    MyABCAnalysisCell.ExpectedSegmentType = SPUB.ABCSegmentTypeEnum.SegmentF
                                    Me.mvarCurrentABCAnalysisSimulation.SegmentValue_F += MyABCAnalysisCell.Value
                            End Select
                            i += 1
                        Next
                    Catch ex As Exception

                    End Try

                    ' Builds the six-segment grid, which adds F rows and a 'Total F' subtotal row.
                    Me.PrepareGridABCDEF(MyABCAnalysisMeasure, Me.mvarCurrentABCAnalysisSimulation)

            End Select
        End With


    End Sub
    ''' <summary>
    ''' Draws the three-segment table for cells already tagged by PrepareGrid, and repeats
    ''' PrepareGrid's guards so it ends quietly on bad input. It works in three passes on the same
    ''' grid: styles and sizing, then one data row per cell, then outline subtotals whose labels are
    ''' rewritten from MyABCAnalysisSimulation. The other three builders follow the same steps with
    ''' more segments.
    ''' </summary>
    Private Sub PrepareGridABC(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)
        Dim MyABCAnalysisCell As ABCAnalysisCell
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub
        ' Redraw is turned off while styles and dimensions change, and turned back on once the
        ' Value column format is set.
        GridQueryResults.Redraw = False

        Dim ARowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

        ' Header style for row 0: centred text on the same background the subtotal rows use.
        ARowHeaderStyle = Me.GridQueryResults.Styles.Add("RowHeaderStyle")
        ARowHeaderStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
        ARowHeaderStyle.BackColor = Color.Honeydew
        ARowHeaderStyle.ForeColor = SystemColors.ControlText
        ARowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        ARowHeaderStyle.Border.Color = SystemColors.ControlDark

        Dim AStyle As C1.Win.C1FlexGrid.CellStyle
        ' Segment A rows use the measure's StyleA font and colours when it provides one. Otherwise
        ' they get a regular-weight copy of the grid font on a fixed light background. Either way
        ' the border uses the same system colour as every other style here.
        If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = MyABCAnalysisMeasure.StyleA.Font
            AStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
            AStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
            AStyle.Border.Color = SystemColors.ControlDark
        Else
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            AStyle.BackColor = Color.LightBlue
            AStyle.ForeColor = SystemColors.ControlText
            AStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim BStyle As C1.Win.C1FlexGrid.CellStyle
        ' B, and C below, follow the same rule as A: the measure's style when it is set, a fixed
        ' fallback colour when it is not.
        If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = MyABCAnalysisMeasure.StyleB.Font
            BStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
            BStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
            BStyle.Border.Color = SystemColors.ControlDark
        Else
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            BStyle.BackColor = Color.Moccasin
            BStyle.ForeColor = SystemColors.ControlText
            BStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim CStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = MyABCAnalysisMeasure.StyleC.Font
            CStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
            CStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
            CStyle.Border.Color = SystemColors.ControlDark
        Else
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            CStyle.BackColor = Color.LightGray
            CStyle.ForeColor = SystemColors.ControlText
            CStyle.Border.Color = SystemColors.ControlDark
        End If


        ' Five columns (FIELD_PERCENTAGE + 1) and one row per cell plus the header row. The
        ' Subtotal calls insert further rows later, so the row count grows after this point.
        Me.GridQueryResults.Cols.Count = FIELD_PERCENTAGE + 1
        Me.GridQueryResults.Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

        ' Three fixed columns (0 to 2) keep the tree, segment letter and name visible. The custom
        ' merge set up later applies to these fixed columns.
        Me.GridQueryResults.Cols.Fixed = FIELD_VALUE
        Me.GridQueryResults.Rows.Fixed = 1

        ' Standard .NET numeric format for the Value column, so the summed values on subtotal rows
        ' display with the same format.
        CType(Me.GridQueryResults.Cols(FIELD_VALUE), C1.Win.C1FlexGrid.Column).Format = "n"
        Me.GridQueryResults.Redraw = True

        Dim MyTmpGrid As C1.Win.C1FlexGrid.C1FlexGrid
        ' MyTmpGrid is only a second reference to the same grid, so every write through it changes
        ' GridQueryResults.
        MyTmpGrid = Me.GridQueryResults

        MyTmpGrid.Redraw = False

        Dim RowIndex As Integer
        Dim CellCount As Integer

        ' Any exception while writing the header or the rows is swallowed. Rows after the failure
        ' stay empty, and the subtotal pass still runs over them.
        Try
            ' Header captions go in columns 1 to 4. Column 0's header is left empty and styled
            ' later with the subtotal style.
            MyTmpGrid(0, FIELD_SEGMENT) = "Segment"
            MyTmpGrid(0, FIELD_NAME) = "Display Name"
            MyTmpGrid(0, FIELD_VALUE) = "Value"
            MyTmpGrid(0, FIELD_PERCENTAGE) = "Percentage"
            MyTmpGrid.SetCellStyle(0, FIELD_SEGMENT, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_NAME, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_VALUE, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_PERCENTAGE, ARowHeaderStyle)

            RowIndex = 0
            CellCount = 0

            ' The row for the n-th cell is row n, because row 0 is the header. RowIndex counts
            ' from 0, and every write uses RowIndex + 1.
            For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                CellCount += 1
                ' Segment text starts empty, so a cell whose ExpectedSegmentType is not A, B or C
                ' shows a blank segment and keeps the default style.
                MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = ""
                ' Only A, B and C are handled in this builder. All four data columns of the row
                ' get the segment's style, so the whole row is coloured by segment.
                Select Case MyABCAnalysisCell.ExpectedSegmentType
                    Case SPUB.ABCSegmentTypeEnum.SegmentA
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "A"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, AStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentB
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "B"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, BStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentC
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "C"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, CStyle)
                End Select


                MyTmpGrid.Item(RowIndex + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                ' The raw value is stored so the numeric format and the Sum subtotal work on
                ' numbers. The percentage is stored as the cell's already formatted text.
                MyTmpGrid.Item(RowIndex + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                MyTmpGrid.Item(RowIndex + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage
                RowIndex += 1
            Next

        Catch ex As Exception

        End Try

        ' Sorting stays off. Reordering rows would break the adjacency of equal segment letters
        ' that the positional tagging produces and that the subtotal grouping relies on.
        MyTmpGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

        ' With custom merging, only columns that opt in can merge. The loop below opts in each
        ' fixed column, so runs of equal values there, such as a block of A letters, can display
        ' as one cell.
        MyTmpGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        For RowIndex = 0 To MyTmpGrid.Cols.Fixed - 1
            CType(MyTmpGrid.Cols(RowIndex), C1.Win.C1FlexGrid.Column).AllowMerging = True
        Next

        'Tamaño Automático De las columnas
        For RowIndex = 0 To MyTmpGrid.Cols.Count - 1
            ' Sizes every column to its content before the subtotals are added. The columns are
            ' sized again at the end, once the subtotal labels exist.
            MyTmpGrid.AutoSizeCol(RowIndex)
        Next

        MyTmpGrid.Redraw = True
        ' Drops only the local alias. The subtotal pass below works on Me.GridQueryResults
        ' directly.
        MyTmpGrid = Nothing



        'Colocar subtotales

        With Me.GridQueryResults
            ' Subtotal pass. Column 0 carries the outline tree, and each subtotal row is placed
            ' above the rows it summarises.
            .Redraw = False

            .Tree.Column = 0
            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData

            Dim ASubtotal0 As C1.Win.C1FlexGrid.CellStyle
            ' Style for column 0 and its header cell: left-aligned text on the subtotal
            ' background.
            ASubtotal0 = .Styles.Add("Subtotal0")
            ASubtotal0.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ASubtotal0.BackColor = Color.Honeydew
            ASubtotal0.ForeColor = SystemColors.ControlText
            ASubtotal0.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            ASubtotal0.Border.Color = SystemColors.ControlDark


            ' Right-aligned style for the Value and Percentage cells of subtotal rows.
            Dim ANumStyle As C1.Win.C1FlexGrid.CellStyle
            ANumStyle = .Styles.Add("NumStyle")
            ANumStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ANumStyle.BackColor = Color.Honeydew
            ANumStyle.ForeColor = SystemColors.ControlText
            ANumStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            ANumStyle.Border.Color = SystemColors.ControlDark

            ' Column 0 takes the subtotal style as its column style, so its data cells and tree
            ' lines share the subtotal background.
            CType(.Cols(FIELD_SUBTOTAL), C1.Win.C1FlexGrid.Column).Style = ASubtotal0

            Dim ColIndex As Integer

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange = New C1.Win.C1FlexGrid.CellRange

            ' Both fixed counts are positive here (1 row and 3 columns), so the range becomes
            ' column 0 of the header row. The style is applied only when the range's style does
            ' not already equal it.
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                MyCellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not MyCellRange.StyleNew.Equals(ASubtotal0) Then
                MyCellRange.Style = ASubtotal0
            End If

            ' With Cols.Fixed = 3 and Cols.Count = 5 this loop runs once, for the Value column
            ' only, so the Percentage column is never summed.
            For ColIndex = .Cols.Fixed To .Cols.Count - 2
                ' Level-0 subtotal grouped on column 0. Every data row leaves column 0 empty, so
                ' all rows form one group. The single total row gets the caption 'Total ' with an
                ' empty group text, which is the case the labelling switch below expects.
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, ColIndex, "Total {0}")

                ' Runs only for I = 1, since the range is 1 to Cols.Fixed − 2. That call adds a
                ' level-1 subtotal grouped on the segment letter column: one row per run of equal
                ' letters, captioned 'Total A', 'Total B' and so on.
                For I As Integer = 1 To .Cols.Fixed - 2

                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, I, I, ColIndex, "Total {0}")
                Next
            Next

            'Formatear subtotales
            For RowIndex = 1 To .Rows.Count - 1
                ' The upper bound is read once at loop start, after the subtotal rows were
                ' inserted, so the loop visits every data and subtotal row. IsNode picks out the
                ' subtotal rows.
                If CType(.Rows(RowIndex), C1.Win.C1FlexGrid.Row).IsNode Then


                    ' The label rewrite matches the row captions produced by the two Subtotal
                    ' calls. The Value cell keeps its computed sum, and the segment, name and
                    ' percentage cells are replaced.
                    If Not MyABCAnalysisSimulation Is Nothing Then
                        Select Case .Rows(RowIndex).Caption
                            ' Grand total row: the percentage comes from the simulation's overall
                            ' formatted value, and the member count is A + B + C from the working
                            ' copy.
                            Case "Total "
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                .Item(RowIndex, FIELD_SEGMENT) = "Total"
                                ' With counts 30, 50 and 120, the name cell reads '200 Members'.
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            ' Each per-segment row shows that segment's formatted percentage and
                            ' its cell count. A caption outside these four cases keeps the text
                            ' Subtotal gave it.
                            Case "Total A"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(RowIndex, FIELD_SEGMENT) = "A Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            Case "Total B"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(RowIndex, FIELD_SEGMENT) = "B Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            Case "Total C"

                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(RowIndex, FIELD_SEGMENT) = "C Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                        End Select
                    End If

                    ' Subtotal1 is set up inside the loop, once per subtotal row, with the same
                    ' settings each time. It left-aligns the text columns of the row.
                    Dim ASubtotal1 As C1.Win.C1FlexGrid.CellStyle
                    ASubtotal1 = .Styles.Add("Subtotal1")
                    ASubtotal1.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
                    ASubtotal1.BackColor = Color.Honeydew
                    ASubtotal1.ForeColor = SystemColors.ControlText
                    ASubtotal1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    ASubtotal1.Border.Color = SystemColors.ControlDark
                    ' Column 0 is skipped here and keeps its column style. Value and Percentage
                    ' get the right-aligned style; the segment and name columns get the
                    ' left-aligned one.
                    For ColIndex = 1 To .Cols.Count - 1
                        Select Case ColIndex
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(RowIndex, ColIndex, ANumStyle)
                            Case Else
                                .SetCellStyle(RowIndex, ColIndex, ASubtotal1)
                        End Select
                    Next

                End If
            Next

            'Tamaño Automático De las columnas
            For ColIndex = 0 To .Cols.Count - 1
                ' Final sizing, so the new 'A Segment' and '30 Members' labels fit their columns.
                .AutoSizeCol(ColIndex)
            Next
            ' Tree.Show(1) sets the outline to level 1, the level of the per-segment subtotals,
            ' before drawing resumes.
            .Tree.Show(1)
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Four-segment version of PrepareGridABC with the same guards, columns and passes. It adds a D
    ''' style, D rows and a 'Total D' label, and its grand total counts A + B + C + D.
    ''' </summary>
    Private Sub PrepareGridABCD(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)
        Dim MyABCAnalysisCell As ABCAnalysisCell
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub
        GridQueryResults.Redraw = False

        Dim ARowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

        ARowHeaderStyle = Me.GridQueryResults.Styles.Add("RowHeaderStyle")
        ARowHeaderStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
        ARowHeaderStyle.BackColor = Color.Honeydew
        ARowHeaderStyle.ForeColor = SystemColors.ControlText
        ARowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        ARowHeaderStyle.Border.Color = SystemColors.ControlDark

        Dim AStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = MyABCAnalysisMeasure.StyleA.Font
            AStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
            AStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
            AStyle.Border.Color = SystemColors.ControlDark
        Else
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            AStyle.BackColor = Color.LightBlue
            AStyle.ForeColor = SystemColors.ControlText
            AStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim BStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = MyABCAnalysisMeasure.StyleB.Font
            BStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
            BStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
            BStyle.Border.Color = SystemColors.ControlDark
        Else
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            BStyle.BackColor = Color.Moccasin
            BStyle.ForeColor = SystemColors.ControlText
            BStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim CStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = MyABCAnalysisMeasure.StyleC.Font
            CStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
            CStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
            CStyle.Border.Color = SystemColors.ControlDark
        Else
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            CStyle.BackColor = Color.LightGray
            CStyle.ForeColor = SystemColors.ControlText
            CStyle.Border.Color = SystemColors.ControlDark
        End If

        ' D follows the same rule as A to C, and its fallback background differs from theirs.
        Dim DStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleD Is Nothing Then
            DStyle = Me.GridQueryResults.Styles.Add("DStyle")
            DStyle.Font = MyABCAnalysisMeasure.StyleD.Font
            DStyle.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
            DStyle.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
            DStyle.Border.Color = SystemColors.ControlDark
        Else
            DStyle = Me.GridQueryResults.Styles.Add("DStyle")
            DStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            DStyle.BackColor = Color.LightSteelBlue
            DStyle.ForeColor = SystemColors.ControlText
            DStyle.Border.Color = SystemColors.ControlDark
        End If


        Me.GridQueryResults.Cols.Count = FIELD_PERCENTAGE + 1
        ' One row per cell plus the header; the subtotal calls add the total rows later.
        Me.GridQueryResults.Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

        Me.GridQueryResults.Cols.Fixed = FIELD_VALUE
        Me.GridQueryResults.Rows.Fixed = 1

        CType(Me.GridQueryResults.Cols(FIELD_VALUE), C1.Win.C1FlexGrid.Column).Format = "n"
        Me.GridQueryResults.Redraw = True

        Dim MyTmpGrid As C1.Win.C1FlexGrid.C1FlexGrid
        MyTmpGrid = Me.GridQueryResults

        MyTmpGrid.Redraw = False

        Dim RowIndex As Integer
        Dim CellCount As Integer

        Try
            MyTmpGrid(0, FIELD_SEGMENT) = "Segment"
            MyTmpGrid(0, FIELD_NAME) = "Display Name"
            MyTmpGrid(0, FIELD_VALUE) = "Value"
            MyTmpGrid(0, FIELD_PERCENTAGE) = "Percentage"
            MyTmpGrid.SetCellStyle(0, FIELD_SEGMENT, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_NAME, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_VALUE, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_PERCENTAGE, ARowHeaderStyle)

            RowIndex = 0
            CellCount = 0

            For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                CellCount += 1
                MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = ""
                Select Case MyABCAnalysisCell.ExpectedSegmentType
                    Case SPUB.ABCSegmentTypeEnum.SegmentA
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "A"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, AStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentB
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "B"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, BStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentC
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "C"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, CStyle)
                    ' D rows get the D style across all four data columns. Any other segment value
                    ' leaves the segment column blank.
                    Case SPUB.ABCSegmentTypeEnum.SegmentD
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "D"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, DStyle)
                End Select


                MyTmpGrid.Item(RowIndex + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                MyTmpGrid.Item(RowIndex + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                MyTmpGrid.Item(RowIndex + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage
                RowIndex += 1
            Next

        Catch ex As Exception

        End Try

        MyTmpGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

        MyTmpGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        For RowIndex = 0 To MyTmpGrid.Cols.Fixed - 1
            CType(MyTmpGrid.Cols(RowIndex), C1.Win.C1FlexGrid.Column).AllowMerging = True
        Next

        'Tamaño Automático De las columnas
        For RowIndex = 0 To MyTmpGrid.Cols.Count - 1
            MyTmpGrid.AutoSizeCol(RowIndex)
        Next

        MyTmpGrid.Redraw = True
        MyTmpGrid = Nothing



        'Colocar subtotales

        With Me.GridQueryResults
            .Redraw = False

            .Tree.Column = 0
            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData

            Dim ASubtotal0 As C1.Win.C1FlexGrid.CellStyle
            ASubtotal0 = .Styles.Add("Subtotal0")
            ASubtotal0.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ASubtotal0.BackColor = Color.Honeydew
            ASubtotal0.ForeColor = SystemColors.ControlText
            ASubtotal0.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            ASubtotal0.Border.Color = SystemColors.ControlDark


            Dim ANumStyle As C1.Win.C1FlexGrid.CellStyle
            ANumStyle = .Styles.Add("NumStyle")
            ANumStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ANumStyle.BackColor = Color.Honeydew
            ANumStyle.ForeColor = SystemColors.ControlText
            ANumStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            ANumStyle.Border.Color = SystemColors.ControlDark

            CType(.Cols(FIELD_SUBTOTAL), C1.Win.C1FlexGrid.Column).Style = ASubtotal0

            Dim ColIndex As Integer

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange = New C1.Win.C1FlexGrid.CellRange

            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                MyCellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not MyCellRange.StyleNew.Equals(ASubtotal0) Then
                MyCellRange.Style = ASubtotal0
            End If

            ' Same two subtotal levels as the three-segment builder, both over Value only: one
            ' grand total on the empty column 0 and one total per segment letter.
            For ColIndex = .Cols.Fixed To .Cols.Count - 2
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, ColIndex, "Total {0}")

                For I As Integer = 1 To .Cols.Fixed - 2

                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, I, I, ColIndex, "Total {0}")
                Next
            Next

            'Formatear subtotales
            For RowIndex = 1 To .Rows.Count - 1
                If CType(.Rows(RowIndex), C1.Win.C1FlexGrid.Row).IsNode Then


                    If Not MyABCAnalysisSimulation Is Nothing Then
                        ' Captions handled here: 'Total ' and 'Total A' through 'Total D'.
                        Select Case .Rows(RowIndex).Caption
                            Case "Total "
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                .Item(RowIndex, FIELD_SEGMENT) = "Total"
                                ' With 50 cells split 5, 10, 15 and 20, the grand total reads '50
                                ' Members'.
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                            Case "Total A"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(RowIndex, FIELD_SEGMENT) = "A Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            Case "Total B"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(RowIndex, FIELD_SEGMENT) = "B Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            Case "Total C"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(RowIndex, FIELD_SEGMENT) = "C Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            ' The D row label uses the working copy's remainder count and
                            ' FormatedPercentageD.
                            Case "Total D"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                                .Item(RowIndex, FIELD_SEGMENT) = "D Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                        End Select
                    End If

                    Dim ASubtotal1 As C1.Win.C1FlexGrid.CellStyle
                    ASubtotal1 = .Styles.Add("Subtotal1")
                    ASubtotal1.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
                    ASubtotal1.BackColor = Color.Honeydew
                    ASubtotal1.ForeColor = SystemColors.ControlText
                    ASubtotal1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    ASubtotal1.Border.Color = SystemColors.ControlDark
                    For ColIndex = 1 To .Cols.Count - 1
                        Select Case ColIndex
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(RowIndex, ColIndex, ANumStyle)
                            Case Else
                                .SetCellStyle(RowIndex, ColIndex, ASubtotal1)
                        End Select
                    Next

                End If
            Next

            'Tamaño Automático De las columnas
            For ColIndex = 0 To .Cols.Count - 1
                .AutoSizeCol(ColIndex)
            Next
            ' Shows the outline at the per-segment level and resumes drawing.
            .Tree.Show(1)
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Five-segment builder. It extends the four-segment one with E handling and counts A through E
    ''' in the grand total.
    ''' </summary>
    Private Sub PrepareGridABCDE(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)
        Dim MyABCAnalysisCell As ABCAnalysisCell
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub
        GridQueryResults.Redraw = False

        Dim ARowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

        ARowHeaderStyle = Me.GridQueryResults.Styles.Add("RowHeaderStyle")
        ARowHeaderStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
        ARowHeaderStyle.BackColor = Color.Honeydew
        ARowHeaderStyle.ForeColor = SystemColors.ControlText
        ARowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        ARowHeaderStyle.Border.Color = SystemColors.ControlDark

        Dim AStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = MyABCAnalysisMeasure.StyleA.Font
            AStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
            AStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
            AStyle.Border.Color = SystemColors.ControlDark
        Else
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            AStyle.BackColor = Color.LightBlue
            AStyle.ForeColor = SystemColors.ControlText
            AStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim BStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = MyABCAnalysisMeasure.StyleB.Font
            BStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
            BStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
            BStyle.Border.Color = SystemColors.ControlDark
        Else
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            BStyle.BackColor = Color.Moccasin
            BStyle.ForeColor = SystemColors.ControlText
            BStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim CStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = MyABCAnalysisMeasure.StyleC.Font
            CStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
            CStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
            CStyle.Border.Color = SystemColors.ControlDark
        Else
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            CStyle.BackColor = Color.LightGray
            CStyle.ForeColor = SystemColors.ControlText
            CStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim DStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleD Is Nothing Then
            DStyle = Me.GridQueryResults.Styles.Add("DStyle")
            DStyle.Font = MyABCAnalysisMeasure.StyleD.Font
            DStyle.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
            DStyle.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
            DStyle.Border.Color = SystemColors.ControlDark
        Else
            DStyle = Me.GridQueryResults.Styles.Add("DStyle")
            DStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            DStyle.BackColor = Color.LightSteelBlue
            DStyle.ForeColor = SystemColors.ControlText
            DStyle.Border.Color = SystemColors.ControlDark
        End If


        ' E style: the measure's StyleE when it is set, a fixed fallback otherwise.
        Dim EStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleE Is Nothing Then
            EStyle = Me.GridQueryResults.Styles.Add("EStyle")
            EStyle.Font = MyABCAnalysisMeasure.StyleE.Font
            EStyle.BackColor = MyABCAnalysisMeasure.StyleE.BackColor
            EStyle.ForeColor = MyABCAnalysisMeasure.StyleE.ForeColor
            EStyle.Border.Color = SystemColors.ControlDark
        Else
            EStyle = Me.GridQueryResults.Styles.Add("EStyle")
            EStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            EStyle.BackColor = Color.LightYellow
            EStyle.ForeColor = SystemColors.ControlText
            EStyle.Border.Color = SystemColors.ControlDark
        End If


        Me.GridQueryResults.Cols.Count = FIELD_PERCENTAGE + 1
        Me.GridQueryResults.Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

        Me.GridQueryResults.Cols.Fixed = FIELD_VALUE
        Me.GridQueryResults.Rows.Fixed = 1

        CType(Me.GridQueryResults.Cols(FIELD_VALUE), C1.Win.C1FlexGrid.Column).Format = "n"
        Me.GridQueryResults.Redraw = True

        Dim MyTmpGrid As C1.Win.C1FlexGrid.C1FlexGrid
        MyTmpGrid = Me.GridQueryResults

        MyTmpGrid.Redraw = False

        Dim RowIndex As Integer
        Dim CellCount As Integer

        Try
            MyTmpGrid(0, FIELD_SEGMENT) = "Segment"
            MyTmpGrid(0, FIELD_NAME) = "Display Name"
            MyTmpGrid(0, FIELD_VALUE) = "Value"
            MyTmpGrid(0, FIELD_PERCENTAGE) = "Percentage"
            MyTmpGrid.SetCellStyle(0, FIELD_SEGMENT, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_NAME, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_VALUE, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_PERCENTAGE, ARowHeaderStyle)

            RowIndex = 0
            CellCount = 0

            For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                CellCount += 1
                MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = ""
                Select Case MyABCAnalysisCell.ExpectedSegmentType
                    Case SPUB.ABCSegmentTypeEnum.SegmentA
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "A"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, AStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentB
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "B"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, BStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentC
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "C"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, CStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentD
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "D"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, DStyle)
                    ' E rows are the cells PrepareGrid placed after A to D in enumeration order.
                    Case SPUB.ABCSegmentTypeEnum.SegmentE
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "E"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, EStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, EStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, EStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, EStyle)
                End Select


                MyTmpGrid.Item(RowIndex + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                MyTmpGrid.Item(RowIndex + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                MyTmpGrid.Item(RowIndex + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage
                RowIndex += 1
            Next

        Catch ex As Exception

        End Try

        MyTmpGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

        MyTmpGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        For RowIndex = 0 To MyTmpGrid.Cols.Fixed - 1
            CType(MyTmpGrid.Cols(RowIndex), C1.Win.C1FlexGrid.Column).AllowMerging = True
        Next

        'Tamaño Automático De las columnas
        For RowIndex = 0 To MyTmpGrid.Cols.Count - 1
            MyTmpGrid.AutoSizeCol(RowIndex)
        Next

        MyTmpGrid.Redraw = True
        MyTmpGrid = Nothing



        'Colocar subtotales

        With Me.GridQueryResults
            .Redraw = False

            .Tree.Column = 0
            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData

            Dim ASubtotal0 As C1.Win.C1FlexGrid.CellStyle
            ASubtotal0 = .Styles.Add("Subtotal0")
            ASubtotal0.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ASubtotal0.BackColor = Color.Honeydew
            ASubtotal0.ForeColor = SystemColors.ControlText
            ASubtotal0.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            ASubtotal0.Border.Color = SystemColors.ControlDark


            Dim ANumStyle As C1.Win.C1FlexGrid.CellStyle
            ANumStyle = .Styles.Add("NumStyle")
            ANumStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ANumStyle.BackColor = Color.Honeydew
            ANumStyle.ForeColor = SystemColors.ControlText
            ANumStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            ANumStyle.Border.Color = SystemColors.ControlDark

            CType(.Cols(FIELD_SUBTOTAL), C1.Win.C1FlexGrid.Column).Style = ASubtotal0

            Dim ColIndex As Integer

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange = New C1.Win.C1FlexGrid.CellRange

            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                MyCellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not MyCellRange.StyleNew.Equals(ASubtotal0) Then
                MyCellRange.Style = ASubtotal0
            End If

            ' Totals the Value column only, at the grand-total and per-segment levels.
            For ColIndex = .Cols.Fixed To .Cols.Count - 2
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, ColIndex, "Total {0}")

                For I As Integer = 1 To .Cols.Fixed - 2

                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, I, I, ColIndex, "Total {0}")
                Next
            Next

            'Formatear subtotales
            For RowIndex = 1 To .Rows.Count - 1
                If CType(.Rows(RowIndex), C1.Win.C1FlexGrid.Row).IsNode Then


                    If Not MyABCAnalysisSimulation Is Nothing Then
                        Select Case .Rows(RowIndex).Caption
                            Case "Total "
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                .Item(RowIndex, FIELD_SEGMENT) = "Total"
                                ' With 40 cells split 4, 8, 8, 10 and 10, the name cell reads '40
                                ' Members'.
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D + MyABCAnalysisSimulation.SegmentNumber_E).ToString + " Members"
                            Case "Total A"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(RowIndex, FIELD_SEGMENT) = "A Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            Case "Total B"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(RowIndex, FIELD_SEGMENT) = "B Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            Case "Total C"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(RowIndex, FIELD_SEGMENT) = "C Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            Case "Total D"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                                .Item(RowIndex, FIELD_SEGMENT) = "D Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                            ' The E subtotal label uses the remainder count computed in
                            ' PrepareGrid.
                            Case "Total E"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageE
                                .Item(RowIndex, FIELD_SEGMENT) = "E Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_E).ToString + " Members"
                        End Select
                    End If

                    Dim ASubtotal1 As C1.Win.C1FlexGrid.CellStyle
                    ASubtotal1 = .Styles.Add("Subtotal1")
                    ASubtotal1.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
                    ASubtotal1.BackColor = Color.Honeydew
                    ASubtotal1.ForeColor = SystemColors.ControlText
                    ASubtotal1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    ASubtotal1.Border.Color = SystemColors.ControlDark
                    For ColIndex = 1 To .Cols.Count - 1
                        Select Case ColIndex
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(RowIndex, ColIndex, ANumStyle)
                            Case Else
                                .SetCellStyle(RowIndex, ColIndex, ASubtotal1)
                        End Select
                    Next

                End If
            Next

            'Tamaño Automático De las columnas
            For ColIndex = 0 To .Cols.Count - 1
                .AutoSizeCol(ColIndex)
            Next
            ' Shows the outline at the segment level, then resumes drawing.
            .Tree.Show(1)
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Six-segment builder, the largest of the four. It extends the five-segment one with an F
    ''' style, F rows and an F label, and its grand total counts A through F.
    ''' </summary>
    Private Sub PrepareGridABCDEF(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)
        Dim MyABCAnalysisCell As ABCAnalysisCell
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub
        GridQueryResults.Redraw = False

        Dim ARowHeaderStyle As C1.Win.C1FlexGrid.CellStyle

        ARowHeaderStyle = Me.GridQueryResults.Styles.Add("RowHeaderStyle")
        ARowHeaderStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
        ARowHeaderStyle.BackColor = Color.Honeydew
        ARowHeaderStyle.ForeColor = SystemColors.ControlText
        ARowHeaderStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        ARowHeaderStyle.Border.Color = SystemColors.ControlDark

        Dim AStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleA Is Nothing Then
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = MyABCAnalysisMeasure.StyleA.Font
            AStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
            AStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
            AStyle.Border.Color = SystemColors.ControlDark
        Else
            AStyle = Me.GridQueryResults.Styles.Add("AStyle")
            AStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            AStyle.BackColor = Color.LightBlue
            AStyle.ForeColor = SystemColors.ControlText
            AStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim BStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleB Is Nothing Then
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = MyABCAnalysisMeasure.StyleB.Font
            BStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
            BStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
            BStyle.Border.Color = SystemColors.ControlDark
        Else
            BStyle = Me.GridQueryResults.Styles.Add("BStyle")
            BStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            BStyle.BackColor = Color.Moccasin
            BStyle.ForeColor = SystemColors.ControlText
            BStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim CStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleC Is Nothing Then
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = MyABCAnalysisMeasure.StyleC.Font
            CStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
            CStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
            CStyle.Border.Color = SystemColors.ControlDark
        Else
            CStyle = Me.GridQueryResults.Styles.Add("CStyle")
            CStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            CStyle.BackColor = Color.LightGray
            CStyle.ForeColor = SystemColors.ControlText
            CStyle.Border.Color = SystemColors.ControlDark
        End If

        Dim DStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleD Is Nothing Then
            DStyle = Me.GridQueryResults.Styles.Add("DStyle")
            DStyle.Font = MyABCAnalysisMeasure.StyleD.Font
            DStyle.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
            DStyle.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
            DStyle.Border.Color = SystemColors.ControlDark
        Else
            DStyle = Me.GridQueryResults.Styles.Add("DStyle")
            DStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            DStyle.BackColor = Color.LightSteelBlue
            DStyle.ForeColor = SystemColors.ControlText
            DStyle.Border.Color = SystemColors.ControlDark
        End If


        Dim EStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleE Is Nothing Then
            EStyle = Me.GridQueryResults.Styles.Add("EStyle")
            EStyle.Font = MyABCAnalysisMeasure.StyleE.Font
            EStyle.BackColor = MyABCAnalysisMeasure.StyleE.BackColor
            EStyle.ForeColor = MyABCAnalysisMeasure.StyleE.ForeColor
            EStyle.Border.Color = SystemColors.ControlDark
        Else
            EStyle = Me.GridQueryResults.Styles.Add("EStyle")
            EStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            EStyle.BackColor = Color.LightYellow
            EStyle.ForeColor = SystemColors.ControlText
            EStyle.Border.Color = SystemColors.ControlDark
        End If

        ' F style, again preferring the measure's StyleF over the fallback colour.
        Dim FStyle As C1.Win.C1FlexGrid.CellStyle
        If Not MyABCAnalysisMeasure.StyleF Is Nothing Then
            FStyle = Me.GridQueryResults.Styles.Add("FStyle")
            FStyle.Font = MyABCAnalysisMeasure.StyleF.Font
            FStyle.BackColor = MyABCAnalysisMeasure.StyleF.BackColor
            FStyle.ForeColor = MyABCAnalysisMeasure.StyleF.ForeColor
            FStyle.Border.Color = SystemColors.ControlDark
        Else
            FStyle = Me.GridQueryResults.Styles.Add("FStyle")
            FStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            FStyle.BackColor = Color.LightPink
            FStyle.ForeColor = SystemColors.ControlText
            FStyle.Border.Color = SystemColors.ControlDark
        End If

        Me.GridQueryResults.Cols.Count = FIELD_PERCENTAGE + 1
        Me.GridQueryResults.Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

        Me.GridQueryResults.Cols.Fixed = FIELD_VALUE
        Me.GridQueryResults.Rows.Fixed = 1

        CType(Me.GridQueryResults.Cols(FIELD_VALUE), C1.Win.C1FlexGrid.Column).Format = "n"
        Me.GridQueryResults.Redraw = True

        Dim MyTmpGrid As C1.Win.C1FlexGrid.C1FlexGrid
        MyTmpGrid = Me.GridQueryResults

        MyTmpGrid.Redraw = False

        Dim RowIndex As Integer
        Dim CellCount As Integer

        Try
            MyTmpGrid(0, FIELD_SEGMENT) = "Segment"
            MyTmpGrid(0, FIELD_NAME) = "Display Name"
            MyTmpGrid(0, FIELD_VALUE) = "Value"
            MyTmpGrid(0, FIELD_PERCENTAGE) = "Percentage"
            MyTmpGrid.SetCellStyle(0, FIELD_SEGMENT, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_NAME, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_VALUE, ARowHeaderStyle)
            MyTmpGrid.SetCellStyle(0, FIELD_PERCENTAGE, ARowHeaderStyle)

            RowIndex = 0
            CellCount = 0

            For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                CellCount += 1
                MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = ""
                Select Case MyABCAnalysisCell.ExpectedSegmentType
                    Case SPUB.ABCSegmentTypeEnum.SegmentA
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "A"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, AStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, AStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentB
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "B"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, BStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, BStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentC
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "C"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, CStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, CStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentD
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "D"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, DStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, DStyle)
                    Case SPUB.ABCSegmentTypeEnum.SegmentE
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "E"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, EStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, EStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, EStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, EStyle)
                    ' F rows are the remainder segment: the cells after A to E.
                    Case SPUB.ABCSegmentTypeEnum.SegmentF
                        MyTmpGrid.Item(RowIndex + 1, FIELD_SEGMENT) = "F"
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_SEGMENT, FStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_NAME, FStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_VALUE, FStyle)
                        MyTmpGrid.SetCellStyle(RowIndex + 1, FIELD_PERCENTAGE, FStyle)
                End Select


                MyTmpGrid.Item(RowIndex + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                MyTmpGrid.Item(RowIndex + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                MyTmpGrid.Item(RowIndex + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage
                RowIndex += 1
            Next

        Catch ex As Exception

        End Try

        MyTmpGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

        MyTmpGrid.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        For RowIndex = 0 To MyTmpGrid.Cols.Fixed - 1
            CType(MyTmpGrid.Cols(RowIndex), C1.Win.C1FlexGrid.Column).AllowMerging = True
        Next

        'Tamaño Automático De las columnas
        For RowIndex = 0 To MyTmpGrid.Cols.Count - 1
            MyTmpGrid.AutoSizeCol(RowIndex)
        Next

        MyTmpGrid.Redraw = True
        MyTmpGrid = Nothing



        'Colocar subtotales

        With Me.GridQueryResults
            .Redraw = False

            .Tree.Column = 0
            .SubtotalPosition = C1.Win.C1FlexGrid.SubtotalPositionEnum.AboveData

            Dim ASubtotal0 As C1.Win.C1FlexGrid.CellStyle
            ASubtotal0 = .Styles.Add("Subtotal0")
            ASubtotal0.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ASubtotal0.BackColor = Color.Honeydew
            ASubtotal0.ForeColor = SystemColors.ControlText
            ASubtotal0.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            ASubtotal0.Border.Color = SystemColors.ControlDark


            Dim ANumStyle As C1.Win.C1FlexGrid.CellStyle
            ANumStyle = .Styles.Add("NumStyle")
            ANumStyle.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
            ANumStyle.BackColor = Color.Honeydew
            ANumStyle.ForeColor = SystemColors.ControlText
            ANumStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            ANumStyle.Border.Color = SystemColors.ControlDark

            CType(.Cols(FIELD_SUBTOTAL), C1.Win.C1FlexGrid.Column).Style = ASubtotal0

            Dim ColIndex As Integer

            Dim MyCellRange As C1.Win.C1FlexGrid.CellRange = New C1.Win.C1FlexGrid.CellRange

            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                MyCellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not MyCellRange.StyleNew.Equals(ASubtotal0) Then
                MyCellRange.Style = ASubtotal0
            End If

            ' Subtotals as in the other builders; F's run of letters gets its own 'Total F' row.
            For ColIndex = .Cols.Fixed To .Cols.Count - 2
                .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, 0, 0, ColIndex, "Total {0}")

                For I As Integer = 1 To .Cols.Fixed - 2

                    .Subtotal(C1.Win.C1FlexGrid.AggregateEnum.Sum, I, I, ColIndex, "Total {0}")
                Next
            Next

            'Formatear subtotales
            For RowIndex = 1 To .Rows.Count - 1
                If CType(.Rows(RowIndex), C1.Win.C1FlexGrid.Row).IsNode Then


                    If Not MyABCAnalysisSimulation Is Nothing Then
                        Select Case .Rows(RowIndex).Caption
                            Case "Total "
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                                .Item(RowIndex, FIELD_SEGMENT) = "Total"
                                ' The grand total member count sums all six working-copy counts.
                                ' With 100 cells split 10, 10, 20, 20, 20 and 20, it reads '100
                                ' Members'.
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D + MyABCAnalysisSimulation.SegmentNumber_E + MyABCAnalysisSimulation.SegmentNumber_F).ToString + " Members"
                            Case "Total A"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                                .Item(RowIndex, FIELD_SEGMENT) = "A Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString + " Members"
                            Case "Total B"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                                .Item(RowIndex, FIELD_SEGMENT) = "B Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString + " Members"
                            Case "Total C"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                                .Item(RowIndex, FIELD_SEGMENT) = "C Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString + " Members"
                            Case "Total D"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                                .Item(RowIndex, FIELD_SEGMENT) = "D Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_D).ToString + " Members"
                            Case "Total E"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageE
                                .Item(RowIndex, FIELD_SEGMENT) = "E Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_E).ToString + " Members"
                            ' F label: the remainder count and FormatedPercentageF.
                            Case "Total F"
                                .Item(RowIndex, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageF
                                .Item(RowIndex, FIELD_SEGMENT) = "F Segment"
                                .Item(RowIndex, FIELD_NAME) = (MyABCAnalysisSimulation.SegmentNumber_F).ToString + " Members"
                        End Select
                    End If

                    ' Same per-row Subtotal1 setup as in the other builders.
                    Dim ASubtotal1 As C1.Win.C1FlexGrid.CellStyle
                    ASubtotal1 = .Styles.Add("Subtotal1")
                    ASubtotal1.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
                    ASubtotal1.BackColor = Color.Honeydew
                    ASubtotal1.ForeColor = SystemColors.ControlText
                    ASubtotal1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                    ASubtotal1.Border.Color = SystemColors.ControlDark
                    For ColIndex = 1 To .Cols.Count - 1
                        Select Case ColIndex
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(RowIndex, ColIndex, ANumStyle)
                            Case Else
                                .SetCellStyle(RowIndex, ColIndex, ASubtotal1)
                        End Select
                    Next

                End If
            Next

            'Tamaño Automático De las columnas
            For ColIndex = 0 To .Cols.Count - 1
                .AutoSizeCol(ColIndex)
            Next
            ' Shows the outline at the segment level, then resumes drawing.
            .Tree.Show(1)
            .Redraw = True
        End With
    End Sub

#End Region

End Class
End Namespace
