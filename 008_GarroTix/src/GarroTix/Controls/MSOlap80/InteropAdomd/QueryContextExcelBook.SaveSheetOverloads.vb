Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.Controls.MSOlap80.InteropAdomd
Partial Public Class QueryContextExcelBook

    ''' <summary>The window the export's questions are asked over; Nothing asks over the active one.</summary>
    Private mvarOwner As IWin32Window

    ''' <summary>
    ''' A result table's export: the cells of the query result are written with its results mode,
    ''' its subtotal rows expanded.
    ''' </summary>
    Public Sub SaveSheet(ByRef MyQueryTableResult As QueryContext.QueryTableResult, ByRef MyGridControl As C1FlexGrid, ByVal MySheetName As String, Optional ByVal bMapPoint As Boolean = False, Optional ByVal columnsToKeep As Dictionary(Of String, List(Of String)) = Nothing)
        SaveSheetSubTotals(MyQueryTableResult, MyGridControl, MySheetName, bMapPoint, columnsToKeep)
    End Sub

    ''' <summary>
    ''' A subtotal view's export: the grid's subtotal source hands its table or static report
    ''' result to the matching writer; a grid that holds no result is copied as it stands.
    ''' Questions about unreadable cells are asked over MyOwner.
    ''' </summary>
    Public Sub SaveSheet(ByVal MyOwner As IWin32Window, ByRef MyGridControl As C1FlexGrid, ByVal MySheetName As String, Optional ByVal bMapPoint As Boolean = False, Optional ByVal columnsToKeep As Dictionary(Of String, List(Of String)) = Nothing)
        mvarOwner = MyOwner
        Dim MySource As CubePlayerSubTotalSource = TryCast(MyGridControl.Parent, CubePlayerSubTotalSource)
        If MySource IsNot Nothing AndAlso MySource.QueryTableResult IsNot Nothing Then
            SaveSheetSubTotals(MySource.QueryTableResult, MyGridControl, MySheetName, bMapPoint, columnsToKeep)
        ElseIf MySource IsNot Nothing AndAlso MySource.QueryStaticResult IsNot Nothing Then
            SaveSheetSubTotals(MySource.QueryStaticResult, MyGridControl, MySheetName, bMapPoint, columnsToKeep)
        Else
            SaveSheet(MyGridControl, MySheetName, bMapPoint, columnsToKeep)
        End If
    End Sub

    ''' <summary>The range analysis results, as the grid shows them.</summary>
    Public Sub SaveSheetForRangeAnalysis(ByRef MyGridControl As C1FlexGrid, ByVal MySheetName As String)
        SaveSheet(MyGridControl, MySheetName)
    End Sub

    ''' <summary>The rows of one selected range, as the grid shows them.</summary>
    Public Sub SaveSheetForRangeAnalysisSelected(ByRef MyGridControl As C1FlexGrid, ByVal MySheetName As String)
        SaveSheet(MyGridControl, MySheetName)
    End Sub

    ''' <summary>
    ''' Opens every subtotal node and shows every row, so the export holds all of them.
    ''' </summary>
    Private Sub GridExpandTreeSubtotals(ByRef ThisGrid As C1FlexGrid)
        ThisGrid.BeginUpdate()
        For i As Integer = 0 To ThisGrid.Rows.Count - 1
            If ThisGrid.Rows(i).IsNode Then ThisGrid.Rows(i).Node.Expanded = True
            ThisGrid.Rows(i).Visible = True
        Next
        ThisGrid.EndUpdate()
    End Sub

    ''' <summary>
    ''' A cell value could not be read: True stops the export; going on sets ErrorFlagg, so the
    ''' rest of the export asks no more.
    ''' </summary>
    Private Function ErrorQuestion() As Boolean
        If MessageBox.Show(mvarOwner, "A cell value could not be read. Stop the export?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then Return True
        ErrorFlagg = True
        Return False
    End Function

    ''' <summary>
    ''' Turns the filled sheet into one plain table for a map program: each column's header texts
    ''' are joined with " - " into the last header row and the rows above it are hidden; of the
    ''' row header columns only those named in columnsToKeep stay visible (all when none are
    ''' named). Sheet cell (i, j) is grid cell (i, j).
    ''' </summary>
    Private Sub PrepareForMapPoint(ByVal MyGridControl As C1FlexGrid, ByVal MySheet As XLSheet, ByVal columnsToKeep As Dictionary(Of String, List(Of String)))
        Dim HeaderRows As Integer = MyGridControl.Rows.Fixed
        If HeaderRows > 1 Then
            For j As Integer = 0 To MyGridControl.Cols.Count - 1
                Dim Title As String = ""
                For i As Integer = 0 To HeaderRows - 1
                    Dim Text As String = If(MySheet(i, j).Value Is Nothing, "", MySheet(i, j).Value.ToString().Trim())
                    If Text <> "" AndAlso Not Title.EndsWith(Text) Then Title = If(Title = "", Text, Title & " - " & Text)
                Next
                MySheet(HeaderRows - 1, j).Value = Title
            Next
            For i As Integer = 0 To HeaderRows - 2
                MySheet.Rows(i).Visible = False
            Next
        End If
        If columnsToKeep Is Nothing OrElse columnsToKeep.Count = 0 Then Exit Sub
        Dim Kept As New List(Of String)
        For Each Entry As KeyValuePair(Of String, List(Of String)) In columnsToKeep
            If Entry.Value IsNot Nothing Then Kept.AddRange(Entry.Value)
        Next
        For j As Integer = 0 To MyGridControl.Cols.Fixed - 1
            If Not Kept.Contains(MyGridControl.Cols(j).Name) Then MySheet.Columns(j).Visible = False
        Next
    End Sub

End Class
End Namespace
