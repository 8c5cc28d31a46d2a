' The table of FormABCAnalysisView (query results), as StaticABCAnalysisTableFoundSource.vb is the table of
' StaticFormABCAnalysisView (static reports); it reads the query view's ABCAnalysisMeasure.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.BIAnalysis.ABC
Imports C1.Win.C1FlexGrid
Imports GarroTix.Controls.ABCAnalysis
Imports GarroTix.BIAnalysis.Cube.Judgment
Imports GarroTix.BIAnalysis.ABC.Utility
Imports GarroTix.BIAnalysis.OLAP
Imports GarroTix.Controls.ControlBase

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' A titled panel whose grid lists the cells of one ABC analysis measure, each with the segment it
''' is found to fall in, under a grand total row and one total row per segment. PrepareGrid does all
''' the work: it walks the cells to find where each segment ends, stores the counts and values in a
''' copy of the measure's simulation, then calls the grid builder for the simulation's number of
''' segments, which fills the rows from the cells and the totals from that copy.
''' </summary>
Public Class ABCAnalysisTableFoundSource
    Inherits SuperHeaderControl


#Region "Members"
    ''' <summary>
    ''' Header flag that Recalculate hands to the base layout in place of its own argument; only
    ''' ShowHeaders changes it, and then the panel is laid out again.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    ''' <summary>
    ''' The tooltip and menu flags are only stored by their properties; setting them, unlike
    ''' ShowHeaders, causes no new layout.
    ''' </summary>
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

    ''' <summary>
    ''' Grid column indexes. The grid builders make columns 0 to 2 fixed: 0 carries the outline tree
    ''' and the grand-total grouping, 1 the segment letter that the segment totals group on, 2 the
    ''' cell's caption. Column 3 holds the value and is the only column summed into total rows;
    ''' column 4 holds percentage text that the total rows fill from the simulation instead.
    ''' </summary>
    Protected Const FIELD_SUBTOTAL As Integer = 0
    Protected Const FIELD_SEGMENT As Integer = 1
    Protected Const FIELD_NAME As Integer = 2
    Protected Const FIELD_VALUE As Integer = 3
    Protected Const FIELD_PERCENTAGE As Integer = 4

    ''' <summary>
    ''' The measure's simulation as given; its contribution percentages and RunningSum set every
    ''' segment cut in PrepareGrid.
    ''' </summary>
    Private mvarABCAnalysisSimulation As ABCAnalysisSimulation
    ''' <summary>
    ''' Copy that receives the found segment counts and values and feeds the total rows; Nothing
    ''' until PrepareGrid first gets a usable measure.
    ''' </summary>
    Private mvarCurrentABCAnalysisSimulation As ABCAnalysisSimulation

#End Region

#Region "Constructors"
    ''' <summary>
    ''' The title starts as the localized found-segments text; Caption can replace it later.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

        Me.SHTitle.Text = My.Resources.CubePlayerLocalization.Z00039_ABC_FOUND
    End Sub
#End Region

#Region "Overridable Methods"


    ''' <summary>
    ''' Lays the panel out and then stretches the grid over the content rectangle mvarPanelRect left
    ''' by the base layout. The optional argument is not forwarded: the base always receives
    ''' mvarShowHeaders, so every caller gets the layout the ShowHeaders setting asks for.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)

        ' Nothing to place while the grid control is not there; the lines below would otherwise
        ' fail on Nothing.
        If GridQueryResults Is Nothing Then Return

        ' Location and size are copied from the rectangle, so the grid covers it exactly with no
        ' margin of its own.
        Dim MyPoint As Point = New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim MySize As Size = New Size(mvarPanelRect.Width, mvarPanelRect.Height)

        GridQueryResults.Location = MyPoint
        GridQueryResults.Size = MySize


    End Sub

#End Region

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Setting the value already held returns here, so no layout pass runs for it.
            If mvarShowHeaders = Value Then Exit Property
            mvarShowHeaders = Value
            Recalculate()
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property

    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes the title label itself, so a value set here replaces the localized title
    ''' from the constructor.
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
    ''' The source simulation kept by the last PrepareGrid call that got past its checks.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
        Get
            Return mvarABCAnalysisSimulation
        End Get
    End Property

    ''' <summary>
    ''' The grid itself, not a copy: anything done through it acts on the rows and styles
    ''' PrepareGrid built.
    ''' </summary>
    Public ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return GridQueryResults
        End Get
    End Property

    ''' <summary>
    ''' Holds the counts and values found by PrepareGrid, while ABCAnalysisSimulation still holds
    ''' the contribution percentages that set the cuts.
    ''' </summary>
    Public ReadOnly Property CurrentABCAnalysisSimulation() As ABCAnalysisSimulation
        Get
            Return mvarCurrentABCAnalysisSimulation
        End Get
    End Property


    ''' <summary>
    ''' Finds each cell's segment and rebuilds the grid. Cells are taken in collection order and
    ''' their values summed; a segment closes on the cell that lifts the running sum to the total of
    ''' its own and all earlier contribution percentages of RunningSum, and the last segment keeps
    ''' every cell left over. Each cell's FoundSegmentType is written on the measure's own cells,
    ''' the counts and values go to the copy, and the grid builder for the simulation type runs
    ''' last.
    ''' </summary>
    Friend Sub PrepareGrid(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)
        ' Failures while clearing the grid are swallowed, so the checks and the rebuild below
        ' still run.
        Try
            GridHelperClass.ClearGrid(GridQueryResults)
            GridHelperClass.ClearGridStyles(GridQueryResults)
            GridQueryResults.Styles.Highlight.Clear(StyleElementFlags.All)
            ' The area below the last row shows LightSteelBlue, the colour the ABCD builder also
            ' gives D rows when the measure has no StyleD.
            GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue
        Catch ex As Exception
        End Try

        ' These exits leave the grid cleared but do not touch the two simulation fields, so after
        ' a Nothing or empty measure the properties still return the simulations of the previous
        ' call.
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub

        ' The source is kept for the ABCAnalysisSimulation property and for the contribution
        ' percentages and RunningSum that the loops below read for every cut.
        mvarABCAnalysisSimulation = MyABCAnalysisMeasure.ABCAnalysisSimulation
        ' The source simulation is never written to here. All found counts and values go into this
        ' working copy: ABCAnalysisSimulation returns the source, and
        ' CurrentABCAnalysisSimulation returns the copy.
        mvarCurrentABCAnalysisSimulation = mvarABCAnalysisSimulation.Clone
        ' The loops below read a SegmentValue of 0 as a segment still open and add up the
        ' SegmentNumbers to tell whether any earlier segment has closed, so each count and value
        ' of the copy must be 0 before the first cell.
        mvarCurrentABCAnalysisSimulation.Reset()
        ' These three are set from the source again after Reset, so the remainder computed after
        ' each loop starts from the source's RunningSum.
        mvarCurrentABCAnalysisSimulation.ParentSum = mvarABCAnalysisSimulation.ParentSum
        mvarCurrentABCAnalysisSimulation.RunningSum = mvarABCAnalysisSimulation.RunningSum
        mvarCurrentABCAnalysisSimulation.Simulation = mvarABCAnalysisSimulation.Simulation

        Dim MyItem As ABCAnalysisCell
        Dim MyTotal As Double = 0

        ' Each case handles one number of segments and ends by calling the matching grid builder;
        ' any other Simulation value builds nothing and leaves the grid cleared.
        Select Case mvarABCAnalysisSimulation.Simulation
            Case SimulationType.ABC
                ' MySum is the running total of the cell values so far. MyNumber counts the cells
                ' since the last segment closed and is set back to 0 at each close, which makes it
                ' the closing segment's count.
                Dim MySum As Double = 0
                Dim MyNumber As Integer = 0

                Dim i As Integer = 0

                ' Cells are read in the collection's order, so a cell's segment depends on the sum
                ' of the values before it, not on its own value alone.
                For Each MyItem In MyABCAnalysisMeasure.ABCAnalysisCells
                    MySum += MyItem.Value
                    MyNumber += 1
                    ' Every cell starts as None; the checks below run in order on the same cell,
                    ' and a later one may overwrite what an earlier one chose.
                    MyItem.FoundSegmentType = ABCSegmentTypeEnum.None

                    ' A is open while its value is 0, so every cell up to and including the one
                    ' that reaches the A cut is A. Example: contributions A 80 and B 15,
                    ' RunningSum 100, values 50, 30, 10, 6, 4. The 50 leaves the sum at 50, below
                    ' 80; the 30 brings it to 80, so A closes with count 2 and value 80.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_A = 0 Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.A
                        ' The cut is SegmentContribution_A percent of the source's RunningSum: 80
                        ' * 0.01 * 100 = 80. The test is >=, so a sum landing exactly on the cut
                        ' closes the segment.
                        If MySum >= mvarABCAnalysisSimulation.SegmentContribution_A * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            ' MyNumber has counted from the first cell, so A's count is every cell
                            ' read so far; setting it back to 0 makes the next segment count from
                            ' the following cell.
                            mvarCurrentABCAnalysisSimulation.SegmentNumber_A = MyNumber
                            mvarCurrentABCAnalysisSimulation.SegmentValue_A = MySum
                            MyNumber = 0
                        End If

                    End If

                    ' B opens on the first cell after A closes: on the closing cell SegmentValue_A
                    ' equals MySum, so this test fails and that cell stays A. In the example the
                    ' 10 raises the sum to 90, above 80, and is B.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_B = 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentNumber_A > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A < MySum Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.B
                        ' A single A cell can pass the B cut too. Example: A 80, B 15, RunningSum
                        ' 100 and a first value of 97 leave SegmentValue_A at 97, above 95; each
                        ' later cell is then put back to None here and becomes C below, and B
                        ' keeps count and value 0.
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A > (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None
                        Else

                            ' B closes on the cell that brings the sum to (A + B) percent of
                            ' RunningSum, and its value is only the part above A. In the example
                            ' the 6 raises the sum to 96, at least 95, so B gets count 2 and value
                            ' 96 - 80 = 16.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = MyNumber
                                ' Only the part beyond A is stored, so that the remainder after
                                ' the loop, RunningSum minus A and B, does not subtract A's share
                                ' twice.
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B = MySum - mvarCurrentABCAnalysisSimulation.SegmentValue_A
                                MyNumber = 0
                            End If

                        End If

                    End If

                    ' C, the last segment, never closes inside the loop, so once A has closed
                    ' every cell still None becomes C, a cell of value 0 included. The 4 of the
                    ' example is C.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_C = 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentNumber_A > 0 AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.C
                    End If

                Next
                ' C is the remainder: 5 cells minus A 2 and B 2 leaves 1, and RunningSum 100 minus
                ' 80 and 16 leaves 4. The value comes from the copy's RunningSum, not from adding
                ' up the cells marked C.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B)
                mvarCurrentABCAnalysisSimulation.SegmentValue_C = mvarCurrentABCAnalysisSimulation.RunningSum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B)

                ' Rows are filled from the cells just marked and the total rows from the copy.
                PrepareGridABC(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)


            ' Four segments: A and B work as in the ABC case, C now closes on its own cut, and D
            ' is the open remainder.
            Case SimulationType.ABCD
                Dim MySum As Double = 0
                Dim MyNumber As Integer = 0

                For Each MyItem In MyABCAnalysisMeasure.ABCAnalysisCells
                    MySum += MyItem.Value
                    MyNumber += 1
                    MyItem.FoundSegmentType = ABCSegmentTypeEnum.None

                    ' Example for this case: A 70, B 20, C 5, RunningSum 100, values 60, 15, 12,
                    ' 8, 3, 2. The 60 and the 15 are A, which closes at a sum of 75 with count 2.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_A = 0 Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.A
                        If MySum >= mvarABCAnalysisSimulation.SegmentContribution_A * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            mvarCurrentABCAnalysisSimulation.SegmentNumber_A = MyNumber
                            mvarCurrentABCAnalysisSimulation.SegmentValue_A = MySum
                            MyNumber = 0
                        End If

                    End If

                    ' In the example the 12 (sum 87) is B; the 8 brings the sum to 95, at least
                    ' the A + B cut of 90, so B closes with count 2 and value 95 - 75 = 20.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_B = 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentNumber_A > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A < MySum Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.B
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A > (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None
                        Else

                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B = MySum - mvarCurrentABCAnalysisSimulation.SegmentValue_A
                                MyNumber = 0
                            End If

                        End If

                    End If

                    ' C opens on a cell still None once A or B has closed and the sum has passed A
                    ' plus B. Requiring None keeps a cell of an open B from being taken, while a
                    ' cell put back to None by a passed B cut can open C instead.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_C = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B) > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B < MySum AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.C
                        ' If A and B together already passed the C cut, C is skipped as B is
                        ' above: the cell goes back to None and becomes D.
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B > (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None
                        Else

                            ' C closes on the cell reaching (A + B + C) percent of RunningSum. In
                            ' the example the 3 raises the sum from 95 to 98, at least 95, so C is
                            ' that one cell with value 98 - 95 = 3.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C = MySum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B)
                                MyNumber = 0
                            End If

                        End If

                    End If
                    ' D, the open remainder, takes every cell still None once any earlier segment
                    ' has closed; the final 2 of the example is D.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_D = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C) > 0 AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.D
                    End If

                Next
                ' D is what is left: 6 - (2 + 2 + 1) = 1 cell and 100 - (75 + 20 + 3) = 2.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C)
                mvarCurrentABCAnalysisSimulation.SegmentValue_D = mvarCurrentABCAnalysisSimulation.RunningSum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C)

                ' The four-segment builder adds D styles and a "Total D" row to the ABC layout.
                PrepareGridABCD(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)

            ' Five segments: D now closes on its own cut like C, and E is the open remainder.
            Case SimulationType.ABCDE
                Dim MySum As Double = 0
                Dim MyNumber As Integer = 0

                For Each MyItem In MyABCAnalysisMeasure.ABCAnalysisCells
                    MySum += MyItem.Value
                    MyNumber += 1
                    MyItem.FoundSegmentType = ABCSegmentTypeEnum.None

                    ' Example for this case: A 50, B 20, C 15, D 10, RunningSum 100, values 50,
                    ' 20, 15, 10, 5. The 50 alone meets the A cut of 50, and the test is >=, so A
                    ' closes at once with count 1.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_A = 0 Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.A
                        If MySum >= mvarABCAnalysisSimulation.SegmentContribution_A * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            mvarCurrentABCAnalysisSimulation.SegmentNumber_A = MyNumber
                            mvarCurrentABCAnalysisSimulation.SegmentValue_A = MySum
                            MyNumber = 0
                        End If

                    End If

                    ' In the example the 20 is the first cell past A, so it opens B.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_B = 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentNumber_A > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A < MySum Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.B
                        ' As in the ABC case, an A that already passed the A + B cut leaves B with
                        ' count and value 0.
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A > (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None
                        Else

                            ' The 20 raises the sum to 70, the A + B cut, so B is that single cell
                            ' with value 20.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B = MySum - mvarCurrentABCAnalysisSimulation.SegmentValue_A
                                MyNumber = 0
                            End If

                        End If

                    End If

                    ' The 15 opens C: A and B have closed, their 70 is below the sum of 85, and
                    ' the cell is still None.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_C = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B) > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B < MySum AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.C
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B > (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None
                        Else

                            ' The sum of 85 meets the A + B + C cut, so C has count 1 and value 85
                            ' - 70 = 15.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C = MySum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B)
                                MyNumber = 0
                            End If

                        End If

                    End If
                    ' D opens like C, on a cell still None once an earlier segment has closed and
                    ' the sum has passed A + B + C.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_D = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C) > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C < MySum AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.D

                        ' If A, B and C together already passed the D cut, D is skipped and the
                        ' cell goes back to None for E.
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + _
                            mvarCurrentABCAnalysisSimulation.SegmentValue_C > _
                               (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C + mvarABCAnalysisSimulation.SegmentContribution_D) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then

                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None

                        Else
                            ' The 10 raises the sum to 95, the cut for A to D, so D has count 1
                            ' and value 95 - 85 = 10.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C + mvarABCAnalysisSimulation.SegmentContribution_D) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D = MySum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C)
                                MyNumber = 0

                            End If
                        End If
                    End If

                    ' E takes every cell still None after that; the final 5 of the example is E.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_E = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D) > 0 AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.E
                    End If

                Next

                ' E is the remainder: 5 - 4 = 1 cell and 100 - 95 = 5.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_E = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D)
                mvarCurrentABCAnalysisSimulation.SegmentValue_E = mvarCurrentABCAnalysisSimulation.RunningSum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C + mvarCurrentABCAnalysisSimulation.SegmentValue_D)

                PrepareGridABCDE(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)

            ' Six segments: E now closes on its own cut and F is the open remainder. Example: A
            ' 40, B 20, C 15, D 10, E 10, RunningSum 100, values 40, 20, 15, 10, 10, 5; the cuts
            ' are 40, 60, 75, 85 and 95, and each of the first five values closes one segment on
            ' its own.
            Case SimulationType.ABCDEF
                Dim MySum As Double = 0
                Dim MyNumber As Integer = 0

                For Each MyItem In MyABCAnalysisMeasure.ABCAnalysisCells
                    MySum += MyItem.Value
                    MyNumber += 1
                    MyItem.FoundSegmentType = ABCSegmentTypeEnum.None

                    ' In the example the first value, 40, meets A's cut exactly and closes A with
                    ' count 1.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_A = 0 Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.A
                        If MySum >= mvarABCAnalysisSimulation.SegmentContribution_A * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            mvarCurrentABCAnalysisSimulation.SegmentNumber_A = MyNumber
                            mvarCurrentABCAnalysisSimulation.SegmentValue_A = MySum
                            MyNumber = 0
                        End If

                    End If

                    If mvarCurrentABCAnalysisSimulation.SegmentValue_B = 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentNumber_A > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A < MySum Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.B
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A > (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None
                        Else

                            ' The 20 brings the sum to 60, the A + B cut, closing B with value 20.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B = MySum - mvarCurrentABCAnalysisSimulation.SegmentValue_A
                                MyNumber = 0
                            End If

                        End If

                    End If

                    If mvarCurrentABCAnalysisSimulation.SegmentValue_C = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B) > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B < MySum AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.C
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B > (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None
                        Else

                            ' The 15 brings the sum to 75, closing C with value 75 - 60 = 15.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C = MySum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B)
                                MyNumber = 0
                            End If

                        End If

                    End If
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_D = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C) > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C < MySum AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.D

                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + _
                            mvarCurrentABCAnalysisSimulation.SegmentValue_C > _
                               (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C + mvarABCAnalysisSimulation.SegmentContribution_D) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then

                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None

                        Else
                            ' The first 10 brings the sum to 85, closing D with value 85 - 75 =
                            ' 10.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C + mvarABCAnalysisSimulation.SegmentContribution_D) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D = MySum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C)
                                MyNumber = 0

                            End If
                        End If
                    End If

                    ' E opens on a cell still None once an earlier segment has closed and the sum
                    ' has passed A to D; in the example that is the second 10, at a sum of 95.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_E = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D) > 0 AndAlso mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C + mvarCurrentABCAnalysisSimulation.SegmentValue_D < MySum AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.E

                        ' If A to D together already passed the E cut, E is skipped and the cell
                        ' goes back to None, to be marked F below.
                        If mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + _
                        mvarCurrentABCAnalysisSimulation.SegmentValue_C + mvarCurrentABCAnalysisSimulation.SegmentValue_D > _
                          (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C + mvarABCAnalysisSimulation.SegmentContribution_D + mvarABCAnalysisSimulation.SegmentContribution_E) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then

                            MyItem.FoundSegmentType = ABCSegmentTypeEnum.None

                        Else
                            ' E closes on the cell reaching the five contributions together as a
                            ' percentage of RunningSum; in the example its value is 95 - 85 = 10.
                            If MySum >= (mvarABCAnalysisSimulation.SegmentContribution_A + mvarABCAnalysisSimulation.SegmentContribution_B + mvarABCAnalysisSimulation.SegmentContribution_C + mvarABCAnalysisSimulation.SegmentContribution_D + mvarABCAnalysisSimulation.SegmentContribution_E) * 0.01 * mvarABCAnalysisSimulation.RunningSum Then
                                mvarCurrentABCAnalysisSimulation.SegmentNumber_E = MyNumber
                                mvarCurrentABCAnalysisSimulation.SegmentValue_E = MySum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C + mvarCurrentABCAnalysisSimulation.SegmentValue_D)
                                MyNumber = 0

                            End If
                        End If
                    End If

                    ' F, the open remainder, takes every later cell still None; the closing 5 of
                    ' the example is F.
                    If mvarCurrentABCAnalysisSimulation.SegmentValue_F = 0 AndAlso (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D + mvarCurrentABCAnalysisSimulation.SegmentNumber_E) > 0 AndAlso MyItem.FoundSegmentType = ABCSegmentTypeEnum.None Then
                        MyItem.FoundSegmentType = ABCSegmentTypeEnum.F
                    End If

                Next
                ' F is what is left: 6 - 5 = 1 cell and 100 - 95 = 5.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_F = MyABCAnalysisMeasure.ABCAnalysisCells.Count - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D + mvarCurrentABCAnalysisSimulation.SegmentNumber_E)
                mvarCurrentABCAnalysisSimulation.SegmentValue_F = mvarCurrentABCAnalysisSimulation.RunningSum - (mvarCurrentABCAnalysisSimulation.SegmentValue_A + mvarCurrentABCAnalysisSimulation.SegmentValue_B + mvarCurrentABCAnalysisSimulation.SegmentValue_C + mvarCurrentABCAnalysisSimulation.SegmentValue_D + mvarCurrentABCAnalysisSimulation.SegmentValue_E)

                PrepareGridABCDEF(MyABCAnalysisMeasure, mvarCurrentABCAnalysisSimulation)

        End Select


    End Sub

#Region "PrepareGrid"
    ''' <summary>
    ''' Builds the three-segment grid in three passes: styles and size, then one data row per cell
    ''' in collection order, then the outline of total rows. PrepareGridABCD, PrepareGridABCDE and
    ''' PrepareGridABCDEF follow the same passes with more segment styles and total captions.
    ''' </summary>
    Private Sub PrepareGridABC(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)

        ' Same checks as PrepareGrid, so a call with a measure lacking cells or a simulation
        ' builds nothing.
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub

        Dim MyStyleRowHeader As CellStyle
        Dim MyAStyle As CellStyle
        Dim MyBStyle As CellStyle
        Dim MyCStyle As CellStyle

        ' Create and format the grid        
        With GridQueryResults
            .Redraw = False
            ' Named styles are added to the grid's style collection; this one centres the column
            ' titles on Honeydew.
            MyStyleRowHeader = .Styles.Add("RowHeaderStyle")
            MyStyleRowHeader.Font = New Font(.Font, FontStyle.Regular)
            MyStyleRowHeader.BackColor = Color.Honeydew
            MyStyleRowHeader.ForeColor = SystemColors.ControlText
            MyStyleRowHeader.TextAlign = TextAlignEnum.CenterCenter
            MyStyleRowHeader.Border.Color = SystemColors.ControlDark

            ' Each segment style copies font, back colour and fore colour from the measure's style
            ' for that segment when it has one, and otherwise falls back to a default colour; the
            ' border colour is the same either way.
            If MyABCAnalysisMeasure.StyleA IsNot Nothing Then
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = MyABCAnalysisMeasure.StyleA.Font
                MyAStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                MyAStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                MyAStyle.Border.Color = SystemColors.ControlDark
            Else
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = New Font(.Font, FontStyle.Regular)
                MyAStyle.BackColor = Color.LightBlue
                MyAStyle.ForeColor = SystemColors.ControlText
                MyAStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleB IsNot Nothing Then
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = MyABCAnalysisMeasure.StyleB.Font
                MyBStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                MyBStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                MyBStyle.Border.Color = SystemColors.ControlDark
            Else
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = New Font(.Font, FontStyle.Regular)
                MyBStyle.BackColor = Color.Moccasin
                MyBStyle.ForeColor = SystemColors.ControlText
                MyBStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleC IsNot Nothing Then
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = MyABCAnalysisMeasure.StyleC.Font
                MyCStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                MyCStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                MyCStyle.Border.Color = SystemColors.ControlDark
            Else
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = New Font(.Font, FontStyle.Regular)
                MyCStyle.BackColor = Color.LightGray
                MyCStyle.ForeColor = SystemColors.ControlText
                MyCStyle.Border.Color = SystemColors.ControlDark
            End If

            ' Five columns, and one row per cell plus the title row: 4 cells give 5 rows, row 0
            ' for titles and rows 1 to 4 for the cells.
            .Cols.Count = 5
            .Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

            'Left Side
            .Cols.Fixed = 3
            'Title
            .Rows.Fixed = 1
            ' Values use the grid's numeric format "n"; the percentage column takes text as given.
            .Cols(FIELD_VALUE).Format = "n"
            .Redraw = True
        End With

        With GridQueryResults
            Dim i As Integer = 0
            Dim MyABCAnalysisCell As ABCAnalysisCell

            ' Second pass: titles and one data row per cell, with repainting off until the end of
            ' the pass.
            .Redraw = False


            ' A failure while filling the rows is swallowed: rows not reached stay empty and the
            ' merging, sizing and totals below still run.
            Try

                '**************************************************
                'Title
                '**************************************************
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"

                '**************************************************
                'Set the style of the first row to be a darker header
                '**************************************************
                .SetCellStyle(0, FIELD_SEGMENT, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_NAME, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_VALUE, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_PERCENTAGE, MyStyleRowHeader)


                Dim j As Integer = 0

                For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                    j += 1
                    ' Row i + 1 holds cell i because row 0 holds the titles. The segment text
                    ' starts empty, so a cell still None gets neither a letter nor a segment
                    ' style.
                    GridQueryResults.Item(i + 1, FIELD_SEGMENT) = ""
                    ' Letter and style follow only the FoundSegmentType set in PrepareGrid;
                    ' caption, value and percentage are written below for every cell whatever its
                    ' segment.
                    Select Case MyABCAnalysisCell.FoundSegmentType
                        Case ABCSegmentTypeEnum.A
                            GridQueryResults.Item(i + 1, FIELD_SEGMENT) = "A"
                            GridQueryResults.SetCellStyle(i + 1, FIELD_SEGMENT, MyAStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_NAME, MyAStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_VALUE, MyAStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_PERCENTAGE, MyAStyle)

                        Case ABCSegmentTypeEnum.B
                            GridQueryResults.Item(i + 1, FIELD_SEGMENT) = "B"
                            GridQueryResults.SetCellStyle(i + 1, FIELD_SEGMENT, MyBStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_NAME, MyBStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_VALUE, MyBStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_PERCENTAGE, MyBStyle)


                        Case ABCSegmentTypeEnum.C
                            GridQueryResults.Item(i + 1, FIELD_SEGMENT) = "C"
                            GridQueryResults.SetCellStyle(i + 1, FIELD_SEGMENT, MyCStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_NAME, MyCStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_VALUE, MyCStyle)
                            GridQueryResults.SetCellStyle(i + 1, FIELD_PERCENTAGE, MyCStyle)


                    End Select
                    GridQueryResults.Item(i + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                    GridQueryResults.Item(i + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                    ' Percentage text comes ready formatted from the cell.
                    GridQueryResults.Item(i + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage

                    i = i + 1
                Next

            Catch ex As Exception
            End Try


            ' Sorting is off, so the rows stay in the order the segment grouping below relies on.
            .AllowSorting = AllowSortingEnum.None

            ' Only fixed cells merge, and only in columns 0 to Cols.Fixed - 1, so a run of equal
            ' segment letters in column 1 can show as one block.
            GridQueryResults.AllowMerging = AllowMergingEnum.FixedOnly
            Dim MyStartMerge As Integer = 0
            Dim MyEndMerge As Integer = .Cols.Fixed - 1
            For i = MyStartMerge To MyEndMerge
                .Cols(i).AllowMerging = True
            Next

            Dim MyStartAuto As Integer = 0
            Dim MyEndAuto As Integer = .Cols.Count - 1

            ' Widths are fitted to the data rows here and again after the total rows are added.
            For i = MyStartAuto To MyEndAuto
                .AutoSizeCol(i)
            Next


            .Redraw = True
        End With

        With GridQueryResults
            Dim i As Integer = 0

            ' Third pass: the outline. Subtotal inserts the total rows, which then get the labels,
            ' counts and percentages that the grid cannot sum itself.
            .Redraw = False

            '**************************************************
            'Set the Tree Structure
            '**************************************************
            .Tree.Column = FIELD_SUBTOTAL
            ' The tree set just above lives in column 0, and each total row is placed above the
            ' rows it sums.
            .SubtotalPosition = SubtotalPositionEnum.AboveData


            '**************************************************
            'Prepare the Styles for the Subtotoals
            '**************************************************

            Dim MySubtotal0 As CellStyle
            ' Subtotal0 styles the tree column and the top-left title cell.
            MySubtotal0 = .Styles.Add("Subtotal0")
            MySubtotal0.Font = New Font(.Font, FontStyle.Regular)
            MySubtotal0.BackColor = Color.Honeydew
            MySubtotal0.ForeColor = SystemColors.ControlText
            MySubtotal0.TextAlign = TextAlignEnum.LeftCenter
            MySubtotal0.Border.Color = SystemColors.ControlDark


            Dim MyNumberColumnStyle As CellStyle
            ' NumStyle right-aligns the sums and percentages on the total rows.
            MyNumberColumnStyle = .Styles.Add("NumStyle")
            MyNumberColumnStyle.Font = New Font(.Font, FontStyle.Regular)
            MyNumberColumnStyle.BackColor = Color.Honeydew
            MyNumberColumnStyle.ForeColor = SystemColors.ControlText
            MyNumberColumnStyle.TextAlign = TextAlignEnum.RightCenter
            MyNumberColumnStyle.Border.Color = SystemColors.ControlDark


            ' Column 0 holds no data, only the tree, so the whole column takes the Subtotal0 look.
            .Cols(0).Style = MySubtotal0

            ' Get the range of the fixed cells in the top left region of the grid.
            Dim rg As C1.Win.C1FlexGrid.CellRange
            ' With one fixed row, rg is the single cell (0, 0); it takes Subtotal0 only when its
            ' style differs.
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                rg = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not rg.StyleNew.Equals(MySubtotal0) Then
                rg.Style = MySubtotal0
            End If

            ' With five columns and three fixed, this runs for column 3 alone, so only values are
            ' summed. Level 0 groups on column 0, which holds no text, so all rows form one group
            ' whose row is captioned "Total ". Level 1, in the inner loop where j is only 1,
            ' groups on the segment letters, giving "Total A", "Total B" and "Total C". The
            ' captions matched below depend on this.
            Dim MyStartSub1 As Integer = .Cols.Fixed
            Dim MyEndSub1 As Integer = .Cols.Count - 2
            For i = MyStartSub1 To MyEndSub1
                .Subtotal(AggregateEnum.Sum, 0, 0, i, "Total {0}")

                For j As Integer = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, j, j, i, "Total {0}")

                Next

            Next


            ' The inserted total rows shift the data rows down, so total rows are found by IsNode.
            ' Each gets its percentage from the simulation passed in, a label in the segment
            ' column and a member count in the name column; in the ABC example, "Total " reads 5
            ' Members and "Total B" reads 2 Members.
            For i = 1 To .Rows.Count - 1
                If .Rows(i).IsNode Then
                    ' PrepareGrid passes its copy here, so the counts and percentages shown are
                    ' the ones found for this measure.
                    If MyABCAnalysisSimulation IsNot Nothing Then
                        Dim Mycaption As String
                        Mycaption = .Rows(i).Caption
                        ' "Total " with a trailing space is the grand total, because the empty
                        ' column 0 leaves nothing after the word; a total row whose caption
                        ' matches none of these keeps its text and only gets the styles below.
                        If Mycaption = "Total " Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                            .Item(i, FIELD_SEGMENT) = "Total"
                            ' A + B + C equals the cell count, since SegmentNumber_C was set as
                            ' the count minus A and B.
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C) + " Members"
                        ElseIf Mycaption = "Total A" Then
                            ' Segment rows show their segment's percentage and count; in the ABC
                            ' example "Total A" reads "A Segment" and 2 Members.
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                            .Item(i, FIELD_SEGMENT) = "A Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A) + " Members"
                        ElseIf Mycaption = "Total B" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                            .Item(i, FIELD_SEGMENT) = "B Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_B) + " Members"
                        ElseIf Mycaption = "Total C" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                            .Item(i, FIELD_SEGMENT) = "C Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_C) + " Members"
                        End If
                    End If

                    Dim MySubtotal1 As CellStyle
                    MySubtotal1 = .Styles.Add("Subtotal1")
                    MySubtotal1.Font = New Font(.Font, FontStyle.Regular)
                    MySubtotal1.BackColor = Color.Honeydew
                    MySubtotal1.ForeColor = SystemColors.ControlText
                    MySubtotal1.TextAlign = TextAlignEnum.LeftCenter
                    MySubtotal1.Border.Color = SystemColors.ControlDark

                    ' From column 1 on, value and percentage cells of a total row take NumStyle
                    ' and the rest Subtotal1; column 0 keeps the tree column's style.
                    For j As Integer = 1 To .Cols.Count - 1
                        Select Case j
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(i, j, MyNumberColumnStyle)
                            Case Else
                                .SetCellStyle(i, j, MySubtotal1)
                        End Select
                    Next

                End If
            Next

            ' Widths are fitted again now that total rows carry labels and sums.
            For i = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next
            ' Tree.Show(1) sets the outline display to level 1, the level of the per-segment total
            ' rows under the grand total.
            .Tree.Show(1)
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Four-segment grid, built in the same passes as PrepareGridABC with a D style and a "Total D"
    ''' row. Each pass sits between BeginUpdate and EndUpdate instead of switching Redraw, and no
    ''' title style is created.
    ''' </summary>
    Private Sub PrepareGridABCD(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)
        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub

        Dim MyAStyle As CellStyle
        Dim MyBStyle As CellStyle
        Dim MyCStyle As CellStyle
        Dim MyDStyle As CellStyle

        ' Create and format the grid        
        With GridQueryResults
            ' Repainting waits until the EndUpdate that closes this pass.
            .BeginUpdate()

            If MyABCAnalysisMeasure.StyleA IsNot Nothing Then
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = MyABCAnalysisMeasure.StyleA.Font
                MyAStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                MyAStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                MyAStyle.Border.Color = SystemColors.ControlDark
            Else
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = New Font(.Font, FontStyle.Regular)
                MyAStyle.BackColor = Color.LightBlue
                MyAStyle.ForeColor = SystemColors.ControlText
                MyAStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleB IsNot Nothing Then
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = MyABCAnalysisMeasure.StyleB.Font
                MyBStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                MyBStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                MyBStyle.Border.Color = SystemColors.ControlDark
            Else
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = New Font(.Font, FontStyle.Regular)
                MyBStyle.BackColor = Color.Moccasin
                MyBStyle.ForeColor = SystemColors.ControlText
                MyBStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleC IsNot Nothing Then
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = MyABCAnalysisMeasure.StyleC.Font
                MyCStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                MyCStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                MyCStyle.Border.Color = SystemColors.ControlDark
            Else
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = New Font(.Font, FontStyle.Regular)
                MyCStyle.BackColor = Color.LightGray
                MyCStyle.ForeColor = SystemColors.ControlText
                MyCStyle.Border.Color = SystemColors.ControlDark
            End If

            ' With no StyleD on the measure, D rows default to LightSteelBlue, the colour
            ' PrepareGrid gives the empty area below the rows.
            If MyABCAnalysisMeasure.StyleD IsNot Nothing Then
                MyDStyle = .Styles.Add("DStyle")
                MyDStyle.Font = MyABCAnalysisMeasure.StyleD.Font
                MyDStyle.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
                MyDStyle.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
                MyDStyle.Border.Color = SystemColors.ControlDark
            Else
                MyDStyle = .Styles.Add("DStyle")
                MyDStyle.Font = New Font(.Font, FontStyle.Regular)
                MyDStyle.BackColor = Color.LightSteelBlue
                MyDStyle.ForeColor = SystemColors.ControlText
                MyDStyle.Border.Color = SystemColors.ControlDark
            End If

            ' Same shape as the ABC grid: five columns, three fixed, a title row and one row per
            ' cell; the number of segments changes only the styles and total captions.
            .Cols.Count = 5
            .Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

            'Left Side
            .Cols.Fixed = 3
            'Title
            .Rows.Fixed = 1
            .Cols(FIELD_VALUE).Format = "n"
            .EndUpdate()
        End With

        With GridQueryResults
            Dim i As Integer = 0
            Dim MyABCAnalysisCell As ABCAnalysisCell

            .BeginUpdate()

            Try

                '**************************************************
                'Title
                '**************************************************
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"

                '**************************************************
                'Set the style of the first row
                '**************************************************
                Dim MyCellStyle1 As CellStyle
                ' Each title cell's current style is read and set back as it is, so the titles
                ' keep the grid's own fixed-cell look.
                MyCellStyle1 = .GetCellStyle(0, FIELD_SEGMENT)
                .SetCellStyle(0, FIELD_SEGMENT, MyCellStyle1)
                MyCellStyle1 = .GetCellStyle(0, FIELD_NAME)
                .SetCellStyle(0, FIELD_NAME, MyCellStyle1)
                MyCellStyle1 = .GetCellStyle(0, FIELD_VALUE)
                .SetCellStyle(0, FIELD_VALUE, MyCellStyle1)
                MyCellStyle1 = .GetCellStyle(0, FIELD_PERCENTAGE)
                .SetCellStyle(0, FIELD_PERCENTAGE, MyCellStyle1)

                Dim j As Integer = 0

                For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                    j += 1
                    ' As in the ABC builder, row i + 1 holds cell i, and a None cell keeps an
                    ' empty segment text.
                    .Item(i + 1, FIELD_SEGMENT) = ""
                    Select Case MyABCAnalysisCell.FoundSegmentType
                        Case ABCSegmentTypeEnum.A
                            .Item(i + 1, FIELD_SEGMENT) = "A"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyAStyle)

                        Case ABCSegmentTypeEnum.B
                            .Item(i + 1, FIELD_SEGMENT) = "B"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyBStyle)


                        Case ABCSegmentTypeEnum.C
                            .Item(i + 1, FIELD_SEGMENT) = "C"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyCStyle)

                        ' D is the one case this builder adds to the ABC set; in the ABCD example
                        ' only the final 2 is D.
                        Case ABCSegmentTypeEnum.D
                            .Item(i + 1, FIELD_SEGMENT) = "D"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyDStyle)


                    End Select
                    .Item(i + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                    .Item(i + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                    .Item(i + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage

                    i = i + 1
                Next


            Catch ex As Exception
            End Try


            ' Sorting off and fixed-only merging, as in the ABC builder, keep the segment runs in
            ' place and let equal letters merge.
            .AllowSorting = AllowSortingEnum.None

            GridQueryResults.AllowMerging = AllowMergingEnum.FixedOnly
            Dim MyStartMerge As Integer = 0
            Dim MyEndMerge As Integer = .Cols.Fixed - 1
            For i = MyStartMerge To MyEndMerge
                .Cols(i).AllowMerging = True
            Next

            Dim MyStartAuto As Integer = 0
            Dim MyEndAuto As Integer = .Cols.Count - 1

            For i = MyStartAuto To MyEndAuto
                .AutoSizeCol(i)
            Next
            .EndUpdate()
        End With

        With GridQueryResults
            Dim i As Integer = 0


            .BeginUpdate()
            '**************************************************
            'Set the Tree Structure
            '**************************************************
            .Tree.Column = FIELD_SUBTOTAL
            .SubtotalPosition = SubtotalPositionEnum.AboveData


            '**************************************************
            'Prepare the Styles for the Subtotoals
            '**************************************************

            Dim MySubtotal0 As CellStyle
            MySubtotal0 = .Styles.Add("Subtotal0")
            MySubtotal0.Font = New Font(.Font, FontStyle.Regular)
            MySubtotal0.BackColor = Color.Honeydew
            MySubtotal0.ForeColor = SystemColors.ControlText
            MySubtotal0.TextAlign = TextAlignEnum.LeftCenter
            MySubtotal0.Border.Color = SystemColors.ControlDark

            Dim MyNumberColumnStyle As CellStyle
            MyNumberColumnStyle = .Styles.Add("NumStyle")
            MyNumberColumnStyle.Font = New Font(.Font, FontStyle.Regular)
            MyNumberColumnStyle.BackColor = Color.Honeydew
            MyNumberColumnStyle.ForeColor = SystemColors.ControlText
            MyNumberColumnStyle.TextAlign = TextAlignEnum.RightCenter
            MyNumberColumnStyle.Border.Color = SystemColors.ControlDark

            ' Column 0 and the top-left title cell take Subtotal0, as in the ABC builder.
            .Cols(0).Style = MySubtotal0

            ' Get the range of the fixed cells in the top left region of the grid.
            Dim rg As C1.Win.C1FlexGrid.CellRange
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                rg = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not rg.StyleNew.Equals(MySubtotal0) Then
                rg.Style = MySubtotal0
            End If

            Dim MyStartSub1 As Integer = .Cols.Fixed
            Dim MyEndSub1 As Integer = .Cols.Count - 2

            For i = MyStartSub1 To MyEndSub1
                .Subtotal(AggregateEnum.Sum, 0, 0, i, "Total {0}")

                ' As in the ABC builder, j runs only for 1, grouping the segment letters into
                ' "Total A" to "Total D".
                For j As Integer = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, j, j, i, "Total {0}")

                Next

            Next

            ' Total rows are found by IsNode after Subtotal has inserted them; with the ABCD
            ' example's four segments there are five: the grand total and "Total A" to "Total D".
            For i = 1 To .Rows.Count - 1
                If .Rows(i).IsNode Then
                    If MyABCAnalysisSimulation IsNot Nothing Then
                        Dim Mycaption As String
                        Mycaption = .Rows(i).Caption
                        If Mycaption = "Total " Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                            .Item(i, FIELD_SEGMENT) = "Total"
                            ' A + B + C + D equals the cell count, since SegmentNumber_D is the
                            ' count minus the other three; the ABCD example shows 6 Members.
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D) + " Members"
                        ElseIf Mycaption = "Total A" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                            .Item(i, FIELD_SEGMENT) = "A Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A) + " Members"
                        ElseIf Mycaption = "Total B" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                            .Item(i, FIELD_SEGMENT) = "B Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_B) + " Members"
                        ElseIf Mycaption = "Total C" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                            .Item(i, FIELD_SEGMENT) = "C Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_C) + " Members"
                        ElseIf Mycaption = "Total D" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                            .Item(i, FIELD_SEGMENT) = "D Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_D) + " Members"

                        End If
                    End If

                    Dim MySubtotal1 As CellStyle
                    MySubtotal1 = .Styles.Add("Subtotal1")
                    MySubtotal1.Font = New Font(.Font, FontStyle.Regular)
                    MySubtotal1.BackColor = Color.Honeydew
                    MySubtotal1.ForeColor = SystemColors.ControlText
                    MySubtotal1.TextAlign = TextAlignEnum.LeftCenter
                    MySubtotal1.Border.Color = SystemColors.ControlDark


                    ' Value and percentage cells of each total row take NumStyle, the other
                    ' columns from 1 on take Subtotal1.
                    For j As Integer = 1 To .Cols.Count - 1
                        Select Case j
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(i, j, MyNumberColumnStyle)
                            Case Else
                                .SetCellStyle(i, j, MySubtotal1)
                        End Select
                    Next
                End If
            Next

            ' Widths are fitted again once the total rows hold their labels.
            For i = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next

            ' Outline set to level 1, then one repaint for the whole pass at EndUpdate.
            .Tree.Show(1)
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Five-segment grid, built like PrepareGridABC in the same three passes, switching Redraw off
    ''' and on around each, with D and E styles and total rows.
    ''' </summary>
    Private Sub PrepareGridABCDE(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)

        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub

        Dim MyStyleRowHeader As CellStyle
        Dim MyAStyle As CellStyle
        Dim MyBStyle As CellStyle
        Dim MyCStyle As CellStyle
        Dim MyDStyle As CellStyle
        Dim MyEStyle As CellStyle

        ' Create and format the grid        

        With GridQueryResults
            .Redraw = False
            ' The title row gets its own centred Honeydew style, as in the ABC builder.
            MyStyleRowHeader = .Styles.Add("RowHeaderStyle")
            MyStyleRowHeader.Font = New Font(.Font, FontStyle.Regular)
            MyStyleRowHeader.BackColor = Color.Honeydew
            MyStyleRowHeader.ForeColor = SystemColors.ControlText
            MyStyleRowHeader.TextAlign = TextAlignEnum.CenterCenter
            MyStyleRowHeader.Border.Color = SystemColors.ControlDark

            If MyABCAnalysisMeasure.StyleA IsNot Nothing Then
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = MyABCAnalysisMeasure.StyleA.Font
                MyAStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                MyAStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                MyAStyle.Border.Color = SystemColors.ControlDark
            Else
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = New Font(.Font, FontStyle.Regular)
                MyAStyle.BackColor = Color.LightBlue
                MyAStyle.ForeColor = SystemColors.ControlText
                MyAStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleB IsNot Nothing Then
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = MyABCAnalysisMeasure.StyleB.Font
                MyBStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                MyBStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                MyBStyle.Border.Color = SystemColors.ControlDark
            Else
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = New Font(.Font, FontStyle.Regular)
                MyBStyle.BackColor = Color.Moccasin
                MyBStyle.ForeColor = SystemColors.ControlText
                MyBStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleC IsNot Nothing Then
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = MyABCAnalysisMeasure.StyleC.Font
                MyCStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                MyCStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                MyCStyle.Border.Color = SystemColors.ControlDark
            Else
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = New Font(.Font, FontStyle.Regular)
                MyCStyle.BackColor = Color.LightGray
                MyCStyle.ForeColor = SystemColors.ControlText
                MyCStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleD IsNot Nothing Then
                MyDStyle = .Styles.Add("DStyle")
                MyDStyle.Font = MyABCAnalysisMeasure.StyleD.Font
                MyDStyle.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
                MyDStyle.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
                MyDStyle.Border.Color = SystemColors.ControlDark
            Else
                MyDStyle = .Styles.Add("DStyle")
                MyDStyle.Font = New Font(.Font, FontStyle.Regular)
                MyDStyle.BackColor = Color.LightSteelBlue
                MyDStyle.ForeColor = SystemColors.ControlText
                MyDStyle.Border.Color = SystemColors.ControlDark
            End If

            ' With no StyleE on the measure, E rows default to LightYellow.
            If MyABCAnalysisMeasure.StyleE IsNot Nothing Then
                MyEStyle = .Styles.Add("EStyle")
                MyEStyle.Font = MyABCAnalysisMeasure.StyleE.Font
                MyEStyle.BackColor = MyABCAnalysisMeasure.StyleE.BackColor
                MyEStyle.ForeColor = MyABCAnalysisMeasure.StyleE.ForeColor
                MyEStyle.Border.Color = SystemColors.ControlDark
            Else
                MyEStyle = .Styles.Add("EStyle")
                MyEStyle.Font = New Font(.Font, FontStyle.Regular)
                MyEStyle.BackColor = Color.LightYellow
                MyEStyle.ForeColor = SystemColors.ControlText
                MyEStyle.Border.Color = SystemColors.ControlDark
            End If

            ' Five columns and one row per cell plus the title row, as in every builder here.
            .Cols.Count = 5
            .Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

            'Left Side
            .Cols.Fixed = 3
            'Title
            .Rows.Fixed = 1
            .Cols(FIELD_VALUE).Format = "n"
            .Redraw = True
        End With

        With GridQueryResults
            Dim i As Integer = 0
            Dim MyABCAnalysisCell As ABCAnalysisCell

            .Redraw = False
            Try
                '**************************************************
                'Title
                '**************************************************
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"


                '**************************************************
                'Set the style of the first row to be a darker header
                '**************************************************
                .SetCellStyle(0, FIELD_SEGMENT, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_NAME, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_VALUE, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_PERCENTAGE, MyStyleRowHeader)

                Dim j As Integer = 0

                ' Row i + 1 takes cell i; a cell still None gets no letter and no segment style.
                For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                    j += 1

                    .Item(i + 1, FIELD_SEGMENT) = ""
                    Select Case MyABCAnalysisCell.FoundSegmentType
                        Case ABCSegmentTypeEnum.A
                            .Item(i + 1, FIELD_SEGMENT) = "A"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyAStyle)

                        Case ABCSegmentTypeEnum.B
                            .Item(i + 1, FIELD_SEGMENT) = "B"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyBStyle)


                        Case ABCSegmentTypeEnum.C
                            .Item(i + 1, FIELD_SEGMENT) = "C"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyCStyle)

                        Case ABCSegmentTypeEnum.D
                            .Item(i + 1, FIELD_SEGMENT) = "D"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyDStyle)
                        ' E is the fifth segment letter; the ABCDE loop in PrepareGrid marks E
                        ' every cell left after D closes.
                        Case ABCSegmentTypeEnum.E
                            .Item(i + 1, FIELD_SEGMENT) = "E"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyEStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyEStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyEStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyEStyle)

                    End Select
                    .Item(i + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                    .Item(i + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                    .Item(i + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage

                    i = i + 1
                Next


            Catch ex As Exception
            End Try

            ' Sorting off and merging of fixed cells only, so the segment runs stay in place and
            ' equal letters can merge.
            .AllowSorting = AllowSortingEnum.None

            GridQueryResults.AllowMerging = AllowMergingEnum.FixedOnly
            Dim MyStartMerge As Integer = 0
            Dim MyEndMerge As Integer = .Cols.Fixed - 1
            For i = MyStartMerge To MyEndMerge
                .Cols(i).AllowMerging = True
            Next

            Dim MyStartAuto As Integer = 0
            Dim MyEndAuto As Integer = .Cols.Count - 1

            For i = MyStartAuto To MyEndAuto
                .AutoSizeCol(i)
            Next
            .Redraw = True
        End With

        With GridQueryResults
            Dim i As Integer = 0


            .Redraw = False
            '**************************************************
            'Set the Tree Structure
            '**************************************************
            .Tree.Column = FIELD_SUBTOTAL
            .SubtotalPosition = SubtotalPositionEnum.AboveData


            '**************************************************
            'Prepare the Styles for the Subtotoals
            '**************************************************

            Dim MySubtotal0 As CellStyle
            MySubtotal0 = .Styles.Add("Subtotal0")
            MySubtotal0.Font = New Font(.Font, FontStyle.Regular)
            MySubtotal0.BackColor = Color.Honeydew
            MySubtotal0.ForeColor = SystemColors.ControlText
            MySubtotal0.TextAlign = TextAlignEnum.LeftCenter
            MySubtotal0.Border.Color = SystemColors.ControlDark

            Dim MyNumberColumnStyle As CellStyle
            MyNumberColumnStyle = .Styles.Add("NumStyle")
            MyNumberColumnStyle.Font = New Font(.Font, FontStyle.Regular)
            MyNumberColumnStyle.BackColor = Color.Honeydew
            MyNumberColumnStyle.ForeColor = SystemColors.ControlText
            MyNumberColumnStyle.TextAlign = TextAlignEnum.RightCenter
            MyNumberColumnStyle.Border.Color = SystemColors.ControlDark


            ' Column 0 and the top-left title cell take Subtotal0.
            .Cols(0).Style = MySubtotal0
            ' Get the range of the fixed cells in the top left region of the grid.
            Dim rg As C1.Win.C1FlexGrid.CellRange
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                rg = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not rg.StyleNew.Equals(MySubtotal0) Then
                rg.Style = MySubtotal0
            End If

            ' Column 3 alone again; level 0 gives "Total " and level 1 here yields "Total A" to
            ' "Total E".
            Dim MyStartSub1 As Integer = .Cols.Fixed
            Dim MyEndSub1 As Integer = .Cols.Count - 2
            For i = MyStartSub1 To MyEndSub1
                .Subtotal(AggregateEnum.Sum, 0, 0, i, "Total {0}")

                For j As Integer = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, j, j, i, "Total {0}")

                Next

            Next

            ' Total rows are found by IsNode; in the ABCDE example there are six: the grand total
            ' and one for each of the five segments.
            For i = 1 To .Rows.Count - 1

                If .Rows(i).IsNode Then
                    If MyABCAnalysisSimulation IsNot Nothing Then
                        Dim Mycaption As String
                        Mycaption = .Rows(i).Caption
                        If Mycaption = "Total " Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                            .Item(i, FIELD_SEGMENT) = "Total"
                            ' Five counts adding up to the cell count, since SegmentNumber_E is
                            ' the remainder; 5 Members in the ABCDE example.
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D + MyABCAnalysisSimulation.SegmentNumber_E) + " Members"
                        ElseIf Mycaption = "Total A" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                            .Item(i, FIELD_SEGMENT) = "A Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A) + " Members"
                        ElseIf Mycaption = "Total B" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                            .Item(i, FIELD_SEGMENT) = "B Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_B) + " Members"
                        ElseIf Mycaption = "Total C" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                            .Item(i, FIELD_SEGMENT) = "C Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_C) + " Members"
                        ElseIf Mycaption = "Total D" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                            .Item(i, FIELD_SEGMENT) = "D Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_D) + " Members"
                        ElseIf Mycaption = "Total E" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageE
                            .Item(i, FIELD_SEGMENT) = "E Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_E) + " Members"

                        End If
                    End If

                    Dim MySubtotal1 As CellStyle
                    MySubtotal1 = .Styles.Add("Subtotal1")
                    MySubtotal1.Font = New Font(.Font, FontStyle.Regular)
                    MySubtotal1.BackColor = Color.Honeydew
                    MySubtotal1.ForeColor = SystemColors.ControlText
                    MySubtotal1.TextAlign = TextAlignEnum.LeftCenter
                    MySubtotal1.Border.Color = SystemColors.ControlDark

                    ' Value and percentage cells of each total row take NumStyle, the others from
                    ' column 1 on take Subtotal1.
                    For j As Integer = 1 To .Cols.Count - 1
                        Select Case j
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(i, j, MyNumberColumnStyle)
                            Case Else
                                .SetCellStyle(i, j, MySubtotal1)
                        End Select
                    Next
                End If
            Next

            ' Widths are fitted again once the total rows hold their labels.
            For i = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next
            ' Outline set to level 1 before Redraw is switched back on.
            .Tree.Show(1)
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Six-segment grid, the ABCDE builder's passes with an F style and a "Total F" row added.
    ''' </summary>
    Private Sub PrepareGridABCDEF(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)

        If MyABCAnalysisMeasure Is Nothing Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then Exit Sub
        If MyABCAnalysisMeasure.ABCAnalysisSimulation Is Nothing Then Exit Sub

        Dim MyStyleRowHeader As CellStyle
        Dim MyAStyle As CellStyle
        Dim MyBStyle As CellStyle
        Dim MyCStyle As CellStyle
        Dim MyDStyle As CellStyle
        Dim MyEStyle As CellStyle
        Dim MyFStyle As CellStyle

        ' Create and format the grid        

        With GridQueryResults
            .Redraw = False
            MyStyleRowHeader = .Styles.Add("RowHeaderStyle")
            MyStyleRowHeader.Font = New Font(.Font, FontStyle.Regular)
            MyStyleRowHeader.BackColor = Color.Honeydew
            MyStyleRowHeader.ForeColor = SystemColors.ControlText
            MyStyleRowHeader.TextAlign = TextAlignEnum.CenterCenter
            MyStyleRowHeader.Border.Color = SystemColors.ControlDark

            If MyABCAnalysisMeasure.StyleA IsNot Nothing Then
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = MyABCAnalysisMeasure.StyleA.Font
                MyAStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                MyAStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                MyAStyle.Border.Color = SystemColors.ControlDark
            Else
                MyAStyle = .Styles.Add("AStyle")
                MyAStyle.Font = New Font(.Font, FontStyle.Regular)
                MyAStyle.BackColor = Color.LightBlue
                MyAStyle.ForeColor = SystemColors.ControlText
                MyAStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleB IsNot Nothing Then
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = MyABCAnalysisMeasure.StyleB.Font
                MyBStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                MyBStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                MyBStyle.Border.Color = SystemColors.ControlDark
            Else
                MyBStyle = .Styles.Add("BStyle")
                MyBStyle.Font = New Font(.Font, FontStyle.Regular)
                MyBStyle.BackColor = Color.Moccasin
                MyBStyle.ForeColor = SystemColors.ControlText
                MyBStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleC IsNot Nothing Then
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = MyABCAnalysisMeasure.StyleC.Font
                MyCStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                MyCStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                MyCStyle.Border.Color = SystemColors.ControlDark
            Else
                MyCStyle = .Styles.Add("CStyle")
                MyCStyle.Font = New Font(.Font, FontStyle.Regular)
                MyCStyle.BackColor = Color.LightGray
                MyCStyle.ForeColor = SystemColors.ControlText
                MyCStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleD IsNot Nothing Then
                MyDStyle = .Styles.Add("DStyle")
                MyDStyle.Font = MyABCAnalysisMeasure.StyleD.Font
                MyDStyle.BackColor = MyABCAnalysisMeasure.StyleD.BackColor
                MyDStyle.ForeColor = MyABCAnalysisMeasure.StyleD.ForeColor
                MyDStyle.Border.Color = SystemColors.ControlDark
            Else
                MyDStyle = .Styles.Add("DStyle")
                MyDStyle.Font = New Font(.Font, FontStyle.Regular)
                MyDStyle.BackColor = Color.LightSteelBlue
                MyDStyle.ForeColor = SystemColors.ControlText
                MyDStyle.Border.Color = SystemColors.ControlDark
            End If

            If MyABCAnalysisMeasure.StyleE IsNot Nothing Then
                MyEStyle = .Styles.Add("EStyle")
                MyEStyle.Font = MyABCAnalysisMeasure.StyleE.Font
                MyEStyle.BackColor = MyABCAnalysisMeasure.StyleE.BackColor
                MyEStyle.ForeColor = MyABCAnalysisMeasure.StyleE.ForeColor
                MyEStyle.Border.Color = SystemColors.ControlDark
            Else
                MyEStyle = .Styles.Add("EStyle")
                MyEStyle.Font = New Font(.Font, FontStyle.Regular)
                MyEStyle.BackColor = Color.LightYellow
                MyEStyle.ForeColor = SystemColors.ControlText
                MyEStyle.Border.Color = SystemColors.ControlDark
            End If

            ' With no StyleF on the measure, F rows default to LightPink.
            If MyABCAnalysisMeasure.StyleF IsNot Nothing Then
                MyFStyle = .Styles.Add("FStyle")
                MyFStyle.Font = MyABCAnalysisMeasure.StyleF.Font
                MyFStyle.BackColor = MyABCAnalysisMeasure.StyleF.BackColor
                MyFStyle.ForeColor = MyABCAnalysisMeasure.StyleF.ForeColor
                MyFStyle.Border.Color = SystemColors.ControlDark
            Else
                MyFStyle = .Styles.Add("FStyle")
                MyFStyle.Font = New Font(.Font, FontStyle.Regular)
                MyFStyle.BackColor = Color.LightPink
                MyFStyle.ForeColor = SystemColors.ControlText
                MyFStyle.Border.Color = SystemColors.ControlDark
            End If

            ' Five columns and one row per cell plus the title row, so six cells give seven rows.
            .Cols.Count = 5
            .Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count + 1

            'Left Side
            .Cols.Fixed = 3
            'Title
            .Rows.Fixed = 1
            .Cols(FIELD_VALUE).Format = "n"
            .Redraw = True
        End With

        With GridQueryResults
            Dim i As Integer = 0
            Dim MyABCAnalysisCell As ABCAnalysisCell

            .Redraw = False
            Try
                '**************************************************
                'Title
                '**************************************************
                .Item(0, FIELD_SEGMENT) = "Segment"
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"


                '**************************************************
                'Set the style of the first row to be a darker header
                '**************************************************
                .SetCellStyle(0, FIELD_SEGMENT, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_NAME, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_VALUE, MyStyleRowHeader)
                .SetCellStyle(0, FIELD_PERCENTAGE, MyStyleRowHeader)


                Dim j As Integer = 0

                ' Row i + 1 takes cell i; a cell still None gets no letter and no segment style.
                For Each MyABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                    j += 1

                    .Item(i + 1, FIELD_SEGMENT) = ""
                    Select Case MyABCAnalysisCell.FoundSegmentType
                        Case ABCSegmentTypeEnum.A
                            .Item(i + 1, FIELD_SEGMENT) = "A"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyAStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyAStyle)

                        Case ABCSegmentTypeEnum.B
                            .Item(i + 1, FIELD_SEGMENT) = "B"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyBStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyBStyle)


                        Case ABCSegmentTypeEnum.C
                            .Item(i + 1, FIELD_SEGMENT) = "C"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyCStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyCStyle)

                        Case ABCSegmentTypeEnum.D
                            .Item(i + 1, FIELD_SEGMENT) = "D"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyDStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyDStyle)
                        Case ABCSegmentTypeEnum.E
                            .Item(i + 1, FIELD_SEGMENT) = "E"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyEStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyEStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyEStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyEStyle)
                        ' F rows take the F style; in the ABCDEF example only the last cell, the
                        ' 5, is F.
                        Case ABCSegmentTypeEnum.F
                            .Item(i + 1, FIELD_SEGMENT) = "F"
                            .SetCellStyle(i + 1, FIELD_SEGMENT, MyFStyle)
                            .SetCellStyle(i + 1, FIELD_NAME, MyFStyle)
                            .SetCellStyle(i + 1, FIELD_VALUE, MyFStyle)
                            .SetCellStyle(i + 1, FIELD_PERCENTAGE, MyFStyle)

                    End Select
                    .Item(i + 1, FIELD_NAME) = MyABCAnalysisCell.Caption
                    .Item(i + 1, FIELD_VALUE) = MyABCAnalysisCell.Value
                    .Item(i + 1, FIELD_PERCENTAGE) = MyABCAnalysisCell.FormattedPercentage

                    i = i + 1
                Next


            Catch ex As Exception
            End Try


            ' Sorting off and merging of fixed cells only, as in the other builders.
            .AllowSorting = AllowSortingEnum.None

            GridQueryResults.AllowMerging = AllowMergingEnum.FixedOnly
            Dim MyStartMerge As Integer = 0
            Dim MyEndMerge As Integer = .Cols.Fixed - 1
            For i = MyStartMerge To MyEndMerge
                .Cols(i).AllowMerging = True
            Next

            Dim MyStartAuto As Integer = 0
            Dim MyEndAuto As Integer = .Cols.Count - 1

            For i = MyStartAuto To MyEndAuto
                .AutoSizeCol(i)
            Next
            .Redraw = True
        End With

        With GridQueryResults
            Dim i As Integer = 0


            .Redraw = False
            '**************************************************
            'Set the Tree Structure
            '**************************************************
            .Tree.Column = FIELD_SUBTOTAL
            .SubtotalPosition = SubtotalPositionEnum.AboveData


            '**************************************************
            'Prepare the Styles for the Subtotoals
            '**************************************************

            Dim MySubtotal0 As CellStyle
            MySubtotal0 = .Styles.Add("Subtotal0")
            MySubtotal0.Font = New Font(.Font, FontStyle.Regular)
            MySubtotal0.BackColor = Color.Honeydew
            MySubtotal0.ForeColor = SystemColors.ControlText
            MySubtotal0.TextAlign = TextAlignEnum.LeftCenter
            MySubtotal0.Border.Color = SystemColors.ControlDark

            Dim MyNumberColumnStyle As CellStyle
            MyNumberColumnStyle = .Styles.Add("NumStyle")
            MyNumberColumnStyle.Font = New Font(.Font, FontStyle.Regular)
            MyNumberColumnStyle.BackColor = Color.Honeydew
            MyNumberColumnStyle.ForeColor = SystemColors.ControlText
            MyNumberColumnStyle.TextAlign = TextAlignEnum.RightCenter
            MyNumberColumnStyle.Border.Color = SystemColors.ControlDark


            ' Column 0 and the top-left title cell take Subtotal0.
            .Cols(0).Style = MySubtotal0
            ' Get the range of the fixed cells in the top left region of the grid.
            Dim rg As C1.Win.C1FlexGrid.CellRange
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                rg = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            If Not rg.StyleNew.Equals(MySubtotal0) Then
                rg.Style = MySubtotal0
            End If

            Dim MyStartSub1 As Integer = .Cols.Fixed
            Dim MyEndSub1 As Integer = .Cols.Count - 2
            For i = MyStartSub1 To MyEndSub1
                ' Column 3 alone again; level 0 gives "Total " and level 1 here yields "Total A"
                ' to "Total F".
                .Subtotal(AggregateEnum.Sum, 0, 0, i, "Total {0}")

                For j As Integer = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, j, j, i, "Total {0}")

                Next

            Next

            ' Total rows are found by IsNode; in the ABCDEF example there are seven: the grand
            ' total and one for each of the six segments.
            For i = 1 To .Rows.Count - 1
                If .Rows(i).IsNode Then
                    If MyABCAnalysisSimulation IsNot Nothing Then
                        Dim Mycaption As String
                        Mycaption = .Rows(i).Caption
                        If Mycaption = "Total " Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentage
                            .Item(i, FIELD_SEGMENT) = "Total"
                            ' Six counts adding up to the cell count, since SegmentNumber_F is the
                            ' remainder; 6 Members in the ABCDEF example.
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D + MyABCAnalysisSimulation.SegmentNumber_E + MyABCAnalysisSimulation.SegmentNumber_F) + " Members"
                        ElseIf Mycaption = "Total A" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageA
                            .Item(i, FIELD_SEGMENT) = "A Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_A) + " Members"
                        ElseIf Mycaption = "Total B" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageB
                            .Item(i, FIELD_SEGMENT) = "B Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_B) + " Members"
                        ElseIf Mycaption = "Total C" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageC
                            .Item(i, FIELD_SEGMENT) = "C Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_C) + " Members"
                        ElseIf Mycaption = "Total D" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageD
                            .Item(i, FIELD_SEGMENT) = "D Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_D) + " Members"
                        ElseIf Mycaption = "Total E" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageE
                            .Item(i, FIELD_SEGMENT) = "E Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_E) + " Members"
                        ElseIf Mycaption = "Total F" Then
                            .Item(i, FIELD_PERCENTAGE) = MyABCAnalysisSimulation.FormatedPercentageF
                            .Item(i, FIELD_SEGMENT) = "F Segment"
                            .Item(i, FIELD_NAME) = CStr(MyABCAnalysisSimulation.SegmentNumber_F) + " Members"


                        End If
                    End If

                    Dim MySubtotal1 As CellStyle
                    MySubtotal1 = .Styles.Add("Subtotal1")
                    MySubtotal1.Font = New Font(.Font, FontStyle.Regular)
                    MySubtotal1.BackColor = Color.Honeydew
                    MySubtotal1.ForeColor = SystemColors.ControlText
                    MySubtotal1.TextAlign = TextAlignEnum.LeftCenter
                    MySubtotal1.Border.Color = SystemColors.ControlDark

                    ' Value and percentage cells of each total row take NumStyle, the others from
                    ' column 1 on take Subtotal1.
                    For j As Integer = 1 To .Cols.Count - 1
                        Select Case j
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(i, j, MyNumberColumnStyle)
                            Case Else
                                .SetCellStyle(i, j, MySubtotal1)
                        End Select
                    Next
                End If
            Next

            ' Widths are fitted again once the total rows hold their labels.
            For i = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next
            ' Outline set to level 1 before Redraw is switched back on, which repaints the
            ' finished grid.
            .Tree.Show(1)
            .Redraw = True
        End With
    End Sub

#End Region

End Class
End Namespace
