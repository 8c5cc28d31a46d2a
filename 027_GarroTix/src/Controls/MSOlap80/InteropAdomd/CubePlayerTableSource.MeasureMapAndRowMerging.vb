' Maps each measure's unique name to the grid columns or rows that show it, and manages merged
' cell ranges and mini-graph settings on the C1FlexGrid. EnumerateMeasures reads either the fixed
' header rows or the first data column, depending on which axis holds the measures, and fills
' MeasureMap with column names or row indices as strings. GroupCells and MergeDataRows add merged
' ranges through MergeRange, and ResetGrid clears those ranges along with the measure display
' settings. MiniGraph_SetSchema and MiniGraph_SetStyle write a setting into a measure's Display,
' the shared style list and the matching renderers, then repaint. All of them take the first data
' column from FixedColumnCount.
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports System.Linq
Imports GarroTix.MiniGraph

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Rebuilds MeasureMap from the current grid. When bJustCreateMeasureMap is True, the style
    ''' preparation and the MiniGraph clear are skipped, so only the map is refreshed and the
    ''' existing graphs are left alone.
    ''' </summary>
    Public Sub EnumerateMeasures(Optional ByVal bJustCreateMeasureMap As Boolean = False)
        Dim i As Integer
        Dim CurrntIterationMeasureUn As String

        If Not bJustCreateMeasureMap Then
            Me.PrepareMeasureStyles()

            Me.MiniGraph.Clear()
        End If

        ' The map is emptied on every call, so keys from an earlier layout never survive. On an
        ' early exit it stays empty.
        Me.MeasureMap.Clear()

        ' Trailing sum rows and sum columns are left out of the data range. For example, 20 grid
        ' rows with 2 sum rows give a last data row of 17.
        Dim lastDataRow As Integer = Me.GridQueryControl.Rows.Count - 1 - Me.QueryTableResult.SumRowCount
        Dim lastDataCol As Integer = Me.GridQueryControl.Cols.Count - 1 - Me.QueryTableResult.SumColumnCount

        Try

            ' Stays -1 unless a header row carrying measure members is found in the columns-axis
            ' branch below.
            Me.MeasuresRow = -1

            Dim iii As Integer = 0
            Try
                ' Gives every unnamed column, from the first data column onward, the name
                ' SafeIndex_ plus its offset from that first column. With FixedColumnCount 2,
                ' column 5 becomes SafeIndex_3. This matters because the columns branch stores
                ' column names in MeasureMap. Any exception in this loop is swallowed.
                For ii As Integer = Me.FixedColumnCount To Me.GridQueryControl.Cols.Count - 1
                    iii = ii - Me.FixedColumnCount
                    If String.IsNullOrEmpty(Me.GridQueryControl.Cols(ii).Name) Then
                        Me.GridQueryControl.Cols(ii).Name = "SafeIndex_" & (iii).ToString
                    End If
                Next
            Catch ex As Exception

            End Try


            ' With no measures the sub returns while the map is empty. Exit Sub inside Try still
            ' leaves normally.
            If Not Me.QueryTableResult.QueryMeasures.Count > 0 Then
                Exit Sub
            End If


            If Me.QueryTableResult.MeasuresAxisPosition = QueryMeasuresAxisEnum.Columns Then
                ' No explicit measure on the columns axis: every data column except the sum
                ' columns is filed under one key. That key comes from the first entry of
                ' QueryMeasures when there is one, otherwise from the default measure.
                If Me.QueryTableResult.MeasureNotSpecified Then

                    Dim var_MeasureUniqueName As String

                    If Not Me.QueryTableResult.DefaultQueryMeasure Is Nothing Then
                        If Not Me.QueryTableResult.DefaultQueryMeasure Is Nothing Then
                            If Not Me.QueryTableResult.QueryMeasures Is Nothing AndAlso Me.QueryTableResult.QueryMeasures.Count > 0 Then
                                var_MeasureUniqueName = Me.QueryTableResult.QueryMeasures(0).MeasureName
                            Else
                                var_MeasureUniqueName = Me.QueryTableResult.DefaultQueryMeasure.MeasureName
                            End If
                        Else
                            var_MeasureUniqueName = Me.QueryTableResult.QueryMeasures(0).MeasureName
                        End If
                    Else
                        var_MeasureUniqueName = Me.QueryTableResult.QueryMeasures(0).MeasureName
                    End If

                    Me.MeasureMap.Add(var_MeasureUniqueName, New Generic.List(Of String))

                    For i = Me.FixedColumnCount To lastDataCol
                        CurrntIterationMeasureUn = Me.GridQueryControl.Cols(i).Name

                        If Not Me.MeasureMap.ContainsKey(var_MeasureUniqueName) Then
                            Me.MeasureMap.Add(var_MeasureUniqueName, New Generic.List(Of String))
                        End If
                        Me.MeasureMap(var_MeasureUniqueName).Add(CurrntIterationMeasureUn)
                    Next

                Else
                    ' Scans the fixed header rows from the top, reading the last data column just
                    ' left of the sum columns, to find the row whose member belongs to the
                    ' measures hierarchy.
                    If Me.GridQueryControl.Rows.Fixed > 0 Then
                        Dim obj As Object
                        For i = 0 To Me.GridQueryControl.Rows.Fixed - 1
                            obj = Me.GridQueryControl.GetUserData(i, Me.GridQueryControl.Cols.Count - 1 - Me.QueryTableResult.SumColumnCount)
                            Dim sUniqueName As String = Nothing
                            If TypeOf obj Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                sUniqueName = CType(obj, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                            ElseIf TypeOf obj Is QueryTableParserLevel Then
                                sUniqueName = CType(obj, QueryTableParserLevel).UniqueName
                            ElseIf TypeOf obj Is QueryTableParserMember Then
                                sUniqueName = CType(obj, QueryTableParserMember).UniqueName
                            ElseIf TypeOf obj Is Heirarchy Then
                                sUniqueName = CType(obj, Heirarchy).UniqueName
                            End If

                            If Not sUniqueName Is Nothing Then
                                ' The match is case-insensitive and needs the hierarchy name
                                ' followed by ".[". With measuresHUn "[Measures]",
                                ' "[measures].[Sales]" matches and "[Measures]" alone does not.
                                If sUniqueName.ToLower.StartsWith(Me.measuresHUn.ToLower & ".[") Then

                                    Me.MeasuresRow = i

                                    ' Every data column in that row whose user data is an ADOMD
                                    ' Member under the measures hierarchy is appended to its
                                    ' measure's list. A measure repeated under several column
                                    ' members therefore collects several column names, and columns
                                    ' holding other user data are skipped.
                                    For jj As Integer = Me.FixedColumnCount To lastDataCol
                                        obj = Me.GridQueryControl.GetUserData(Me.MeasuresRow, jj)
                                        If TypeOf obj Is Microsoft.AnalysisServices.AdomdClient.Member Then
                                            If CType(obj, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName.ToLower.StartsWith(Me.measuresHUn.ToLower & ".[") Then
                                                CurrntIterationMeasureUn = CType(obj, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
                                                Dim CurrntIterationMeasureColumn As String = Me.GridQueryControl.Cols(jj).Name
                                                If Not Me.MeasureMap.ContainsKey(CurrntIterationMeasureUn) Then
                                                    Me.MeasureMap.Add(CurrntIterationMeasureUn, New Generic.List(Of String))
                                                End If
                                                Me.MeasureMap(CurrntIterationMeasureUn).Add(CurrntIterationMeasureColumn)
                                            End If
                                        End If
                                    Next

                                    ' Only the first matching header row is used.
                                    Exit For

                                End If
                            End If
                        Next

                    End If

                End If
            Else

                If Me.QueryTableResult.MeasuresAxisPosition = QueryMeasuresAxisEnum.Rows Then
                    ' In RowsAsSets mode the measure comes from the QueryTableCell at the first
                    ' data column of each row. The row's own UserData is set to the measure name,
                    ' so later code can read the measure per row.
                    If Me.DisplayMode = DisplayModeEnum.RowsAsSets Then
                        ' The starting row is QueryTableResult.FixedRowCount, not the grid's
                        ' Rows.Fixed.
                        For jj As Integer = Me.QueryTableResult.FixedRowCount To lastDataRow

                            Dim OBJ As Object = Me.GridQueryControl.GetUserData(jj, Me.QueryTableResult.FixedColumnCount)
                            If TypeOf OBJ Is QueryTableCell Then
                                Dim cell As QueryTableCell = CType(OBJ, QueryTableCell)
                                Dim m As QueryMeasure = cell.QueryMeasure
                                CurrntIterationMeasureUn = m.MeasureName

                                If Not Me.MeasureMap.ContainsKey(CurrntIterationMeasureUn) Then
                                    Me.MeasureMap.Add(CurrntIterationMeasureUn, New Generic.List(Of String))
                                End If

                                CType(Me.GridQueryControl.Rows(jj), C1.Win.C1FlexGrid.RowCol).UserData = CurrntIterationMeasureUn
                                Me.MeasureMap(CurrntIterationMeasureUn).Add(jj.ToString)
                            End If
                        Next

                    Else

                        Dim meas As QueryMeasure
                        For ii = Me.QueryTableResult.FixedRowCount To lastDataRow
                            ' When the corrected fixed column count reaches the column count there
                            ' is no data column to read, so the row is skipped.
                            If ((Me.GridFixedColumnNumberCorrection + Me.QueryTableResult.FixedColumnCount) >= Me.GridQueryControl.Cols.Count) Then

                            Else

                                meas = Me.QueryTableResult.GetFastQueryMeasure(Me.GridQueryControl, ii, Me.QueryTableResult.FixedColumnCount)
                                ' Rows with no resolvable measure stay out of the map, and their
                                ' UserData is left unchanged.
                                If meas Is Nothing Then Continue For
                                CurrntIterationMeasureUn = meas.MeasureName

                                If Not Me.MeasureMap.ContainsKey(CurrntIterationMeasureUn) Then
                                    Me.MeasureMap.Add(CurrntIterationMeasureUn, New Generic.List(Of String))
                                End If

                                CType(Me.GridQueryControl.Rows(ii), C1.Win.C1FlexGrid.RowCol).UserData = CurrntIterationMeasureUn
                                Me.MeasureMap(CurrntIterationMeasureUn).Add(ii.ToString)
                            End If
                        Next
                    End If

                End If

            End If

        Catch ex As Exception
            ' Failures are logged and shown to the user. MeasureMap keeps whatever entries were
            ' added before the failure.
            Ostalo.E(ex)
            MessageBox.Show("Enumerate measure" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Reads a named property from the cell's user data through Poly.GetPropertyValue. DirectCast
    ''' requires the value to already be of type T; a Nothing result passes through as Nothing for
    ''' reference types.
    ''' </summary>
    Public Function GetUserDataProperty(Of T)(ByVal row As Integer, ByVal col As Integer, ByVal prop As String) As T
        Dim o As Object = GridQueryControl.GetUserData(row, col)
        Return DirectCast(GarroTix.Utility.Poly.GetPropertyValue(o, prop), T)
    End Function

    ''' <summary>
    ''' Groups data columns by unique name and merges each group. Groups are keyed either by the
    ''' whole header path or by a single row's member. The returned map lists each group's column
    ''' indices in ascending order.
    ''' </summary>
    Private Function GroupCells(ByVal wholePath As Boolean, ByVal row As Integer) As SortedList(Of String, Generic.List(Of Integer))

        Dim result As New SortedList(Of String, Generic.List(Of Integer))


        For col As Integer = Me.FixedColumnCount To Me.GridQueryControl.Cols.Count - 1

            Dim un As String


            ' The key joins the UniqueName of fixed rows 0 up to Rows.Fixed - 2, each followed by
            ' ";". The last fixed row is not part of the key. With 3 fixed rows whose members are
            ' A and B in rows 0 and 1, the key is "A;B;".
            If wholePath Then
                un = String.Empty
                Dim r As Integer = 0
                While r < Me.GridQueryControl.Rows.Fixed - 1
                    un &= String.Format("{0};", GetUserDataProperty(Of String)(r, col, "UniqueName"))
                    r += 1
                End While
            Else
                un = GetUserDataProperty(Of String)(row, col, "UniqueName")
            End If




            ' SortedList orders the groups by key text, not by column position. The columns inside
            ' each list keep scan order.
            If Not result.ContainsKey(un) Then
                result(un) = New Generic.List(Of Integer)
            End If

            result(un).Add(col)
        Next

        If wholePath Then


            ' Each range runs from the group's first column to its last column, first in the last
            ' fixed header row and then in every data row.
            For Each k As String In result.Keys

                'merge header cells
                Me.MergeRange(Me.GridQueryControl.Rows.Fixed - 1, result(k)(0), Me.GridQueryControl.Rows.Fixed - 1, result(k)(result(k).Count - 1))

                For r As Integer = Me.GridQueryControl.Rows.Fixed To Me.GridQueryControl.Rows.Count - 1
                    'merge data cells
                    Me.MergeRange(r, result(k)(0), r, result(k)(result(k).Count - 1))
                Next
            Next


            Return result
        Else

            For Each k As String In result.Keys
                ' In single-row mode only the given row gets merged ranges.
                Me.MergeRange(row, result(k)(0), row, result(k)(result(k).Count - 1))
            Next


            Return result
        End If
    End Function

    ''' <summary>
    ''' Adds one range per non-fixed row, spanning from the first data column to the last grid
    ''' column, sum columns included.
    ''' </summary>
    Public Sub MergeDataRows()
        For r As Integer = Me.GridQueryControl.Rows.Fixed To Me.GridQueryControl.Rows.Count - 1
            Me.MergeRange(r, Me.FixedColumnCount, r, Me.GridQueryControl.Cols.Count - 1)
        Next
    End Sub

    ''' <summary>
    ''' Arguments are top row, left column, bottom row and right column, passed in that order to
    ''' GetCellRange.
    ''' </summary>
    Private Sub MergeRange(ByVal tr As Integer, ByVal lc As Integer, ByVal br As Integer, ByVal rc As Integer)
        Dim range As CellRange = GridQueryControl.GetCellRange(tr, lc, br, rc)
        Me.GridQueryControl.MergedRanges.Add(range)
    End Sub

    ''' <summary>
    ''' Clears merged ranges, turns off sorting and dragging, allows only column resizing, and
    ''' strips the Display settings from every stored style and every query measure.
    ''' </summary>
    Public Sub ResetGrid()
        Dim miniGraphVersion As Boolean = False
        Me.GridQueryControl.MergedRanges.Clear()
        Me.GridQueryControl.AllowSorting = AllowSortingEnum.None
        Me.GridQueryControl.AllowDragging = AllowDraggingEnum.None
        Me.GridQueryControl.AllowMerging = Global.C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
        'allow column resize
        Me.GridQueryControl.AllowResizing = AllowResizingEnum.Columns
        Me.GridQueryControl.SelectionMode = Global.C1.Win.C1FlexGrid.SelectionModeEnum.Default
        Me.GridQueryControl.FocusRect = Global.C1.Win.C1FlexGrid.FocusRectEnum.Light

        Dim m As QueryMeasureStyle, qm As QueryMeasure
        ' Whether any mini graph was active is recorded before Display is set to Nothing, because
        ' that information is gone afterwards.
        For Each m In IQueryTableStyle.QueryMeasureStyles
            If Not m.Display Is Nothing Then
                If Not m.Display.MiniGraphType = MiniGraphType.None Then
                    miniGraphVersion = True
                End If
                m.Display = Nothing
            End If
        Next
        For Each qm In Me.QueryTableResult.QueryMeasures
            If Not qm.Display Is Nothing Then
                If Not qm.Display.MiniGraphType = MiniGraphType.None Then
                    miniGraphVersion = True
                End If
                qm.Display = Nothing
            End If

            ' Runs for every measure, including those that had no Display to clear.
            IQueryTableStyle.SetMeasureDisplayType(qm)

        Next
        ' The mini graph is switched off only when some measure or style actually had one.
        If miniGraphVersion Then
            Me.SetMiniGraph(Nothing, False)
        End If

    End Sub

    ''' <summary>
    ''' Stores a color schema for one measure. The measure must exist in QueryMeasures with a
    ''' non-Nothing Display; otherwise the exception is caught and logged. The style entry is
    ''' created if missing and then shares the same Display object as the measure.
    ''' </summary>
    Public Sub MiniGraph_SetSchema(ByVal measureName As String, ByVal cfg As String)
        Try

            Dim renderer As IGraphRenderer = Nothing
            Dim g1 As C1FlexGrid = Me.GridQueryControl

            Dim meas As List(Of String) = Nothing

            Dim ms As New QueryMeasureStyle
            Dim qm As QueryMeasure = Me.QueryTableResult.QueryMeasures(measureName)
            qm.Display.SetValue("color_schema", cfg)

            If IQueryTableStyle.QueryMeasureStyles(measureName) Is Nothing Then
                ms = New QueryMeasureStyle()
                ms.Caption = qm.MeasureCaption
                ms.UniqueName = qm.MeasureName
                ms.Display = qm.Display
                IQueryTableStyle.QueryMeasureStyles.Add(ms)
            End If

            ' Assigned even when the style already existed, so both always point to the measure's
            ' current Display.
            IQueryTableStyle.QueryMeasureStyles(measureName).Display = qm.Display
            IQueryTableStyle.SetMeasureDisplayType(qm)

            For Each renderer In Me.varMiniGraph.Renderers
                ' Only renderers whose "measure" configuration equals measureName are updated.
                If renderer.Configuration.GetValue(Of String)("measure") = measureName Then
                    renderer.Configuration.SetValue("color_schema", cfg)
                    ' Clearing the cached image makes the renderer draw again with the new schema
                    ' on the Refresh below.
                    renderer.BufferedImage = Nothing

                End If
            Next

            Me.GridQueryControl.Refresh()
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as MiniGraph_SetSchema, except the whole graph configuration string is saved as
    ''' SavedGraph. Each matching renderer then reloads it with LoadGraphFromString.
    ''' </summary>
    Public Sub MiniGraph_SetStyle(ByVal measureName As String, ByVal cfg As String)
        Try

            Dim renderer As IGraphRenderer = Nothing
            Dim g1 As C1FlexGrid = Me.GridQueryControl

            Dim meas As List(Of String) = Nothing

            Dim ms As New QueryMeasureStyle
            Dim qm As QueryMeasure = Me.QueryTableResult.QueryMeasures(measureName)
            qm.Display.SavedGraph = cfg

            If IQueryTableStyle.QueryMeasureStyles(measureName) Is Nothing Then
                ms = New QueryMeasureStyle()
                ms.Caption = qm.MeasureCaption
                ms.UniqueName = qm.MeasureName
                ms.Display = qm.Display
                IQueryTableStyle.QueryMeasureStyles.Add(ms)
            End If

            IQueryTableStyle.QueryMeasureStyles(measureName).Display = qm.Display
            IQueryTableStyle.SetMeasureDisplayType(qm)

            For Each renderer In Me.varMiniGraph.Renderers
                If renderer.Configuration.GetValue(Of String)("measure") = measureName Then
                    renderer.LoadGraphFromString(cfg)
                End If
            Next

            Me.GridQueryControl.Refresh()
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string unless the cell's user data is an ADOMD Member.
    ''' </summary>
    Private Function MiniGraph_SafeGetUserData_MemberUniqueName(ByVal row As Integer, ByVal col As Integer) As String
        Dim o As Object = GridQueryControl.GetUserData(row, col)
        Dim un As String = String.Empty
        If TypeOf o Is Microsoft.AnalysisServices.AdomdClient.Member Then
            un = CType(o, Microsoft.AnalysisServices.AdomdClient.Member).UniqueName
        End If
        Return un
    End Function

    ''' <summary>
    ''' Data columns start at this index in every loop above. The value always comes from
    ''' QueryTableResult.FixedColumnCount.
    ''' </summary>
    Public ReadOnly Property FixedColumnCount() As Integer
        Get
            If Not Me.QueryTableResult Is Nothing Then
                Return Me.QueryTableResult.FixedColumnCount
            End If
            Return Me.QueryTableResult.FixedColumnCount
        End Get
    End Property
End Class
End Namespace
