' Rewrites the header and row-header text of a C1FlexGrid that already shows this query result,
' working from the objects stored as each cell's user data. Each public entry point returns at
' once when there is no column axis, then picks a path by mvarDataArray. When a data array is set,
' it handles cells tagged with QueryTableParserMember or Heirarchy objects. When mvarDataArray is
' Nothing, a "Fast" routine handles cells tagged directly with ADOMD Member objects, or only the
' last header row. Hierarchy captions come from Heirarchy.Caption unless
' bDoIHierarchyChangedCaption is on and HierarchyChangedCaptions has an entry under the
' hierarchy's UniqueName. Each routine turns grid Redraw off for its batch of writes and on again
' when done.
Imports System.Runtime.CompilerServices
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' Substitutes placeholders in header cells tagged with a QueryTableParserMember by passing the
    ''' cell's current text through ReplacePlaceHolders. In each header row, scanning stops at the
    ''' first cell tagged with a Heirarchy, so cells to its right in that row are left unchanged.
    ''' Without a data array the work goes to DisplayFastColumnPlaceHolders. MyIncludeData is only
    ''' passed along.
    ''' </summary>
    Public Sub DisplayColumnPlaceHolders(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        If mvarColumnAxis Is Nothing Then Exit Sub

        If mvarDataArray Is Nothing Then
            DisplayFastColumnPlaceHolders(MyGridControl, MyIncludeData)
            Exit Sub
        End If

        Dim l_Caption As String = ""
        Dim l_QueryTableMember As QueryTableParserMember = Nothing

        With MyGridControl
            ' Painting is suspended so each cell write does not repaint. Redraw is set back after
            ' the outer Try, so it is restored even when the loops throw.
            .Redraw = False
            Try
                For row_cnt As Integer = 0 To mvarFixedRowCount - 1
                    For col_cnt As Integer = 0 To MyGridControl.Cols.Count - 1
                        ' The exact runtime type is compared, so an object of a class derived from
                        ' QueryTableParserMember would not match here.
                        If .GetUserData(row_cnt, col_cnt) IsNot Nothing AndAlso .GetUserData(row_cnt, col_cnt).GetType Is GetType(QueryTableParserMember) Then
                            ' A failure on one cell, for example inside ReplacePlaceHolders, is
                            ' swallowed and the scan moves on to the next cell.
                            Try
                                l_Caption = .GetData(row_cnt, col_cnt)
                                l_Caption = ReplacePlaceHolders(l_Caption)
                                .Item(row_cnt, col_cnt) = l_Caption
                            Catch ex As Exception
                            End Try
                        ' Exit For leaves only the column loop, so the next header row is still
                        ' scanned from column 0.
                        ElseIf .GetUserData(row_cnt, col_cnt) IsNot Nothing AndAlso .GetUserData(row_cnt, col_cnt).GetType Is GetType(Heirarchy) Then
                            Exit For
                        End If
                    Next
                Next
            Catch ex As Exception
            End Try
            .Redraw = True
        End With

    End Sub

    ''' <summary>
    ''' Used when no data array exists. Header cells whose user data is exactly an ADOMD Member get
    ''' their text passed through ReplacePlaceHolders. Every column of every header row is visited,
    ''' with no stop at hierarchy cells. Afterwards each header row is auto-sized.
    ''' </summary>
    Public Sub DisplayFastColumnPlaceHolders(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        If mvarColumnAxis Is Nothing Then Exit Sub

        Dim l_Member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
        Dim l_Caption As String = ""
        Dim l_Measure As QueryMeasure
        Dim l_Cell As Cell

        With MyGridControl
            .Redraw = False


            For row_cnt As Integer = 0 To mvarFixedRowCount - 1
                For col_cnt As Integer = 0 To MyGridControl.Cols.Count - 1
                    l_Cell = Nothing
                    l_Measure = Nothing
                    If .GetUserData(row_cnt, col_cnt) IsNot Nothing AndAlso .GetUserData(row_cnt, col_cnt).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                        Try
                            l_Caption = .GetData(row_cnt, col_cnt)
                            l_Caption = ReplacePlaceHolders(l_Caption)
                            .Item(row_cnt, col_cnt) = l_Caption
                        Catch ex As Exception
                        End Try
                    End If
                Next
            Next


            ' Row heights are fitted only after all captions are rewritten, because the replaced
            ' text can differ in length from the text the rows were sized for.
            For row_cnt As Integer = 0 To mvarFixedRowCount - 1
                .AutoSizeRow(row_cnt)
            Next

            .Redraw = True
        End With
    End Sub

    ' Summary:
    '     This method makes auto merge in grid(Runs faster)
    Private Sub DisplayMergdRowsFast(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        ' For each data row, finds the first row-header cell (columns
        ' GridFixedColumnNumberCorrection through mvarFixedColumnCount - 1) tagged with an ADOMD
        ' Member below the top level (LevelDepth > 0). It copies that cell's value into the row's
        ' other row-header cells and sets AllowMerging on the row. Example: with a correction of 1
        ' and four fixed columns, a depth-2 member in column 2 makes columns 1 and 3 show column
        ' 2's value. Rows whose tagged members are all at depth 0 are not changed.
        If mvarColumnAxis Is Nothing Then Exit Sub
        Dim l_Member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
        Dim l_Caption As String = ""
        Dim l_Measure As QueryMeasure
        Dim l_Cell As Cell

        With MyGridControl
            .Redraw = False

            ' Data rows start at FixedRowCount, just below the header rows.
            For row_cnt As Integer = FixedRowCount To .Rows.Count - 1
                l_Cell = Nothing
                l_Measure = Nothing
                For col_cnt As Integer = GridFixedColumnNumberCorrection To mvarFixedColumnCount - 1
                    If .GetUserData(row_cnt, col_cnt) IsNot Nothing AndAlso .GetUserData(row_cnt, col_cnt).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                        Try
                            l_Member = .GetUserData(row_cnt, col_cnt)
                            ' Top-level members (depth 0) are skipped, and the scan goes on to the
                            ' next row-header column.
                            If l_Member.LevelDepth > 0 Then
                                For col_cnt2 As Integer = GridFixedColumnNumberCorrection To mvarFixedColumnCount - 1
                                    If col_cnt2 <> col_cnt Then
                                        .Item(row_cnt, col_cnt2) = .Item(row_cnt, col_cnt)
                                    End If
                                Next
                                .Rows(row_cnt).AllowMerging = True
                                ' Leaving the column loop makes the first qualifying member win.
                                ' Without it, a later tagged cell, whose user data the copy does
                                ' not change, would spread its own value across the row.
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
            Next
            .Redraw = True
        End With
    End Sub

    ' Summary:
    '     This method show the caption of the level on row
    Private Sub DisplayRowsMergedMode(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        ' With a data array, writes hierarchy captions into the header. A header row whose first
        ' data column (index mvarFixedColumnCount) is tagged with a Heirarchy gets that caption in
        ' every data column. Then the second-to-last header row gets captions in those row-header
        ' columns that are tagged with a Heirarchy. Without a data array it falls back to
        ' DisplayMergdRowsFast.
        If mvarColumnAxis Is Nothing Then Exit Sub

        If mvarDataArray Is Nothing Then
            DisplayMergdRowsFast(MyGridControl, MyIncludeData)
            Exit Sub
        End If
        Dim l_Caption As String = ""
        Dim l_Level As Heirarchy = Nothing
        Dim l_QueryTableMember As QueryTableParserMember = Nothing

        With MyGridControl
            .Redraw = False
            Try
                For row_cnt As Integer = 0 To mvarFixedRowCount - 1
                    ' Only the cell in the first data column decides for the whole row. A header
                    ' row whose first data cell holds anything else is left as it is.
                    If .GetUserData(row_cnt, mvarFixedColumnCount) IsNot Nothing AndAlso .GetUserData(row_cnt, mvarFixedColumnCount).GetType Is GetType(Heirarchy) Then
                        l_Level = .GetUserData(row_cnt, mvarFixedColumnCount)
                        l_Caption = l_Level.Caption()

                        ' The override is used only when the flag is on and the dictionary has the
                        ' hierarchy's UniqueName as a key; otherwise Caption() stands.
                        If bDoIHierarchyChangedCaption Then
                            If HierarchyChangedCaptions.ContainsKey(l_Level.UniqueName) Then
                                l_Caption = HierarchyChangedCaptions(l_Level.UniqueName)
                            End If
                        End If

                        ' Every data column of the row receives the same caption, which replaces
                        ' whatever text was there.
                        For col_cnt As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                            Try
                                .Item(row_cnt, col_cnt) = l_Caption
                            Catch ex As Exception
                            End Try
                        Next

                    End If
                Next

                For col_cnt As Integer = 0 To mvarFixedColumnCount - 1
                    ' Expects at least two fixed rows. Row-header captions go on the row just
                    ' above the last header row, not on the last one.
                    If .GetUserData(mvarFixedRowCount - 2, col_cnt) IsNot Nothing AndAlso .GetUserData(mvarFixedRowCount - 2, col_cnt).GetType Is GetType(Heirarchy) Then
                        l_Level = .GetUserData(mvarFixedRowCount - 2, col_cnt)
                        l_Caption = l_Level.Caption()
                        If bDoIHierarchyChangedCaption Then
                            If HierarchyChangedCaptions.ContainsKey(l_Level.UniqueName) Then
                                l_Caption = HierarchyChangedCaptions(l_Level.UniqueName)
                            End If
                        End If
                        Try
                            .Item(mvarFixedRowCount - 2, col_cnt) = l_Caption
                        Catch ex As Exception
                        End Try
                    End If
                Next

            Catch ex As Exception
            End Try
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' The body matches DisplayRowsMergedMode step for step, including the fallback to
    ''' DisplayMergdRowsFast. So without a data array, rows still get the copied values and
    ''' AllowMerging.
    ''' </summary>
    Public Sub DisplayUnMergedRowsMode(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        If mvarColumnAxis Is Nothing Then Exit Sub

        If mvarDataArray Is Nothing Then
            DisplayMergdRowsFast(MyGridControl, MyIncludeData)
            Exit Sub
        End If
        Dim l_Caption As String = ""
        Dim l_Level As Heirarchy = Nothing
        Dim l_QueryTableMember As QueryTableParserMember = Nothing

        With MyGridControl
            .Redraw = False
            Try
                For row_cnt As Integer = 0 To mvarFixedRowCount - 1
                    If .GetUserData(row_cnt, mvarFixedColumnCount) IsNot Nothing AndAlso .GetUserData(row_cnt, mvarFixedColumnCount).GetType Is GetType(Heirarchy) Then
                        l_Level = .GetUserData(row_cnt, mvarFixedColumnCount)
                        l_Caption = l_Level.Caption()

                        If bDoIHierarchyChangedCaption Then
                            If HierarchyChangedCaptions.ContainsKey(l_Level.UniqueName) Then
                                l_Caption = HierarchyChangedCaptions(l_Level.UniqueName)
                            End If
                        End If

                        For col_cnt As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                            Try
                                .Item(row_cnt, col_cnt) = l_Caption
                            Catch ex As Exception
                            End Try
                        Next

                    End If
                Next

                ' As in the merged mode, row-header captions are taken from and written to the row
                ' mvarFixedRowCount - 2.
                For col_cnt As Integer = 0 To mvarFixedColumnCount - 1
                    If .GetUserData(mvarFixedRowCount - 2, col_cnt) IsNot Nothing AndAlso .GetUserData(mvarFixedRowCount - 2, col_cnt).GetType Is GetType(Heirarchy) Then
                        l_Level = .GetUserData(mvarFixedRowCount - 2, col_cnt)
                        l_Caption = l_Level.Caption()
                        If bDoIHierarchyChangedCaption Then
                            If HierarchyChangedCaptions.ContainsKey(l_Level.UniqueName) Then
                                l_Caption = HierarchyChangedCaptions(l_Level.UniqueName)
                            End If
                        End If
                        Try
                            .Item(mvarFixedRowCount - 2, col_cnt) = l_Caption
                        Catch ex As Exception
                        End Try
                    End If
                Next

            Catch ex As Exception
            End Try
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Performs the same per-row copy as DisplayMergdRowsFast. The first row-header member below
    ''' the top level is copied across the other row-header columns, and the row then allows
    ''' merging.
    ''' </summary>
    Private Sub DisplayUnMergdRowsFast(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        If mvarColumnAxis Is Nothing Then Exit Sub

        Dim l_Member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
        Dim l_Caption As String = ""
        Dim l_Measure As QueryMeasure
        Dim l_Cell As Cell

        With MyGridControl
            .Redraw = False

            For row_cnt As Integer = FixedRowCount To .Rows.Count - 1
                l_Cell = Nothing
                l_Measure = Nothing
                For col_cnt As Integer = GridFixedColumnNumberCorrection To mvarFixedColumnCount - 1
                    If .GetUserData(row_cnt, col_cnt) IsNot Nothing AndAlso .GetUserData(row_cnt, col_cnt).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                        Try
                            l_Member = .GetUserData(row_cnt, col_cnt)
                            ' Depth-0 members do not trigger the copy, so a deeper member later in
                            ' the same row can still be the one chosen.
                            If l_Member.LevelDepth > 0 Then
                                For col_cnt2 As Integer = GridFixedColumnNumberCorrection To mvarFixedColumnCount - 1
                                    If col_cnt2 <> col_cnt Then
                                        .Item(row_cnt, col_cnt2) = .Item(row_cnt, col_cnt)
                                    End If
                                Next
                                .Rows(row_cnt).AllowMerging = True
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next
            Next
            .Redraw = True
        End With
    End Sub


    ' Summary:
    '     This method show the caption of the level on row
    Public Sub DisplayHierarchyCaption(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        ' With a data array, lays out captions the same way as DisplayRowsMergedMode. Without one,
        ' it calls DisplayHierarchyCaptionFast, which only writes row-header captions on the last
        ' header row and copies no row values.
        If mvarColumnAxis Is Nothing Then Exit Sub
        If mvarDataArray Is Nothing Then
            DisplayHierarchyCaptionFast(MyGridControl, MyIncludeData)
            Exit Sub
        End If

        Dim l_Caption As String = ""
        Dim l_Level As Heirarchy = Nothing
        Dim l_QueryTableMember As QueryTableParserMember = Nothing

        With MyGridControl
            .Redraw = False
            Try

                For row_cnt As Integer = 0 To mvarFixedRowCount - 1
                    If .GetUserData(row_cnt, mvarFixedColumnCount) IsNot Nothing AndAlso .GetUserData(row_cnt, mvarFixedColumnCount).GetType Is GetType(Heirarchy) Then
                        l_Level = .GetUserData(row_cnt, mvarFixedColumnCount)
                        l_Caption = l_Level.Caption()

                        If bDoIHierarchyChangedCaption Then
                            If HierarchyChangedCaptions.ContainsKey(l_Level.UniqueName) Then
                                l_Caption = HierarchyChangedCaptions(l_Level.UniqueName)
                            End If
                        End If

                        For col_cnt As Integer = mvarFixedColumnCount To MyGridControl.Cols.Count - 1
                            Try
                                .Item(row_cnt, col_cnt) = l_Caption
                            Catch ex As Exception
                            End Try
                        Next

                    End If
                Next

                ' Row-header captions here again use the second-to-last header row. The fast path
                ' uses the last header row.
                For col_cnt As Integer = 0 To mvarFixedColumnCount - 1
                    If .GetUserData(mvarFixedRowCount - 2, col_cnt) IsNot Nothing AndAlso .GetUserData(mvarFixedRowCount - 2, col_cnt).GetType Is GetType(Heirarchy) Then
                        l_Level = .GetUserData(mvarFixedRowCount - 2, col_cnt)
                        l_Caption = l_Level.Caption()
                        If bDoIHierarchyChangedCaption Then
                            If HierarchyChangedCaptions.ContainsKey(l_Level.UniqueName) Then
                                l_Caption = HierarchyChangedCaptions(l_Level.UniqueName)
                            End If
                        End If
                        Try
                            .Item(mvarFixedRowCount - 2, col_cnt) = l_Caption
                        Catch ex As Exception
                        End Try
                    End If
                Next

            Catch ex As Exception
            End Try
            .Redraw = True
        End With
    End Sub

    ''' <summary>
    ''' Writes hierarchy captions over the row-header columns of the last header row, for each
    ''' column whose cell there is tagged with a Heirarchy. The same override lookup is applied.
    ''' Untagged columns keep their text.
    ''' </summary>
    Public Sub DisplayHierarchyCaptionFast(ByRef MyGridControl As C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
        If mvarColumnAxis Is Nothing Then Exit Sub
        ' This guard keeps mvarFixedRowCount - 1 from going negative. With no header rows there is
        ' no row to hold the captions.
        If mvarFixedRowCount < 1 Then Exit Sub

        Dim l_Level As Heirarchy = Nothing
        Dim l_Caption As String = ""

        With MyGridControl
            .Redraw = False
            For col_cnt As Integer = 0 To mvarFixedColumnCount - 1
                ' The caption is cleared for each column so that a value from an earlier column is
                ' never written by mistake. Writes only happen for tagged cells.
                l_Caption = ""
                If .GetUserData(mvarFixedRowCount - 1, col_cnt) IsNot Nothing AndAlso .GetUserData(mvarFixedRowCount - 1, col_cnt).GetType Is GetType(Heirarchy) Then
                    l_Level = .GetUserData(mvarFixedRowCount - 1, col_cnt)
                    l_Caption = l_Level.Caption()
                    If bDoIHierarchyChangedCaption Then
                        If HierarchyChangedCaptions.ContainsKey(l_Level.UniqueName) Then
                            l_Caption = HierarchyChangedCaptions(l_Level.UniqueName)
                        End If
                    End If
                    ' An exception while setting one cell is ignored, and the remaining columns
                    ' are still processed.
                    Try
                        .Item(mvarFixedRowCount - 1, col_cnt) = l_Caption

                    Catch ex As Exception
                    End Try
                End If
            Next
            .Redraw = True
        End With
    End Sub

End Class
End Namespace
