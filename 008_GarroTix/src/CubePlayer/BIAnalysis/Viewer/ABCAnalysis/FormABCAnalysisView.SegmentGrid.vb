' The segment grid's bars, drawn as StaticFormABCAnalysisView draws them.
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class FormABCAnalysisView

    Private Sub GridSegmentData_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridSegmentData.OwnerDrawCell
        Select Case e.Col
            Case 2
                If Not ((Me.GridSegmentData.Cols(2).UserData IsNot Nothing) AndAlso _
                        (e.Row >= Me.GridSegmentData.Rows.Fixed)) Then Exit Select
                Dim rc As Rectangle = e.Bounds
                Dim n As Double = CDbl(GridSegmentData.GetUserData(e.Row, 2))
                Dim dSumOfMeta As Double = CDbl(GridSegmentData.Cols(2).UserData)

                ' Bar width is the column's displayed width scaled by this row's value over the
                ' column total, rounded down; for a 200-px column, a value of 30 and a total of
                ' 120 the bar is 50 px. A zero total makes the ratio infinite or undefined, so the
                ' total must be nonzero.
                rc.Width = CInt(Math.Floor(GridSegmentData.Cols(2).WidthDisplay * n / dSumOfMeta))
                ' Background and border are painted first so the bar covers them, and content is
                ' painted last so the text stays readable on top of the bar.
                e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                ' The first inset keeps the bar inside the grid lines; the second inset below
                ' leaves a 1-px frame in the outer colour around the inner fill.
                rc.Inflate(-1, -1)
                Using brOuter As New SolidBrush(Color.FromArgb(193, 229, 255))
                    e.Graphics.FillRectangle(brOuter, rc)
                End Using
                rc.Inflate(-1, -1)
                Using brInner As New SolidBrush(Color.FromArgb(227, 239, 255))
                    e.Graphics.FillRectangle(brInner, rc)
                End Using
                e.DrawCell(DrawCellFlags.Content)

            ' Same bar as column 2, with a pale yellow fill inside the blue frame.
            Case 3
                If Not ((Me.GridSegmentData.Cols(3).UserData IsNot Nothing) AndAlso _
                        (e.Row >= Me.GridSegmentData.Rows.Fixed)) Then Exit Select

                Dim rc As Rectangle = e.Bounds
                Dim n As Double = CDbl(GridSegmentData.GetUserData(e.Row, 3))
                Dim dSumOfMeta As Double = CDbl(GridSegmentData.Cols(3).UserData)

                Dim dColWidth As Integer = Me.GridSegmentData.Cols(3).WidthDisplay
                rc.Width = CInt(Math.Floor(dColWidth * n / dSumOfMeta))

                ' Inflate(-1, -1) trims 2 px of width, so 2 px are added back when the column has
                ' room; 50 px becomes 52, then 50 after the inset.
                If rc.Width < dColWidth AndAlso dColWidth - rc.Width >= 2 Then
                    rc.Width += 2
                End If

                e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                rc.Inflate(-1, -1)
                Using brOuter As New SolidBrush(Color.FromArgb(193, 229, 255))
                    e.Graphics.FillRectangle(brOuter, rc)
                End Using
                rc.Inflate(-1, -1)
                e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, rc)
                e.DrawCell(DrawCellFlags.Content)

            Case 4
                If Not ((Me.GridSegmentData.Cols(4).UserData IsNot Nothing) AndAlso _
                        (e.Row >= Me.GridSegmentData.Rows.Fixed)) Then Exit Select

                Dim rc As Rectangle = e.Bounds
                Dim n As Double = CDbl(GridSegmentData.GetUserData(e.Row, 4))
                Dim dSumOfMeta As Double = CDbl(GridSegmentData.Cols(4).UserData)

                Dim dColWidth As Integer = Me.GridSegmentData.Cols(4).WidthDisplay
                ' Unlike columns 2 and 3, CInt rounds half to even rather than flooring, so 50.5
                ' gives 50 and 51.5 gives 52.
                rc.Width = CInt(dColWidth * n / dSumOfMeta)

                If rc.Width < dColWidth AndAlso dColWidth - rc.Width >= 2 Then
                    rc.Width += 2
                End If

                e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)
                rc.Inflate(-1, -1)
                ' The frame here is red, and the fill inside it is pale yellow.
                e.Graphics.FillRectangle(Brushes.Red, rc)
                rc.Inflate(-1, -1)
                e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, rc)
                e.DrawCell(DrawCellFlags.Content)
        End Select

    End Sub

End Class
End Namespace
