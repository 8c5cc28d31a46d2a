' The segment grid of the static report view, filled as FormABCAnalysisView fills its own.
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class StaticFormABCAnalysisView

    ''' <summary>
    ''' Lists the cells in GridSegmentData: number, caption, value, share and running share.
    ''' </summary>
    Private Sub PrepareAxisXGrid(ByRef MyABCAnalysisCells As StaticABCAnalysisCells, ByVal MyHeader As String)
        ' Captions and values go into parallel lists in enumeration order, so index i in each list
        ' refers to the same cell when FillSegmentGrid builds the rows.
        Dim MyCaptions As New List(Of String)
        Dim MyValues As New List(Of Double)
        For Each MyCell As StaticABCAnalysisCell In MyABCAnalysisCells
            MyCaptions.Add(MyCell.Caption)
            MyValues.Add(MyCell.Value)
        Next
        Dim MyFormat As String = ""
        ' Without a selected measure or its query measure, the format stays an empty string.
        If Me.StaticABCAnalysisMeasure IsNot Nothing AndAlso Me.StaticABCAnalysisMeasure.QueryMeasure IsNot Nothing Then MyFormat = Me.StaticABCAnalysisMeasure.QueryMeasure.FormatString
        FormABCAnalysisView.FillSegmentGrid(Me.GridSegmentData, MyCaptions, MyValues, MyHeader, MyFormat)
        ' The Tag keeps the cell collection these rows were built from.
        Me.GridSegmentData.Tag = MyABCAnalysisCells
    End Sub

    ''' <summary>
    ''' A click on a result cell coloured with a segment style ("AStyle" to "FStyle") lists that
    ''' segment's cells, read from the segment field of the pressed analysis button.
    ''' </summary>
    Private Sub OnGridQueryResultsMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults.MouseUp
        Dim MyRow As Integer = GridQueryResults.MouseRow
        Dim MyCol As Integer = GridQueryResults.MouseCol
        ' A click outside the cells or on the fixed header rows and columns does nothing.
        If MyRow < GridQueryResults.Rows.Fixed OrElse MyCol < GridQueryResults.Cols.Fixed Then Exit Sub
        If Me.StaticABCAnalysisMeasure Is Nothing Then Exit Sub
        Dim MyStyle As C1.Win.C1FlexGrid.CellStyle = GridQueryResults.GetCellStyle(MyRow, MyCol)
        If MyStyle Is Nothing Then Exit Sub
        Dim MySegment As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        ' A segment is chosen only when the style name is exactly "AStyle" to "FStyle". Any other
        ' name exits without changing the display.
        Select Case MyStyle.Name
            Case "AStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.A
            Case "BStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.B
            Case "CStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.C
            Case "DStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.D
            Case "EStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.E
            Case "FStyle" : MySegment = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.F
            Case Else : Exit Sub
        End Select
        Dim MyCells As New StaticABCAnalysisCells
        For Each MyCell As StaticABCAnalysisCell In Me.StaticABCAnalysisMeasure.StaticABCAnalysisCells
            ' Select Case True takes the first pressed button in the order ABC, expected, found.
            ' If none is pressed, no cells are collected.
            Select Case True
                Case Me.RTBAnalysisABC.Pressed
                    If MyCell.SegmentType = MySegment Then MyCells.Add(MyCell)
                Case Me.RTBAnalysisABCExpected.Pressed
                    If MyCell.ExpectedSegmentType = MySegment Then MyCells.Add(MyCell)
                Case Me.RTBAnalysisABCFound.Pressed
                    If MyCell.FoundSegmentType = MySegment Then MyCells.Add(MyCell)
            End Select
        Next
        ' The axis controls are cleared even when the segment has no cells, so an empty segment
        ' leaves them blank.
        ClearAxisControls(True, True)
        If MyCells.Count > 0 Then
            ' The title uses the first letter of the style name, so "CStyle" gives "C Segment".
            Dim MyTitle As String = MyStyle.Name.Substring(0, 1) & " Segment"
            ' The graph and the grid get the same filtered cells and the same title.
            PrepareAxisXGraph(MyCells, MyTitle)
            PrepareAxisXGrid(MyCells, MyTitle)
        End If
    End Sub

End Class
End Namespace
