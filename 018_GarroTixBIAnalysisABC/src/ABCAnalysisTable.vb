' Shows ABCAnalysisTableCell rows in a C1FlexGrid, split by position into consecutive segments A
' to F whose sizes come from percentages in an ABCAnalysisSimulation. PrepareGrid is the entry
' point. It copies the rows and builds a working clone of the simulation whose segment sizes are
' real row counts. It then tags each copied row with its segment, sums values per segment, and
' passes both to PrepareGridABCDEF. That method rebuilds the grid, colours rows by segment,
' inserts Sum subtotals per segment plus a grand total, and rewrites the subtotal rows' labels,
' member counts and percentages from the working clone. MeasureFormat must be set before
' PrepareGrid, because it is read only while the styles are built.
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Adomd.Constants
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid

''' <summary>
''' Keeps the caller's simulation, a working clone describing the rows now on screen, and a private
''' copy of the rows whose SegmentType fields the segmenting loops overwrite.
''' </summary>
Public Class ABCAnalysisTable

    ''' <summary>
    ''' InitializeComponent runs first so the grid and title controls exist before any property
    ''' setter, Recalculate or PrepareGrid touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Power Member"

    ' Properties
    Protected mvarShowHeaders As Boolean
    ''' <summary>
    ''' mvarShowTooltip and mvarShowMenu are only stored and returned by their properties; no code
    ''' in this class reads them for layout or drawing.
    ''' </summary>
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean
    ' Methods

    ''' <summary>
    ''' Ricalcola le dimensioni a seconda degli header
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)

        'richiamo l'evento omonimo della base class
        MyBase.Recalculate(mvarShowHeaders)

        ' Recalculate can run from the ShowHeaders setter while the grid control is absent; in
        ' that case only the base layout is done and the grid is left alone.
        If GridQueryResults Is Nothing Then Return

        'move
        Dim myPanelLocation As New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        ' The grid takes mvarPanelRect as it stands after the base call above, so that call must
        ' stay first for the grid to follow the new layout.
        Dim myPanelDimension As New Size(mvarPanelRect.Width, mvarPanelRect.Height)

        GridQueryResults.Location = myPanelLocation
        GridQueryResults.Size = myPanelDimension
    End Sub

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' An unchanged value returns at once, so re-assigning the same flag never triggers a
            ' re-layout.
            If mvarShowHeaders = Value Then Return
            mvarShowHeaders = Value
            ' The field is updated before Recalculate runs, and the base call inside Recalculate
            ' reads mvarShowHeaders, so the new value is the one the layout uses.
            Recalculate()
        End Set
    End Property

    ''' <summary>
    ''' Only stores the flag; setting it causes no redraw and no layout change here.
    ''' </summary>
    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set

    End Property

    ''' <summary>
    ''' Only stores the flag; nothing in this class reads it when building the grid.
    ''' </summary>
    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes SHTitle.Text directly, so the title label holds the caption and there is no
    ''' separate field; ResetLocalization sets it from a resource.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property

#End Region

#Region "Class Member"


    ' Constants
    Protected Const FIELD_SUBTOTAL As Integer = ABCSubtotalTypeEnum.ABCSubTotal
    ''' <summary>
    ''' These column indices come from ABCSubtotalTypeEnum members, so the grid's column order
    ''' follows that enum; PrepareGridABCDEF creates exactly five columns, so each value must lie in
    ''' 0 to 4.
    ''' </summary>
    Protected Const FIELD_SEGMENT As Integer = ABCSubtotalTypeEnum.ABCSegment
    Protected Const FIELD_NAME As Integer = ABCSubtotalTypeEnum.ABCCaption
    Protected Const FIELD_VALUE As Integer = ABCSubtotalTypeEnum.ABCValue
    Protected Const FIELD_PERCENTAGE As Integer = ABCSubtotalTypeEnum.ABCPercentage

    ' Variables
    Private mvarABCAnalysisSimulation As ABCAnalysisSimulation
    ''' <summary>
    ''' Stays Nothing until a PrepareGrid call gets past its empty-input checks, so readers of
    ''' CurrentABCAnalysisSimulation must allow for Nothing.
    ''' </summary>
    Private mvarCurrentABCAnalysisSimulation As ABCAnalysisSimulation = Nothing

    ''' <summary>
    ''' Applied to the value column, the value subtotal style and the D percentage style. It is read
    ''' only while PrepareGridABCDEF builds styles, so a change takes effect at the next PrepareGrid
    ''' call.
    ''' </summary>
    Public MeasureFormat As String = ""

    ''' <summary>
    ''' Private, zero-based copy of the caller's rows, replaced on every PrepareGrid call; the
    ''' segment loops set SegmentType on these copies.
    ''' </summary>
    Private mvarDataArray As Array

    ' Properties
    Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
        Get
            ' Returns the simulation as the caller passed it, whose SegmentNumber fields are read
            ' as percentages of the row count.
            Return mvarABCAnalysisSimulation
        End Get
    End Property
    ''' <summary>
    ''' Gives callers direct access to the grid that PrepareGridABCDEF fills, including its inserted
    ''' subtotal rows.
    ''' </summary>
    Public ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return GridQueryResults
        End Get
    End Property
    ''' <summary>
    ''' Working clone whose SegmentNumber fields are row counts and whose SegmentValue fields are
    ''' per-segment sums for the rows currently shown.
    ''' </summary>
    Public ReadOnly Property CurrentABCAnalysisSimulation() As ABCAnalysisSimulation
        Get
            Return mvarCurrentABCAnalysisSimulation
        End Get
    End Property

#End Region

#Region "Private Member"

    ' Methods
    Private Sub PrepareDataArray(ByRef MyDataArray As Array)
        ' Failures are swallowed. A Nothing element, or one that is not an ABCAnalysisTableCell,
        ' stops the copy, and the remaining slots of mvarDataArray stay Nothing.
        Try
            ' Array.CreateInstance with a single length gives a zero-based array, which the
            ' segment loops rely on when they compare each index with the segment counts.
            mvarDataArray = Array.CreateInstance(GetType(ABCAnalysisTableCell), MyDataArray.Length)

            Dim i As Integer
            ' The source and the copy share index i, so a source with a non-zero lower bound makes
            ' SetValue raise; the copy keeps its full length but holds no rows.
            For i = MyDataArray.GetLowerBound(0) To MyDataArray.GetUpperBound(0)
                Dim mvarTableRow As ABCAnalysisTableCell = MyDataArray.GetValue(i)
                ' Each slot holds the row's Clone, so later SegmentType writes reach the caller's
                ' objects only if Clone returns the same instance.
                mvarDataArray.SetValue(mvarTableRow.Clone(), i)
            Next i
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Segments are assigned purely by position: the first SegmentNumber_A rows become A, the next
    ''' ones B, and so on. The order of MyDataArray therefore decides which rows join which segment.
    ''' </summary>
    Friend Sub PrepareGrid(ByRef MyDataArray As Array, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)

        ' Nothing or empty input returns before anything changes, so the previous grid and both
        ' simulations stay as they were.
        If MyDataArray Is Nothing Then Return
        If MyDataArray.Length <= 0 Then Return

        ' After this call mvarDataArray, not MyDataArray, is the array that gets segmented and
        ' shown.
        PrepareDataArray(MyDataArray)

        ' PrepareDataArray fails silently, so its result is checked again; a copy that stopped
        ' part way still has its full length and passes these checks.
        If mvarDataArray Is Nothing Then Return
        If mvarDataArray.Length <= 0 Then Return

        ' MyABCAnalysisSimulation is not checked; if it is Nothing, the Clone call below raises
        ' out of PrepareGrid after the new rows were already copied.
        mvarABCAnalysisSimulation = MyABCAnalysisSimulation

        ' The clone receives row counts and sums, while the stored original keeps the percentages
        ' that every case below reads back to size its segments.
        mvarCurrentABCAnalysisSimulation = mvarABCAnalysisSimulation.Clone 'creiamo una istanza

        ' After Reset, ParentSum, RunningSum and Simulation are copied from the original, so these
        ' three match it whatever Reset did to them.
        mvarCurrentABCAnalysisSimulation.Reset()

        mvarCurrentABCAnalysisSimulation.ParentSum = mvarABCAnalysisSimulation.ParentSum
        mvarCurrentABCAnalysisSimulation.RunningSum = mvarABCAnalysisSimulation.RunningSum
        mvarCurrentABCAnalysisSimulation.Simulation = mvarABCAnalysisSimulation.Simulation

        Dim mySimulation As Double = 0

        ' Simulation picks the number of segments: three for ABC, four for ABCD, five for ABCDE,
        ' six for ABCDEF. In each case the last segment takes the rows left over. Any other value
        ' skips segmenting, and the grid is drawn from whatever SegmentType the copies already
        ' hold.
        Select Case mvarABCAnalysisSimulation.Simulation
            Case SimulationType.ABC

                ' Each size is a percentage of the row count, rounded by CInt, which rounds halves
                ' to even. With 10 rows, A = 20 and B = 30 give 2 and 3 rows; A = 25 gives 2.5,
                ' which rounds to 2.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = CInt(mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = CInt(mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * mvarDataArray.Length)

                ' A segment that rounds to zero rows is forced to one row, so it still appears
                ' with its own subtotal. For example, 4 rows with A = 10 gives 0.4, which rounds
                ' to 0 and becomes 1.
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1

                ' C takes every row that A and B did not: with 10 rows, A = 2 and B = 3 leave C =
                ' 5.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = mvarDataArray.Length - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B)

                ' An exception here, for example a Nothing row, ends segmenting early. Later rows
                ' keep their earlier SegmentType and the sums cover only the rows already seen,
                ' but the grid is still built.
                Try
                    Dim mvarTableRow As ABCAnalysisTableCell

                    Dim i As Integer
                    For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)

                        ' ABCAnalysisTableCell is compared with Nothing elsewhere, so it is a
                        ' reference type; assigning SegmentType through mvarTableRow changes the
                        ' stored copy itself.
                        mvarTableRow = mvarDataArray.GetValue(i)

                        ' Select Case True runs the first case whose test holds, so each
                        ' zero-based index lands in exactly one segment. With A = 2 and B = 3 over
                        ' 10 rows, rows 0–1 are A, rows 2–4 are B and rows 5–9 are C.
                        Select Case True
                            Case i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_A
                                ' Each value is added onto the clone's SegmentValue field as Reset
                                ' left it; these sums describe the segments actually drawn.
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += mvarTableRow.Value
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += mvarTableRow.Value
                            Case Else
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += mvarTableRow.Value
                        End Select

                    Next i
                Catch ex As Exception
                End Try

            ' Same rule with three percentage-based segments and D as the remainder. With 20 rows
            ' and A = 10, B = 20, C = 30, the counts are 2, 4 and 6, and D gets 8.
            Case SimulationType.ABCD
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = CInt(mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = CInt(mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = CInt(mvarABCAnalysisSimulation.SegmentNumber_C * 0.01 * mvarDataArray.Length)

                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1

                ' D takes all rows not claimed by A, B and C, after those three have been raised
                ' to at least one row each.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = mvarDataArray.Length - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C)

                Try
                    Dim mvarTableRow As ABCAnalysisTableCell

                    Dim i As Integer
                    For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)

                        mvarTableRow = mvarDataArray.GetValue(i)

                        Select Case True
                            Case i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_A
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += mvarTableRow.Value
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += mvarTableRow.Value
                            ' Bounds are cumulative: C covers indices from A+B up to A+B+C−1. With
                            ' counts 2, 4 and 6, C is rows 6 to 11.
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += mvarTableRow.Value
                            ' Every index at or beyond A+B+C falls here; with counts 2, 4 and 6
                            ' over 20 rows, that is rows 12 to 19.
                            Case Else
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_D
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D += mvarTableRow.Value
                        End Select

                    Next i

                Catch ex As Exception
                End Try
            ' Four percentage-based segments, with E as the remainder. With 10 rows and each of A
            ' to D at 10, every segment gets one row and E gets 6.
            Case SimulationType.ABCDE
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = CInt(mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = CInt(mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = CInt(mvarABCAnalysisSimulation.SegmentNumber_C * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = CInt(mvarABCAnalysisSimulation.SegmentNumber_D * 0.01 * mvarDataArray.Length)


                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 1

                ' E is whatever A to D leave, after each of those has been raised to at least one
                ' row.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_E = mvarDataArray.Length - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D)

                Try
                    Dim mvarTableRow As ABCAnalysisTableCell

                    Dim i As Integer
                    For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)

                        mvarTableRow = mvarDataArray.GetValue(i)

                        Select Case True
                            Case i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_A
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += mvarTableRow.Value
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += mvarTableRow.Value
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += mvarTableRow.Value
                            ' D starts where C ends. With one row each for A to C, D is index 3
                            ' only when it also has one row.
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_D
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D += mvarTableRow.Value
                            Case Else
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_E
                                mvarCurrentABCAnalysisSimulation.SegmentValue_E += mvarTableRow.Value
                        End Select

                    Next i

                Catch ex As Exception
                End Try
            ' Five percentage-based segments, with F as the remainder. With 50 rows and each of A
            ' to E at 10, each gets 5 rows and F gets 25.
            Case SimulationType.ABCDEF
                mvarCurrentABCAnalysisSimulation.SegmentNumber_A = CInt(mvarABCAnalysisSimulation.SegmentNumber_A * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_B = CInt(mvarABCAnalysisSimulation.SegmentNumber_B * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_C = CInt(mvarABCAnalysisSimulation.SegmentNumber_C * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_D = CInt(mvarABCAnalysisSimulation.SegmentNumber_D * 0.01 * mvarDataArray.Length)
                mvarCurrentABCAnalysisSimulation.SegmentNumber_E = CInt(mvarABCAnalysisSimulation.SegmentNumber_E * 0.01 * mvarDataArray.Length)

                If mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_A = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_B = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_C = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_D = 1
                If mvarCurrentABCAnalysisSimulation.SegmentNumber_E = 0 Then mvarCurrentABCAnalysisSimulation.SegmentNumber_E = 1

                ' F is the row count minus the five counts above, each already raised to at least
                ' one.
                mvarCurrentABCAnalysisSimulation.SegmentNumber_F = mvarDataArray.Length - (mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D + mvarCurrentABCAnalysisSimulation.SegmentNumber_E)

                Try
                    Dim mvarTableRow As ABCAnalysisTableCell

                    Dim i As Integer
                    For i = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)

                        mvarTableRow = mvarDataArray.GetValue(i)

                        Select Case True
                            Case i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_A
                                mvarCurrentABCAnalysisSimulation.SegmentValue_A += mvarTableRow.Value
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_B
                                mvarCurrentABCAnalysisSimulation.SegmentValue_B += mvarTableRow.Value
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_C
                                mvarCurrentABCAnalysisSimulation.SegmentValue_C += mvarTableRow.Value
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_D
                                mvarCurrentABCAnalysisSimulation.SegmentValue_D += mvarTableRow.Value
                            ' E spans from the running total of A to D up to one short of the
                            ' running total of A to E.
                            Case i >= mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D AndAlso i < mvarCurrentABCAnalysisSimulation.SegmentNumber_A + mvarCurrentABCAnalysisSimulation.SegmentNumber_B + mvarCurrentABCAnalysisSimulation.SegmentNumber_C + mvarCurrentABCAnalysisSimulation.SegmentNumber_D + mvarCurrentABCAnalysisSimulation.SegmentNumber_E
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_E
                                mvarCurrentABCAnalysisSimulation.SegmentValue_E += mvarTableRow.Value
                            ' Every index past the first five segments lands in F.
                            Case Else
                                mvarTableRow.SegmentType = ABCSegmentTypeEnum.ABCSegment_F
                                mvarCurrentABCAnalysisSimulation.SegmentValue_F += mvarTableRow.Value
                        End Select

                    Next i

                Catch ex As Exception
                End Try
        End Select

        ' The working clone, not the caller's simulation, is passed on, so subtotal rows show row
        ' counts and the clone's percentage values.
        PrepareGridABCDEF(mvarDataArray, mvarCurrentABCAnalysisSimulation)

    End Sub
    ''' <summary>
    ''' Rebuilds the grid in three BeginUpdate/EndUpdate passes: styles and shape, row contents,
    ''' then subtotals with their labels. Each pass depends on the one before: subtotals need the
    ''' filled rows, and the labels need the inserted subtotal rows.
    ''' </summary>
    Private Sub PrepareGridABCDEF(ByRef MyDataArray As Array, ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)

        ' Returns without clearing, so an empty array leaves the previous table on screen.
        If MyDataArray Is Nothing Then Return
        If MyDataArray.Length <= 0 Then Return
        Dim i As Integer

        ' Clear empties the grid before new styles are added and the column and row counts are set
        ' again below.
        GridQueryResults.Clear()

        With GridQueryResults

            .BeginUpdate()

            ' assegno gli stlii
            Dim myStyleHeader As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("RowHeaderStyle")
            ' The header style centres its text. The six segment styles only set colours, and each
            ' P variant adds a number format for the percentage column.
            With myStyleHeader
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.Honeydew
                .ForeColor = SystemColors.ControlText
                .TextAlign = TextAlignEnum.CenterCenter
                .Border.Color = SystemColors.ControlDark
            End With

            Dim myStyleA As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("AStyle")
            With myStyleA
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightBlue
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
            End With

            Dim myStyleB As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("BStyle")
            With myStyleB
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.Moccasin
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
            End With

            Dim myStyleC As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("CStyle")
            With myStyleC
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightGray
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
            End With

            Dim myStyleD As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("DStyle")
            With myStyleD
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightSteelBlue
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
            End With

            Dim myStyleE As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("EStyle")

            With myStyleE
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightYellow
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
            End With

            Dim myStyleF As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("FStyle")

            With myStyleF
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightPink
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
            End With

            ' AStyleP to FStyleP pair with AStyle to FStyle by colour, so a row's percentage cell
            ' keeps its segment's background.
            Dim myStyleAP As C1.Win.C1FlexGrid.CellStyle = _
           .Styles.Add("AStyleP")
            With myStyleAP
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightBlue
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
                ' In a 0.00% format the value is multiplied by 100, so a Percentage of 0.125
                ' displays as 12.50%.
                .Format = "0.00%"
            End With

            Dim myStyleBP As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("BStyleP")
            With myStyleBP
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.Moccasin
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
                .Format = "0.00%"
            End With

            Dim myStyleCP As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("CStyleP")
            With myStyleCP
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightGray
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
                .Format = "0.00%"
            End With

            Dim myStyleDP As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("DStyleP")
            With myStyleDP
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightSteelBlue
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
                .Format = MeasureFormat
            End With

            Dim myStyleEP As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("EStyleP")
            With myStyleEP
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightYellow
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
                .Format = "0.00%"
            End With

            Dim myStyleFP As C1.Win.C1FlexGrid.CellStyle = _
            .Styles.Add("FStyleP")
            With myStyleFP
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.LightPink
                .ForeColor = SystemColors.ControlText
                .Border.Color = SystemColors.ControlDark
                .Format = "0.00%"
            End With

            ' Five columns, plus one grid row per array element and header row 0; data element i
            ' therefore lives in grid row i + 1.
            .Cols.Count = 5
            .Rows.Count = MyDataArray.Length + 1

            ' The header row and the first three columns are fixed. The subtotal loop below starts
            ' at the first non-fixed column, 3.
            .Cols.Fixed = 3
            .Rows.Fixed = 1

            ' This sets MeasureFormat as the number format of the whole value column.
            .Cols(FIELD_VALUE).Format = MeasureFormat

            .EndUpdate()
        End With

        'end prepare grid

        With GridQueryResults

            .BeginUpdate()

            ' An exception while filling rows is swallowed; the remaining rows stay blank, but
            ' merging, sizing and subtotals still run.
            Try
                ' assegno le intestazioni
                .Item(0, FIELD_SEGMENT) = "Segment"
                ' Row 0 holds the column titles, and all four titled cells get the centred header
                ' style.
                .Item(0, FIELD_NAME) = "Display Name"
                .Item(0, FIELD_VALUE) = "Value"
                .Item(0, FIELD_PERCENTAGE) = "Percentage"


                .SetCellStyle(0, FIELD_SEGMENT, .Styles("RowHeaderStyle"))
                .SetCellStyle(0, FIELD_NAME, .Styles("RowHeaderStyle"))
                .SetCellStyle(0, FIELD_VALUE, .Styles("RowHeaderStyle"))
                .SetCellStyle(0, FIELD_PERCENTAGE, .Styles("RowHeaderStyle"))

                ' Row i of the array maps to grid row i + 1, because the array from
                ' PrepareDataArray is zero-based and row 0 is the header.
                Dim mvarABCAnalysisTableCell As ABCAnalysisTableCell


                For i = MyDataArray.GetLowerBound(0) To MyDataArray.GetUpperBound(0)


                    mvarABCAnalysisTableCell = MyDataArray.GetValue(i)

                    ' Nothing elements are skipped and leave their grid row empty; these appear
                    ' when PrepareDataArray stopped early.
                    If Not mvarABCAnalysisTableCell Is Nothing Then

                        'assegniamo un nome al segmento
                        .Item(i + 1, FIELD_SEGMENT) = ""

                        ' A SegmentType outside A to F leaves the segment cell as the empty string
                        ' set just above, with default styling.
                        Select Case mvarABCAnalysisTableCell.SegmentType
                            Case ABCSegmentTypeEnum.ABCSegment_A

                                ' The segment letter is written as text, and each row's cells take
                                ' that segment's colour.
                                .Item(i + 1, FIELD_SEGMENT) = "A"

                                .SetCellStyle(i + 1, FIELD_SEGMENT, .Styles("AStyle"))
                                .SetCellStyle(i + 1, FIELD_NAME, .Styles("AStyle"))
                                .SetCellStyle(i + 1, FIELD_VALUE, .Styles("AStyle"))
                                .SetCellStyle(i + 1, FIELD_PERCENTAGE, .Styles("AStyleP"))

                            Case ABCSegmentTypeEnum.ABCSegment_B

                                .Item(i + 1, FIELD_SEGMENT) = "B"

                                .SetCellStyle(i + 1, FIELD_SEGMENT, .Styles("BStyle"))
                                .SetCellStyle(i + 1, FIELD_NAME, .Styles("BStyle"))
                                .SetCellStyle(i + 1, FIELD_VALUE, .Styles("BStyle"))
                                .SetCellStyle(i + 1, FIELD_PERCENTAGE, .Styles("BStyleP"))
                            Case ABCSegmentTypeEnum.ABCSegment_C

                                .Item(i + 1, FIELD_SEGMENT) = "C"

                                .SetCellStyle(i + 1, FIELD_SEGMENT, .Styles("CStyle"))
                                .SetCellStyle(i + 1, FIELD_NAME, .Styles("CStyle"))
                                .SetCellStyle(i + 1, FIELD_VALUE, .Styles("CStyle"))
                                .SetCellStyle(i + 1, FIELD_PERCENTAGE, .Styles("CStyleP"))
                            Case ABCSegmentTypeEnum.ABCSegment_D

                                .Item(i + 1, FIELD_SEGMENT) = "D"

                                .SetCellStyle(i + 1, FIELD_SEGMENT, .Styles("DStyle"))
                                .SetCellStyle(i + 1, FIELD_NAME, .Styles("DStyle"))
                                .SetCellStyle(i + 1, FIELD_VALUE, .Styles("DStyle"))
                                .SetCellStyle(i + 1, FIELD_PERCENTAGE, .Styles("DStyleP"))
                            Case ABCSegmentTypeEnum.ABCSegment_E

                                .Item(i + 1, FIELD_SEGMENT) = "E"

                                .SetCellStyle(i + 1, FIELD_SEGMENT, .Styles("EStyle"))
                                .SetCellStyle(i + 1, FIELD_NAME, .Styles("EStyle"))
                                .SetCellStyle(i + 1, FIELD_VALUE, .Styles("EStyle"))
                                .SetCellStyle(i + 1, FIELD_PERCENTAGE, .Styles("EStyleP"))
                            Case ABCSegmentTypeEnum.ABCSegment_F

                                .Item(i + 1, FIELD_SEGMENT) = "F"

                                .SetCellStyle(i + 1, FIELD_SEGMENT, .Styles("FStyle"))
                                .SetCellStyle(i + 1, FIELD_NAME, .Styles("FStyle"))
                                .SetCellStyle(i + 1, FIELD_VALUE, .Styles("FStyle"))
                                .SetCellStyle(i + 1, FIELD_PERCENTAGE, .Styles("FStyleP"))
                        End Select

                        ' Caption, value and percentage are written for every non-Nothing row,
                        ' whatever its segment.
                        .Item(i + 1, FIELD_NAME) = mvarABCAnalysisTableCell.Caption
                        .Item(i + 1, FIELD_VALUE) = mvarABCAnalysisTableCell.Value
                        .Item(i + 1, FIELD_PERCENTAGE) = mvarABCAnalysisTableCell.Percentage

                    End If
                Next i

            Catch ex As Exception
            End Try


            ' Sorting is off, so the user cannot reorder rows; position decides segments, and
            ' subtotals group contiguous runs.
            .AllowSorting = AllowSortingEnum.None

            ' With Free merging and merging enabled on columns 0 to 2, equal adjacent values in
            ' those columns are drawn as one cell.
            .AllowMerging = AllowMergingEnum.Free

            'merge cells
            For i = 0 To .Cols.Fixed - 1
                .Cols(i).AllowMerging = True
            Next i

            ' Column widths are fitted to the new contents before subtotals are added; they are
            ' fitted again at the end.
            For i = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next i

            .EndUpdate()
        End With

        With GridQueryResults

            .BeginUpdate()

            ' Column 0 holds the outline tree that the subtotal rows form.
            .Tree.Column = 0 ' set tree indents on column 0
            ' Subtotal rows are inserted below the data rows of each group.
            .SubtotalPosition = SubtotalPositionEnum.BelowData

            ' create a style for subtotals
            Dim mySubtotalsStyle As CellStyle
            ' Subtotal0 becomes column 0's style below and is also applied to the top-left header
            ' cell.
            mySubtotalsStyle = .Styles.Add("Subtotal0")
            mySubtotalsStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mySubtotalsStyle.BackColor = Color.Honeydew
            mySubtotalsStyle.ForeColor = SystemColors.ControlText
            mySubtotalsStyle.TextAlign = TextAlignEnum.LeftCenter
            mySubtotalsStyle.Border.Color = SystemColors.ControlDark

            'Formattiamo le colonne numeriche
            Dim myNumStyle As C1.Win.C1FlexGrid.CellStyle = _
           .Styles.Add("NumStyle")
            ' NumStyle right-aligns subtotal values in MeasureFormat; NumStyle1 shows subtotal
            ' percentages as 0.00%. LowerSubPart applies both.
            With myNumStyle
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.Honeydew
                .ForeColor = SystemColors.ControlText
                .TextAlign = TextAlignEnum.RightCenter
                .Border.Color = SystemColors.ControlDark
                .Format = MeasureFormat
            End With

            Dim myNumStyle1 As C1.Win.C1FlexGrid.CellStyle = _
           .Styles.Add("NumStyle1")
            With myNumStyle1
                .Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                .BackColor = Color.Honeydew
                .ForeColor = SystemColors.ControlText
                .TextAlign = TextAlignEnum.RightCenter
                .Border.Color = SystemColors.ControlDark
                .Format = "0.00%"
            End With
            ' apply style also to Caption Column
            .Cols(0).Style = mySubtotalsStyle

            ' apply style to blank cells
            Dim rng As CellRange
            ' With one fixed row and three fixed columns, this range is just the top-left cell (0,
            ' 0); rng is assigned only inside this If.
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                rng = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If
            ' The style is reassigned only when the cell's current style differs from the subtotal
            ' style.
            If Not rng.StyleNew.Equals(mySubtotalsStyle) Then
                rng.Style = mySubtotalsStyle
            End If


            'Subtotals

            Dim c As Integer
            ' With Cols.Fixed = 3 and Cols.Count = 5, this loop runs once, for column 3, so only
            ' that column is summed. The first call adds the level-0 total, grouped on column 0,
            ' with the caption Total {0}.
            For c = .Cols.Fixed To .Cols.Count - 2

                ' calculate on all numeric columns
                .Subtotal(AggregateEnum.Sum, 0, 0, c, "Total {0}")
                Dim cc As Integer
                ' Cols.Fixed − 2 is 1, so the inner loop runs once and adds level-1 subtotals
                ' grouped on column 1, one per run of equal adjacent values.
                For cc = 1 To .Cols.Fixed - 2
                    .Subtotal(AggregateEnum.Sum, cc, cc, c, "Total {0}")
                Next

            Next

            'End Subtotals

            ' put formatted percentage in the grand total
            For i = 1 To .Rows.Count - 1
                ' Rows.Count now includes the inserted subtotal rows, and IsNode picks out exactly
                ' those rows.
                If .Rows(i).IsNode Then ' this is a subtotal row
                    If Not MyABCAnalysisSimulation Is Nothing Then
                        ' The caption is Total {0} with the group's value filled in: Total
                        ' followed by a space for an empty group value, or Total A and so on for a
                        ' segment letter. A caption matching none of the cases keeps the grid's
                        ' own text.
                        Dim myCaption As String = .Rows(i).Caption
                        Select Case myCaption
                            ' In the grand-total row, column 4 gets the overall percentage, column
                            ' 1 the word Total, and column 2 the member count.
                            Case "Total "
                                .Item(i, 4) = MyABCAnalysisSimulation.Percentage
                                .Item(i, 1) = "Total"
                                ' The count sums all six segment counts. For example, counts 2, 3
                                ' and 5 with D, E and F at zero give 10 Members.
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A + MyABCAnalysisSimulation.SegmentNumber_B + MyABCAnalysisSimulation.SegmentNumber_C + MyABCAnalysisSimulation.SegmentNumber_D + MyABCAnalysisSimulation.SegmentNumber_E + MyABCAnalysisSimulation.SegmentNumber_F).ToString & " Members"
                            ' Each segment subtotal row gets that segment's percentage, a Segment
                            ' label, and its own row count from the working clone.
                            Case "Total A"
                                .Item(i, 4) = MyABCAnalysisSimulation.PercentageA
                                .Item(i, 1) = "A Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_A).ToString & " Members"
                            Case "Total B"
                                .Item(i, 4) = MyABCAnalysisSimulation.PercentageB
                                .Item(i, 1) = "B Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_B).ToString & " Members"
                            Case "Total C"
                                .Item(i, 4) = MyABCAnalysisSimulation.PercentageC
                                .Item(i, 1) = "C Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_C).ToString & " Members"
                            Case "Total D"
                                .Item(i, 4) = MyABCAnalysisSimulation.PercentageD
                                .Item(i, 1) = "D Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_D).ToString & " Members"
                            Case "Total E"
                                .Item(i, 4) = MyABCAnalysisSimulation.PercentageE
                                .Item(i, 1) = "E Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_E).ToString & " Members"
                            Case "Total F"
                                .Item(i, 4) = MyABCAnalysisSimulation.PercentageF
                                .Item(i, 1) = "F Segment"
                                .Item(i, 2) = (MyABCAnalysisSimulation.SegmentNumber_F).ToString & " Members"
                        End Select
                    End If

                    ' Subtotal rows get a left-aligned Honeydew style for their text cells, passed
                    ' to LowerSubPart together with the two number styles.
                    mySubtotalsStyle = .Styles.Add("Subtotal1")
                    mySubtotalsStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
                    mySubtotalsStyle.BackColor = Color.Honeydew
                    mySubtotalsStyle.ForeColor = SystemColors.ControlText
                    mySubtotalsStyle.TextAlign = TextAlignEnum.LeftCenter
                    mySubtotalsStyle.Border.Color = SystemColors.ControlDark

                    ' Styling runs after the row's text is written, so the restyled cells keep the
                    ' values set above.
                    LowerSubPart(GridQueryResults, myNumStyle, myNumStyle1, mySubtotalsStyle, i)

                End If
            Next

            ' Widths are fitted again because the subtotal labels and member counts can be wider
            ' than the data.
            For i = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next


            ' The level passed to Tree.Show sets how far the outline opens. The Subtotal calls put
            ' the grand total at level 0 and the segment subtotals at level 1.
            .Tree.Show(2)

            .EndUpdate()
        End With

    End Sub
    ''' <summary>
    ''' Styles every column of subtotal row i except column 0, which keeps the column style set
    ''' earlier. The value column gets myNumStyle, the percentage column myNumStyle1, and the rest
    ''' mySubStyle.
    ''' </summary>
    Private Sub LowerSubPart(ByRef GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid, ByVal myNumStyle As CellStyle, ByVal myNumStyle1 As CellStyle, ByVal mySubStyle As CellStyle, ByVal i As Integer)

        ' The loop starts at 1, leaving the tree column 0 untouched.
        For c As Integer = 1 To GridQueryResults.Cols.Count - 1

            Select Case c
                ' Value and percentage cells get the right-aligned number styles so their totals
                ' keep their formats.
                Case FIELD_VALUE
                    GridQueryResults.SetCellStyle(i, c, myNumStyle)
                Case FIELD_PERCENTAGE
                    GridQueryResults.SetCellStyle(i, c, myNumStyle1)
                Case Else
                    GridQueryResults.SetCellStyle(i, c, mySubStyle)
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Sets the title from the resource ELEMENT_ABC_EXPECTED. Any exception is ignored, and the
    ''' title keeps its previous text.
    ''' </summary>
    Public Sub ResetLocalization()
        Try

            Me.Caption = My.Resources.CubePlayerLocalization.ELEMENT_ABC_EXPECTED

        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
