' The table of FormABCAnalysisView (query results), as StaticABCAnalysisTableSource.vb is the table of
' StaticFormABCAnalysisView (static reports); it reads the query view's ABCAnalysisMeasure.
Imports GarroTix.BIAnalysis.ABC
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Utility

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Shows the result of an ABC analysis as a grouped table in a C1FlexGrid hosted by the
''' super-header control. PrepareGrid takes an ABCAnalysisMeasure and labels each of its cells A, B
''' or C by position, using the counts in the measure's summary. It writes one detail row per cell,
''' then has the grid insert a grand total and one subtotal per segment, and fills their text
''' columns from the summary. Recalculate only fits the grid into the base control's panel
''' rectangle, and it runs again whenever ShowHeaders changes.
''' </summary>
Public Class ABCAnalysisTableSource
    Inherits SuperHeaderControl

    Public Sub New()

        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

#Region "Variables"

    ''' <summary>
    ''' Backing fields for the Show* properties. Of these, only mvarShowHeaders is read back here:
    ''' Recalculate passes it to the base class.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean
    ''' <summary>
    ''' Column indices of the grid. Column 0 is the outline (tree) column and is never given a
    ''' value. Columns 0 to 2 are fixed, and only column 3 is summed in the subtotals.
    ''' </summary>
    Protected Const FIELD_SUBTOTAL As Integer = 0
    Protected Const FIELD_SEGMENT As Integer = 1
    Protected Const FIELD_NAME As Integer = 2
    Protected Const FIELD_VALUE As Integer = 3
    Protected Const FIELD_PERCENTAGE As Integer = 4

    ''' <summary>
    ''' Set only by PrepareGrid after its input checks pass, so an early exit leaves the summary
    ''' from the previous successful call in place.
    ''' </summary>
    Private mvarABCAnalysisSummary As ABCAnalysisSummary

#End Region

#Region "Procedures"

    ''' <summary>
    ''' The MyShowHeaders argument is ignored: the base always gets the stored ShowHeaders value, so
    ''' calls with no argument still honour the property.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)

        ' The base call comes first because it computes mvarPanelRect, which the grid is then
        ' moved and resized into.
        MyBase.Recalculate(mvarShowHeaders)

        If Me.GridQueryResults Is Nothing Then
            Exit Sub
        End If

        Dim PPos As Point = New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim PSize As Size = New Size(mvarPanelRect.Width, mvarPanelRect.Height)
        Me.GridQueryResults.Location = PPos
        Me.GridQueryResults.Size = PSize

    End Sub

#End Region

#Region "Properties"

    Public Overridable Property ShowHeaders() As Boolean
        Get
            ShowHeaders = mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Returning when the value is unchanged avoids a needless re-layout through
            ' Recalculate.
            If mvarShowHeaders = Value Then Exit Property
            mvarShowHeaders = Value
            Recalculate()
        End Set
    End Property

    ''' <summary>
    ''' ShowMenu and ShowToolTip only store their values, and nothing in this class reads them.
    ''' </summary>
    Public Overridable Property ShowMenu() As Boolean
        Get
            ShowMenu = mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property

    Public Overridable Property ShowToolTip() As Boolean
        Get
            ShowToolTip = mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' Caption is the text of the SHTitle header label, so reading and writing go straight to that
    ''' control.
    ''' </summary>
    Public Overridable Property Caption() As String
        'modificare la proprietà "Text" e viceversa
        Get
            Return Me.SHTitle.Text
        End Get
        Set(ByVal value As String)
            Me.SHTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the summary that the last successful PrepareGrid stored.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisSummary() As ABCAnalysisSummary
        Get
            Return mvarABCAnalysisSummary
        End Get
    End Property

    Public ReadOnly Property GridQueryControl() As C1FlexGrid
        Get
            Return Me.GridQueryResults
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the whole grid from scratch on each call. The segment of each cell follows from its
    ''' position in ABCAnalysisCells, so the order of that collection decides which members land in
    ''' A, B and C. The method also writes SegmentType back into every cell of the measure.
    ''' </summary>
    Friend Sub PrepareGrid(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)

        ' Clearing is best effort: any exception is swallowed, so the rebuild goes on even if the
        ' reset fails.
        Try
            ClearGrid(Me.GridQueryResults)
            ClearGridStyles(Me.GridQueryResults)

            Me.GridQueryResults.Styles.Highlight.Clear(StyleElementFlags.All)
            Me.GridQueryResults.Styles.EmptyArea.BackColor = Color.LightSteelBlue
        Catch ex As Exception
        End Try

        ' A missing measure, an empty cell list or a missing summary leaves the grid cleared and
        ' stops here, before any style or row is created.
        If MyABCAnalysisMeasure Is Nothing Then
            Exit Sub
        ElseIf MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then
            Exit Sub
        ElseIf MyABCAnalysisMeasure.ABCAnalysisSummary Is Nothing Then
            Exit Sub
        End If

        ' Kept for the subtotal captions and for the ABCAnalysisSummary property.
        mvarABCAnalysisSummary = MyABCAnalysisMeasure.ABCAnalysisSummary

        Dim RowHeaderStyle As CellStyle
        Dim AStyle As CellStyle
        Dim BStyle As CellStyle
        Dim CStyle As CellStyle

        'Inizialize the grid that shows the query results
        With Me.GridQueryResults

            .Redraw = False

            'Prepare Styles
            RowHeaderStyle = .Styles.Add("RowHeaderStyle")
            RowHeaderStyle.Font = New Font(.Font, FontStyle.Regular)
            RowHeaderStyle.BackColor = Color.Honeydew
            RowHeaderStyle.ForeColor = SystemColors.ControlText
            RowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
            RowHeaderStyle.Border.Color = SystemColors.ControlDark

            ' Each segment style copies font and colours from the measure's StyleA, StyleB or
            ' StyleC when one is set; otherwise it falls back to a fixed default colour.
            If MyABCAnalysisMeasure.StyleA IsNot Nothing Then
                AStyle = .Styles.Add("AStyle")
                AStyle.Font = MyABCAnalysisMeasure.StyleA.Font
                AStyle.BackColor = MyABCAnalysisMeasure.StyleA.BackColor
                AStyle.ForeColor = MyABCAnalysisMeasure.StyleA.ForeColor
                AStyle.Border.Color = SystemColors.ControlDark
            Else
                AStyle = .Styles.Add("AStyle")
                AStyle.Font = New Font(.Font, FontStyle.Regular)
                AStyle.BackColor = Color.LightBlue
                AStyle.ForeColor = SystemColors.ControlText
                AStyle.Border.Color = SystemColors.ControlDark
            End If
            If MyABCAnalysisMeasure.StyleB IsNot Nothing Then
                BStyle = .Styles.Add("BStyle")
                BStyle.Font = MyABCAnalysisMeasure.StyleB.Font
                BStyle.BackColor = MyABCAnalysisMeasure.StyleB.BackColor
                BStyle.ForeColor = MyABCAnalysisMeasure.StyleB.ForeColor
                BStyle.Border.Color = SystemColors.ControlDark
            Else
                BStyle = .Styles.Add("BStyle")
                BStyle.Font = New Font(.Font, FontStyle.Regular)
                BStyle.BackColor = Color.Moccasin
                BStyle.ForeColor = SystemColors.ControlText
                BStyle.Border.Color = SystemColors.ControlDark
            End If
            If MyABCAnalysisMeasure.StyleC IsNot Nothing Then
                CStyle = .Styles.Add("CStyle")
                CStyle.Font = MyABCAnalysisMeasure.StyleC.Font
                CStyle.BackColor = MyABCAnalysisMeasure.StyleC.BackColor
                CStyle.ForeColor = MyABCAnalysisMeasure.StyleC.ForeColor
                CStyle.Border.Color = SystemColors.ControlDark
            Else
                CStyle = .Styles.Add("CStyle")
                CStyle.Font = New Font(.Font, FontStyle.Regular)
                CStyle.BackColor = Color.LightGray
                CStyle.ForeColor = SystemColors.ControlText
                CStyle.Border.Color = SystemColors.ControlDark
            End If

            ' One header row plus one row per cell. For example, 10 cells give 11 rows before the
            ' subtotal rows are inserted.
            .Cols.Count = 5
            .Rows.Count = MyABCAnalysisMeasure.ABCAnalysisCells.Count() + 1
            'metto 3 colonne in "readonly"
            .Cols.Fixed = 3
            .Rows.Fixed = 1

            'imposto il formato con cui mostrare il numero
            .Cols(3).Format = "n"

            .Redraw = True

        End With

        'create 
        With Me.GridQueryResults

            .Redraw = False

            Try

                .Item(0, 1) = "Segment"
                .Item(0, 2) = "Display Name"
                .Item(0, 3) = "Value"
                .Item(0, 4) = "Percentage"
                .SetCellStyle(0, 1, RowHeaderStyle)
                .SetCellStyle(0, 2, RowHeaderStyle)
                .SetCellStyle(0, 3, RowHeaderStyle)
                .SetCellStyle(0, 4, RowHeaderStyle)
                ' ROW_INDEX is the zero-based grid offset below the header row. CV is the
                ' one-based position of the cell that decides its segment.
                Dim ROW_INDEX As Integer = 0
                Dim CV As Integer = 0
                For Each MyABCAnalysisCell As ABCAnalysisCell In MyABCAnalysisMeasure.ABCAnalysisCells
                    CV += 1
                    .Item(ROW_INDEX + 1, 1) = ""
                    ' With SegmentNumber_A = 2 and SegmentNumber_B = 3, positions 1 and 2 become
                    ' A, positions 3 to 5 become B, and position 6 onward becomes C. Positions
                    ' past A+B always fall to C, whatever SegmentNumber_C says.
                    If CV <= mvarABCAnalysisSummary.SegmentNumber_A Then

                        'A
                        .Item(ROW_INDEX + 1, 1) = "A"
                        MyABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.SegmentA
                        .SetCellStyle(ROW_INDEX + 1, 1, AStyle)
                        .SetCellStyle(ROW_INDEX + 1, 2, AStyle)
                        .SetCellStyle(ROW_INDEX + 1, 3, AStyle)
                        .SetCellStyle(ROW_INDEX + 1, 4, AStyle)

                    ElseIf CV > mvarABCAnalysisSummary.SegmentNumber_A AndAlso CV <= mvarABCAnalysisSummary.SegmentNumber_B + mvarABCAnalysisSummary.SegmentNumber_A Then

                        'B
                        .Item(ROW_INDEX + 1, 1) = "B"
                        MyABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.SegmentB
                        .SetCellStyle(ROW_INDEX + 1, 1, BStyle)
                        .SetCellStyle(ROW_INDEX + 1, 2, BStyle)
                        .SetCellStyle(ROW_INDEX + 1, 3, BStyle)
                        .SetCellStyle(ROW_INDEX + 1, 4, BStyle)
                    Else

                        'C
                        .Item(ROW_INDEX + 1, 1) = "C"
                        MyABCAnalysisCell.SegmentType = ABCSegmentTypeEnum.SegmentC
                        .SetCellStyle(ROW_INDEX + 1, 1, CStyle)
                        .SetCellStyle(ROW_INDEX + 1, 2, CStyle)
                        .SetCellStyle(ROW_INDEX + 1, 3, CStyle)
                        .SetCellStyle(ROW_INDEX + 1, 4, CStyle)
                    End If
                    ' Caption, value and formatted percentage go into columns 2 to 4. An exception
                    ' anywhere in the loop is swallowed and leaves the remaining rows empty.
                    .Item(ROW_INDEX + 1, 2) = MyABCAnalysisCell.Caption
                    .Item(ROW_INDEX + 1, 3) = MyABCAnalysisCell.Value
                    .Item(ROW_INDEX + 1, 4) = MyABCAnalysisCell.FormattedPercentage
                    ROW_INDEX += 1
                Next
            Catch ex As Exception
            End Try


            .AllowSorting = False

            ' Merging is limited to fixed cells, so equal segment letters in adjacent rows of
            ' column 1 can merge into one block.
            .AllowMerging = AllowMergingEnum.FixedOnly

            For i As Integer = 0 To .Cols.Fixed - 1
                .Cols(i).AllowMerging = True
            Next

            'Autosize
            For i As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next

            .Redraw = True

        End With

        'Apply the total style and define the aggregate level
        With Me.GridQueryResults
            .Redraw = False
            ' Column 0 is the tree column, which is why it was left empty: the subtotal nodes draw
            ' their outline there.
            .Tree.Column = 0
            ' With subtotals above the data, each total row sits before the rows it sums.
            .SubtotalPosition = SubtotalPositionEnum.AboveData

            Dim Subtotal0 As CellStyle = .Styles.Add("Subtotal0")
            Subtotal0.Font = New Font(.Font, FontStyle.Regular)
            Subtotal0.BackColor = Color.Honeydew
            Subtotal0.ForeColor = SystemColors.ControlText
            Subtotal0.TextAlign = TextAlignEnum.LeftCenter
            Subtotal0.Border.Color = SystemColors.ControlDark

            Dim Num As CellStyle = .Styles.Add("NumStyle")
            Num.Font = New Font(.Font, FontStyle.Regular)
            Num.BackColor = Color.Honeydew
            Num.ForeColor = SystemColors.ControlText
            Num.TextAlign = TextAlignEnum.RightCenter
            Num.Border.Color = SystemColors.ControlDark

            .Cols(0).Style = Subtotal0

            'Stabilisce l'assetto del subtotale al primo livello cambiando lo stile dele celle fisse
            Dim rng As CellRange
            ' With one fixed row and three fixed columns both checks hold, so rng always gets the
            ' top-left header cell here.
            If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                rng = .GetCellRange(0, 0, .Rows.Fixed - 1, 0)
            End If

            ' The header corner takes the subtotal style, which matches the style already set on
            ' column 0.
            If Not rng.StyleNew.Equals(Subtotal0) Then
                rng.Style = Subtotal0
            End If

            'Imposta i subtotali sulla prima colonna
            For i As Integer = .Cols.Fixed To .Cols.Count() - 2

                'imposta il totale principale
                .Subtotal(AggregateEnum.Sum, 0, 0, i, "Total {0}") 'subtotale di primo livello

                ' Only column 3 is summed, since the outer loop runs from the first non-fixed
                ' column to the second-to-last. The outer call groups on the empty column 0, which
                ' yields a single grand-total node captioned "Total ". This inner loop runs only
                ' for k = 1 and groups on the segment column, giving "Total A", "Total B" and
                ' "Total C" nodes.
                For k As Integer = 1 To .Cols.Fixed - 2
                    'imposta i subtotali fissi
                    .Subtotal(AggregateEnum.Sum, k, k, i, "Total {0}")
                Next
            Next

            ' The loop bound is read after Subtotal has inserted its rows, so the node rows are
            ' included.
            For r As Integer = 1 To .Rows.Count - 1
                If .Rows(r).IsNode Then
                    If Me.ABCAnalysisSummary IsNot Nothing Then
                        ' Matches the captions built from "Total {0}" above. The grid has already
                        ' filled the summed Value column, so only the percentage, segment label
                        ' and member count are written here.
                        Select Case .Rows(r).Caption
                            Case "Total "
                                .Item(r, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.FormatedPercentage
                                .Item(r, FIELD_SEGMENT) = "Total"
                                ' For example, segment counts 2, 3 and 5 show "10 Members" on the
                                ' grand-total row.
                                .Item(r, FIELD_NAME) = (Me.ABCAnalysisSummary.SegmentNumber_A + Me.ABCAnalysisSummary.SegmentNumber_B + Me.ABCAnalysisSummary.SegmentNumber_C).ToString() & " Members"
                            Case "Total A"
                                .Item(r, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.FormatedPercentageA
                                .Item(r, FIELD_SEGMENT) = "A Segment"
                                .Item(r, FIELD_NAME) = Me.ABCAnalysisSummary.SegmentNumber_A.ToString() & " Members"
                            Case "Total B"
                                .Item(r, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.FormatedPercentageB
                                .Item(r, FIELD_SEGMENT) = "B Segment"
                                .Item(r, FIELD_NAME) = Me.ABCAnalysisSummary.SegmentNumber_B.ToString() & " Members"
                            Case "Total C"
                                .Item(r, FIELD_PERCENTAGE) = Me.ABCAnalysisSummary.FormatedPercentageC
                                .Item(r, FIELD_SEGMENT) = "C Segment"
                                .Item(r, FIELD_NAME) = Me.ABCAnalysisSummary.SegmentNumber_C.ToString() & " Members"
                        End Select
                    End If
                    ' Node rows get a left-aligned text style and a right-aligned numeric style in
                    ' columns 3 and 4. Column 0 keeps its column-level style because the loop
                    ' starts at 1.
                    Subtotal0 = .Styles.Add("Subtotal1")
                    Subtotal0.Font = New Font(.Font, FontStyle.Regular)
                    Subtotal0.BackColor = Color.Honeydew
                    Subtotal0.ForeColor = SystemColors.ControlText
                    Subtotal0.TextAlign = TextAlignEnum.LeftCenter
                    Subtotal0.Border.Color = SystemColors.ControlDark
                    For col As Integer = 1 To .Cols.Count - 1
                        Select Case col
                            Case FIELD_VALUE, FIELD_PERCENTAGE
                                .SetCellStyle(r, col, Num)
                            Case Else
                                .SetCellStyle(r, col, Subtotal0)
                        End Select
                    Next
                End If
            Next
            'Autosize
            For i As Integer = 0 To .Cols.Count - 1
                .AutoSizeCol(i)
            Next

            ' The outline is set only after every subtotal row exists, so this initial expansion
            ' covers the grand total and all segment nodes.
            .Tree.Show(1)
            .Redraw = True

        End With

    End Sub

#End Region

End Class
End Namespace
