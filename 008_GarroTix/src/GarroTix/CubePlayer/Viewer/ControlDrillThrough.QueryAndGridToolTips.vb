' Runs a drill-through query for a cube action and loads the resulting rows into GridQueryResults,
' and turns unique names taken from that action back into captions, measures or hierarchies.
' ExecuteQuery_DrillThrough chooses the command text from one of several sources: a
' field-selection dialog, a rewritten copy of the action's MDX, the action's DrillthroughCommand,
' or its Content. It then reads the results into a grid with a header row of field names and a
' fixed row-number column. It stores the action in varAction, which every name lookup and
' VratiNesto read afterwards, so those need a prior call. Sorting requests from the grid are sent
' to Sort, and ShowToolTip follows the top-level form when that form's direct base type is
' MainFormBase.
Imports GarroTix.Connectors.MSOlap80
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports System.Data.OleDb
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ControlDrillThrough
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

    ''' <summary>
    ''' Backing value for ShowToolTip; its getter overwrites it from the top-level form whenever
    ''' that form qualifies.
    ''' </summary>
    Private mvarShowTooltip As Boolean
    ''' <summary>
    ''' MyMaxcount is the row cap passed to DrillthroughCommand and written as MAXROWS in the
    ''' rewritten MDX; it defaults to 1000.
    ''' </summary>
    Public Sub ExecuteQuery_DrillThrough(ByRef MyAction As AdomdInterop.Server.Action, Optional ByVal MyMaxcount As Integer = 1000)
        Dim a As Integer
        Dim cmd As Microsoft.AnalysisServices.AdomdClient.AdomdCommand
        Dim rdr As Microsoft.AnalysisServices.AdomdClient.AdomdDataReader
        Dim mdxcmd As String
        Dim rowDataType As DataRow
        Dim dtColumnTypes As DataTable
        varAction = MyAction
        Dim str1 As String = varAction.DrillthroughCommand(MyMaxcount)
        ' varAction has already been replaced with MyAction, so even these early exits change what
        ' the lookup functions below read.
        If MyAction.Cube Is Nothing Then Exit Sub
        If MyAction.Cube.Database.ActiveConnection Is Nothing Then Exit Sub
        mdxcmd = ""
        ' Drill-through actions let the user choose fields in a dialog; if the dialog is not
        ' confirmed, the method ends before any query runs.
        If MyAction.IsDrillthrough Then
            Dim bOK As Boolean = False
            Dim DlgFields As New DialogSelectDrillThroughItems(MyAction, MyMaxcount)
            DlgFields.ShowDialog(Me)
            If DlgFields.DialogOk Then
                mdxcmd = DlgFields.MdxCommand
                bOK = True
            End If
            ' The dialog is closed and disposed whether or not it was confirmed, and only after
            ' its MdxCommand has been copied.
            DlgFields.Close()
            DlgFields.Dispose()
            DlgFields = Nothing
            If bOK = False Then Exit Sub
        Else
            ' The MDX rewrite is used only when FirstPass is False; every run that gets past the
            ' early exits sets FirstPass to False.
            If (FirstPass = False) Then
                Dim mdx As String = MyAction.MDX
                Dim SelectPart As String = ""
                Dim strDrillThroughQuerryModified As String = ""
                If (Not String.IsNullOrEmpty(MyAction.MDX)) Then
                    If (MyMaxcount > 0) Then
                        Dim DrillArray As String()
                        ' Splits an upper-cased copy, then takes the same number of characters
                        ' from the end of the original, so the SELECT body keeps its casing.
                        ' Example: "select [A] on 0 from [C]" gives DrillArray(1) of length 18,
                        ' SelectPart " [A] on 0 from [C]", and the command "DrillThrough",
                        ' "MAXROWS 1000", "SELECT" on separate lines followed by that body.
                        DrillArray = Split(mdx.ToUpper(), "SELECT")
                        ' With no SELECT in the MDX the modified text stays empty, so mdxcmd is
                        ' empty, varAction.MDX is emptied and the command falls back to Content
                        ' below.
                        If (DrillArray.Length > 1) Then
                            SelectPart = mdx.Substring(mdx.Length - DrillArray(1).Length, DrillArray(1).Length)
                            strDrillThroughQuerryModified = "DrillThrough " + vbCrLf + "MAXROWS " + MyMaxcount.ToString() + vbCrLf + "SELECT" + vbCrLf + " " + SelectPart
                        End If
                        mdxcmd = strDrillThroughQuerryModified
                        ' The rewritten text is stored back into the action, so a later call
                        ' splits it again at SELECT and rebuilds it with the new MAXROWS.
                        varAction.MDX = strDrillThroughQuerryModified
                    Else
                        ' A zero or negative row cap skips the rewrite and uses the action's own
                        ' drill-through command.
                        mdxcmd = varAction.DrillthroughCommand(MyMaxcount)
                    End If
                Else
                    mdxcmd = varAction.DrillthroughCommand(MyMaxcount)
                End If
            Else
                mdxcmd = varAction.DrillthroughCommand(MyMaxcount)
            End If
        End If

        ' An empty command falls back to the action's Content; if Content is also empty or
        ' Nothing, the method ends without touching the grid.
        If mdxcmd <> "" Then
            cmd = New Microsoft.AnalysisServices.AdomdClient.AdomdCommand(mdxcmd)
        Else
            If MyAction.Content Is Nothing Then Exit Sub
            If MyAction.Content = "" Then Exit Sub
            cmd = New Microsoft.AnalysisServices.AdomdClient.AdomdCommand(MyAction.Content)
        End If
        cmd.CommandType = CommandType.Text
        ' The cube database's shared connection is used; it is opened only if Closed, and this
        ' method never closes it.
        cmd.Connection = MyAction.Cube.Database.ActiveConnection
        Me.SHTitle.Text = "Drill Through (" + MyAction.CoordinateName + ")"
        Try
            If cmd.Connection.State = ConnectionState.Closed Then cmd.Connection.Open()
            Me.Cursor = Cursors.WaitCursor
            ' The wait cursor set above is reset after the Try block, so it is restored even when
            ' execution or reading throws.
            rdr = cmd.ExecuteReader()
            If rdr Is Nothing = False Then
                ' The schema table has one row per result field, and the first value of each
                ' schema row becomes that column's header text.
                dtColumnTypes = rdr.GetSchemaTable()
                If (Not (dtColumnTypes Is Nothing) AndAlso Not (dtColumnTypes.Rows Is Nothing) AndAlso dtColumnTypes.Rows.Count > 0) Then
                    ' These three styles are created before the grid's Styles collection is
                    ' cleared below, and are applied afterwards through these local references.
                    Dim header_style As CellStyle = Me.GridQueryResults.Styles.Add("FixedRow")
                    header_style.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
                    header_style.BackColor = Color.AliceBlue
                    header_style.ForeColor = Color.Black
                    header_style.TextAlign = TextAlignEnum.CenterCenter
                    Dim fixed_col_style As CellStyle = Me.GridQueryResults.Styles.Add("FixedCol")
                    fixed_col_style.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
                    fixed_col_style.BackColor = Color.AliceBlue
                    fixed_col_style.ForeColor = Color.Black
                    fixed_col_style.TextAlign = TextAlignEnum.LeftCenter
                    Dim data_style As CellStyle = Me.GridQueryResults.Styles.Add("Data")
                    data_style.Font = New Font(Me.GridQueryResults.Font, FontStyle.Regular)
                    data_style.BackColor = Color.White
                    data_style.ForeColor = SystemColors.ControlText
                    data_style.TextAlign = TextAlignEnum.RightCenter

                    ' Redraw stays off while the grid is emptied and refilled, and is switched
                    ' back on at the end of the With block.
                    With Me.GridQueryResults
                        .Redraw() = False
                        ' Counts are dropped to zero so that no old rows, columns or fixed areas
                        ' survive, then the grid is rebuilt with one fixed header row and one
                        ' fixed row-number column.
                        .Rows.Count() = 0
                        .Rows.Fixed() = 0
                        .Cols.Count() = 0
                        .Cols.Fixed() = 0
                        .Clear()
                        .Styles.Clear()
                        .Styles.EmptyArea.BackColor = Color.LightSteelBlue
                        .Styles.Highlight.Clear()
                        .Rows.Count() = 1
                        .Cols.Count() = 1
                        .Rows.Fixed() = 1
                        .Cols.Fixed() = 1
                        .Rows(0).Style = header_style
                        .Cols(0).Style = fixed_col_style
                        .Cols(0).Width() = 50

                        ' Each schema row appends one column, so result field i lands in grid
                        ' column i + 1, matching the data loop below.
                        For Each rowDataType In dtColumnTypes.Rows
                            .Cols.Count = .Cols.Count + 1
                            .Item(0, .Cols.Count - 1) = rowDataType(0)
                        Next

                        Dim PrvoUcitavanje As Boolean = True
                        ' Each record read appends a grid row; column 0 holds the row's own index,
                        ' so the first data row shows 1.
                        While rdr.Read
                            ' ADD A NEW ROW
                            .Rows.Count() = .Rows.Count() + 1
                            For a = 0 To rdr.FieldCount - 1
                                .Item(.Rows.Count - 1, 0) = .Rows.Count - 1
                                .Item(.Rows.Count - 1, a + 1) = rdr.Item(a)
                                .SetCellStyle(.Rows.Count - 1, a + 1, data_style)
                            Next
                            ' Column data types come from the first row's values only, once;
                            ' field a is in grid column a + 1.
                            If PrvoUcitavanje = True Then
                                For a = 0 To rdr.FieldCount - 1
                                    .Cols(a + 1).DataType = rdr.Item(a).GetType
                                Next
                                PrvoUcitavanje = False
                            End If
                        End While

                        Me.GridQueryResults.SetCellStyle(0, 0, fixed_col_style)
                        ' Autosizing covers every column, including the fixed row-number column,
                        ' after all data is in place.
                        For a = 0 To .Cols.Count - 1
                            .AutoSizeCol(a)
                        Next
                        ' Single-column sorting is enabled here, but BeforeSort below replaces the
                        ' grid's own sort.
                        .AllowSorting = AllowSortingEnum.SingleColumn
                        .Redraw() = True
                    End With
                    ' Both counts include the fixed header row and the fixed row-number column.
                    mvarColumnCount = GridQueryResults.Cols.Count
                    mvarRowCount = GridQueryResults.Rows.Count
                    If rdr.IsClosed = False Then rdr.Close()
                    rdr = Nothing
                End If
            Else
                ' A reader of Nothing leaves no result, so the grid is reduced to its bare fixed
                ' cell.
                Me.ClearGrid()
            End If
            FirstPass = False

        Catch exp As Exception
            ' Any failure while opening, executing or reading is only reported in a message box;
            ' the method then continues to restore the cursor.
            MessageBox.Show(exp.Message, exp.Source, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Me.Cursor = Cursors.Default
        Me.FirstPass = False

        ' Status text is built only when the grid has at least one data row and one field column.
        ' The row figure subtracts two from Rows.Count: with 6 grid rows and 4 grid columns it
        ' shows rows 4, columns 3 and cells 12.
        If GridQueryResults.Rows.Count > 1 And GridQueryResults.Cols.Count > 1 Then
            FormMain.MainForm.SBPanelProgress.Text = My.Resources.CubePlayerLocalization.STATUS_ROWS + (GridQueryResults.Rows.Count - 1 - 1).ToString() + " ,"
            FormMain.MainForm.SBPanelProgress.Text += My.Resources.CubePlayerLocalization.STATUS_COLUMNS + (GridQueryResults.Cols.Count - 1).ToString() + " ,"
            FormMain.MainForm.SBPanelProgress.Text += My.Resources.CubePlayerLocalization.STATUS_CELLS + ((GridQueryResults.Rows.Count - 1 - 1) * (GridQueryResults.Cols.Count - 1)).ToString()
        End If
    End Sub
    ''' <summary>
    ''' Keeps one row and one column and removes every style from index 21 upward, leaving the first
    ''' 21 styles in place; any error shows a fixed message.
    ''' </summary>
    Private Sub ClearGrid()
        Dim i As Integer
        Try
            If GridQueryResults Is Nothing = False Then
                GridQueryResults.Cols.Count = 1
                GridQueryResults.Rows.Count = 1
                If GridQueryResults.Styles Is Nothing = False AndAlso GridQueryResults.Styles.Count > 21 Then
                    For i = GridQueryResults.Styles.Count - 1 To 21 Step -1
                        GridQueryResults.Styles.Remove(i)
                    Next
                End If
            End If
        Catch exp As Exception
            MessageBox.Show("Clear Grid DT", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Joins the captions of varAction's cell measures, then its cell members, with ", ", stores
    ''' the result in varAction.MojiFilteri and returns it. Example: measures Sales and Cost plus
    ''' member Bikes give "Sales, Cost, Bikes". The separator check for members also looks at the
    ''' text built so far, so a first member gets no leading comma only when there are no measures.
    ''' </summary>
    Public Function VratiNesto() As String
        Dim Str_muse As String = ""
        Dim i As Integer = 0
        For i = 0 To varAction.CellMeasures.Count - 1
            If i <> 0 Then
                Str_muse += ", "
            End If
            Str_muse += CType(varAction.Cube.MemberFromUniqueName(varAction.CellMeasures(i)), AdomdInterop.Server.BaseOlapElement).Caption
        Next
        For i = 0 To varAction.CellMembers.Count - 1
            If i <> 0 Or Str_muse <> "" Then
                Str_muse += ", "
            End If
            Str_muse += CType(varAction.Cube.MemberFromUniqueName(varAction.CellMembers(i)), AdomdInterop.Server.BaseOlapElement).Caption
        Next
        varAction.MojiFilteri = Str_muse
        Return Str_muse
    End Function
    ''' <summary>
    ''' Reduces a unique name to its last bracketed part and returns that part's caption. Example:
    ''' "[Product].[Category].[Bikes]" splits into "[Product", "Category", "Bikes]" and becomes
    ''' "[Bikes]", which is looked up as a member. A name without "].[" comes back unchanged, and
    ''' any exception is swallowed, returning whatever Name holds at that point.
    ''' </summary>
    Public Function VratiMjeru(ByVal Name As String) As String
        Dim strTmp As String = Name
        Dim str_tmp As String = ""
        Dim i As Integer = 0
        Try
            Dim poljeMemberi() As String
            poljeMemberi = Split(Name, "].[")
            If poljeMemberi.Length > 1 Then

                ' If the name ends in "].[" the last part is empty, so the part before it is used
                ' instead.
                If Not String.IsNullOrEmpty(poljeMemberi(poljeMemberi.Length - 1)) Then
                    Name = "[" + poljeMemberi(poljeMemberi.Length - 1)
                ElseIf Not String.IsNullOrEmpty(poljeMemberi(poljeMemberi.Length - 2)) Then
                    Name = "[" + poljeMemberi(poljeMemberi.Length - 2)
                Else
                    Return Name
                End If
            Else
                Return Name
            End If
            ' For names starting with "[$", every "[$" in the full original name becomes "[", and
            ' that result is compared without regard to case with each hierarchy's UniqueName. If
            ' nothing matches, the shortened part from above is returned.
            If strTmp.StartsWith("[$") = True Then
                Dim str_CompleteName As String = ""
                Dim bFound As Boolean = False
                str_CompleteName = strTmp.Replace("[$", "[")
                For Each dim_ As AdomdInterop.Server.Dimension In varAction.Cube.Dimensions
                    For Each h_ As AdomdInterop.Server.Heirarchy In dim_.Heirarchies
                        If h_.UniqueName.ToUpper = str_CompleteName.ToUpper Then
                            Name = h_.Caption
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = True Then
                        Exit For
                    End If
                Next
            Else
                Name = CType(varAction.Cube.MemberFromUniqueName(Name), AdomdInterop.Server.BaseOlapElement).Caption
            End If
        Catch exp As Exception
        End Try
        Return Name
    End Function
    ''' <summary>
    ''' Follows the same steps and fallbacks as VratiMjeru: shorten to the last part, resolve "[$"
    ''' names through hierarchies and other names through members, and return Name as it stands on
    ''' any exception.
    ''' </summary>
    Private Function CaptionFromUniqueName(ByVal Name As String) As String
        Dim strTmp As String = Name
        Dim str_tmp As String = ""
        Dim i As Integer = 0
        Try
            Dim poljeMemberi() As String
            poljeMemberi = Split(Name, "].[")
            If poljeMemberi.Length > 1 Then

                If Not String.IsNullOrEmpty(poljeMemberi(poljeMemberi.Length - 1)) Then
                    Name = "[" + poljeMemberi(poljeMemberi.Length - 1)
                ElseIf Not String.IsNullOrEmpty(poljeMemberi(poljeMemberi.Length - 2)) Then
                    Name = "[" + poljeMemberi(poljeMemberi.Length - 2)
                Else
                    Return Name
                End If
            Else
                Return Name
            End If
            If strTmp.StartsWith("[$") = True Then
                Dim str_CompleteName As String = ""
                Dim bFound As Boolean = False
                str_CompleteName = strTmp.Replace("[$", "[")
                For Each dim_ As AdomdInterop.Server.Dimension In varAction.Cube.Dimensions
                    For Each h_ As AdomdInterop.Server.Heirarchy In dim_.Heirarchies
                        If h_.UniqueName.ToUpper = str_CompleteName.ToUpper Then
                            Name = h_.Caption
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = True Then
                        Exit For
                    End If
                Next
            Else
                Name = CType(varAction.Cube.MemberFromUniqueName(Name), AdomdInterop.Server.BaseOlapElement).Caption
            End If
        Catch exp As Exception
        End Try
        Return Name
    End Function
    ''' <summary>
    ''' Resolves the last part of a unique name as a measure under "[Measures]." and records the
    ''' full original name in the measure's UniqueNameDrillThrough. Example: "[Fact].[Amount]" looks
    ''' up "[Measures].[Amount]". It returns Nothing for names without "].[", for names starting
    ''' with "[$", or when an exception occurs.
    ''' </summary>
    Public Function VratiQueryMjeru(ByVal Name As String) As AdomdInterop.Server.Measure
        Dim strTmp As String = Name
        Dim str_tmp As String = ""
        Dim i As Integer = 0
        Dim mmmm As AdomdInterop.Server.Measure
        mmmm = Nothing
        Try
            Dim poljeMemberi() As String
            poljeMemberi = Split(Name, "].[")
            If poljeMemberi.Length > 1 Then

                If Not String.IsNullOrEmpty(poljeMemberi(poljeMemberi.Length - 1)) Then
                    Name = "[" + poljeMemberi(poljeMemberi.Length - 1)
                ElseIf Not String.IsNullOrEmpty(poljeMemberi(poljeMemberi.Length - 2)) Then
                    Name = "[" + poljeMemberi(poljeMemberi.Length - 2)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
            If strTmp.StartsWith("[$") = True Then
            Else
                mmmm = varAction.Cube.MeasureFromUniqueName("[Measures]." + Name)
                Dim str_tmp1 As String = ""
                If (mmmm Is Nothing = False) Then
                    mmmm.UniqueNameDrillThrough = strTmp
                End If
            End If
        Catch exp As Exception
        End Try
        Return mmmm
    End Function
    ''' <summary>
    ''' Handles only names starting with "[$": it removes the "$" and finds the first hierarchy,
    ''' across all dimensions, whose UniqueName matches without regard to case. Example:
    ''' "[$Customer].[City]" is compared as "[Customer].[City]". Any other name, or a name with no
    ''' match, returns Nothing.
    ''' </summary>
    Private Function HierarchyFromUniqueName(ByVal Name As String) As AdomdInterop.Server.Heirarchy
        Dim strTmp As String = Name
        Dim str_tmp As String = ""
        Dim i As Integer = 0
        Dim mmmm As AdomdInterop.Server.Measure
        mmmm = Nothing
        Dim h_Hierarchy As AdomdInterop.Server.Heirarchy = Nothing

        Try
            If strTmp.StartsWith("[$") = True Then
                Dim str_CompleteName As String = ""
                Dim bFound As Boolean = False
                str_CompleteName = strTmp.Replace("[$", "[")
                For Each dim_ As AdomdInterop.Server.Dimension In varAction.Cube.Dimensions
                    For Each h_ As AdomdInterop.Server.Heirarchy In dim_.Heirarchies
                        If h_.UniqueName.ToUpper = str_CompleteName.ToUpper Then
                            Name = h_.Caption
                            h_Hierarchy = h_
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound = True Then
                        Exit For
                    End If
                Next
            Else
            End If
        Catch exp As Exception

        End Try
        ' The original "[$" form is written onto the found hierarchy outside the Try, so it is set
        ' whenever a match was found before any exception.
        If (h_Hierarchy Is Nothing = False) Then
            h_Hierarchy.UniqueNameDrillThrough = strTmp
        End If

        Return h_Hierarchy
    End Function
    ''' <summary>
    ''' The getter refreshes the stored value only when the top-level control's direct base type is
    ''' exactly MainFormBase; otherwise it returns the last value that was set or read.
    ''' </summary>
    Private Property ShowToolTip() As Boolean
        Get
            If Not TopLevelControl Is Nothing Then
                If TopLevelControl.GetType.BaseType Is GetType(GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase) Then
                    mvarShowTooltip = CType(TopLevelControl, GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase).ShowToolTip
                End If
            End If

            Return mvarShowTooltip
        End Get
        Set(ByVal value As Boolean)
            mvarShowTooltip = value
        End Set
    End Property
    ''' <summary>
    ''' Sorts through Sort using the clicked column. Handled is set only after Sort returns, so if
    ''' Sort throws, the error goes to Utility.E and Handled stays unset.
    ''' </summary>
    Private Sub GridQueryResults_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs)
        Try
            Sort(GridQueryResults, Nothing, e.Col, 0)
            e.Handled = True
        Catch exp As Exception
            GarroTix.Orion.Utility.E(exp)
        End Try
    End Sub
    Private Sub GridQueryResults_MouseEnterCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs)

    End Sub
    Private Sub GridQueryResults_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
End Class


End Namespace
