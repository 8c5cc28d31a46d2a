' Builds the table view's right-click menu, runs a static cube report into the grid, and handles
' exception styling, cell tooltips and header-driven sorting for that grid. ExecuteQuery uses the
' report panel as its base query, table style and display mode, parses it into
' mvarQueryStaticResult, then draws the grid, sets the title and applies mini graphs from the
' measures. ExecuteExceptions opens the exception dialog over the parsed measures and, on OK,
' redraws exceptions and hands them to AddExceptions, which copies the grid's per-measure styles
' back into the table style. The sort handlers read mvarMouseRow and mvarMouseCol but never set
' them, so those fields must already hold the clicked cell when a sort item is chosen.
Imports System
Imports System.Collections.Generic

Imports GarroTix.Common.Tooltips
Imports GarroTix.WinForms
Imports GarroTix.Utility
Imports GarroTix.Controls.ControlBase.SuperMenu
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.DimensionSource
Imports GarroTix.CP3.Expressions
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon

Imports GarroTix.Orion
Imports GarroTix.MiniGraph
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.ControlBase.SuperComponent
Imports GarroTix.Controls.Isolation
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

    ''' <summary>
    ''' Creates the menu items, nests the submenus and puts Display, Show As and Connect to cube on
    ''' PopupMenu. Because the handlers below use Handles on menuSortAsc and menuSortDesc, assigning
    ''' new items to those fields here is what connects the Click handlers to them.
    ''' </summary>
    Friend Overrides Sub PreparePopupMenu()
        menuTableDisplay = New ToolStripMenuItem("Display")

        menuTableDisplaySimple = New ToolStripMenuItem("Simple")
        menuTableDisplayPartial = New ToolStripMenuItem("Partial")
        menuTableDisplayFull = New ToolStripMenuItem("Full")
        menuTableResultsDisplay = New ToolStripMenuItem("Show As")
        menuTableResultsDisplayQueryResults = New ToolStripMenuItem("Normal")
        menuTableResultsDisplaySums = New ToolStripMenuItem("Sums")
        menuTableResultsDisplaySumsRight = New ToolStripMenuItem("Right")
        menuTableResultsDisplaySumsBottom = New ToolStripMenuItem("Bottom")
        menuTableResultsDisplaySumsBoth = New ToolStripMenuItem("Both")
        menuSortAsc = New ToolStripMenuItem("Asc")
        menuSortDesc = New ToolStripMenuItem("Desc")
        ' Sums receives its Right, Bottom and Both children before Sums itself is placed under
        ' Show As.
        menuTableResultsDisplaySums.DropDownItems.Add(menuTableResultsDisplaySumsRight)
        menuTableResultsDisplaySums.DropDownItems.Add(menuTableResultsDisplaySumsBottom)
        menuTableResultsDisplaySums.DropDownItems.Add(menuTableResultsDisplaySumsBoth)
        menuTableResultsDisplayPercentSet = New ToolStripMenuItem("Percent In Set")
        menuTableResultsDisplayPercentSeries = New ToolStripMenuItem("Percent In Series")
        menuTableResultsDisplayMaxMin = New ToolStripMenuItem("Max-Min")
        menuTableResultsDisplayDifference = New ToolStripMenuItem("Difference")
        menuTableResultsDisplayAverage = New ToolStripMenuItem("Average")
        menuTableResultsDisplayRank = New ToolStripMenuItem("Rank")
        menuTableResultsSubTotals = New ToolStripMenuItem("SubTotal")
        menuTableResultsDisplayDissapation = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0012_DISSIPATION)
        menuTableConnect = New ToolStripMenuItem("Connect to cube")
        menuFilter = New ToolStripMenuItem("Remove")
        menuIsolate = New ToolStripMenuItem("Isolate")

        ' The guard only checks that the list is not empty, yet the highest index read is 179, so
        ' the list must hold at least 180 images or Images(index) throws.
        If Not ImageList16 Is Nothing AndAlso ImageList16.Images.Count > 0 Then
            menuTableDisplay.Image = ImageList16.Images(46)
            menuTableDisplaySimple.Image = ImageList16.Images(83)
            menuTableDisplayPartial.Image = ImageList16.Images(79)
            menuTableDisplayFull.Image = ImageList16.Images(76)
            menuTableResultsDisplay.Image = ImageList16.Images(78)
            menuTableResultsDisplayQueryResults.Image = ImageList16.Images(78)
            menuTableResultsDisplaySums.Image = ImageList16.Images(84)
            menuTableResultsDisplayPercentSet.Image = ImageList16.Images(81)
            menuTableResultsDisplayPercentSeries.Image = ImageList16.Images(80)
            menuTableResultsDisplayMaxMin.Image = ImageList16.Images(77)
            menuTableResultsDisplayDifference.Image = ImageList16.Images(75)
            menuTableResultsDisplayAverage.Image = ImageList16.Images(74)
            menuTableResultsDisplayRank.Image = ImageList16.Images(82)
            menuTableConnect.Image = ImageList16.Images(109)
            menuTableResultsDisplayDissapation.Image = ImageList16.Images(179)
            menuTableResultsSubTotals.Image = ImageList16.Images(156)
            menuFilter.Image = ImageList16.Images(51)
            menuIsolate.Image = ImageList16.Images(162)
        End If
        ' Submenus are filled after the images are set; adding items does not depend on the
        ' images, so a missing image list only leaves the items without icons.
        menuTableDisplay.DropDownItems.Add(menuTableDisplaySimple)
        menuTableDisplay.DropDownItems.Add(menuTableDisplayPartial)
        menuTableDisplay.DropDownItems.Add(menuTableDisplayFull)

        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayQueryResults)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplaySums)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayPercentSet)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayPercentSeries)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayMaxMin)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayDifference)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayAverage)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayRank)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsDisplayDissapation)
        menuTableResultsDisplay.DropDownItems.Add(menuTableResultsSubTotals)
        Try
            menuSort = New ToolStripMenuItem("Sort")
            menuSort.DropDownItems.Add(menuSortAsc)
            menuSort.DropDownItems.Add(menuSortDesc)
        Catch ex As Exception

        End Try

        PopupMenu.Items.Add(menuTableDisplay)
        PopupMenu.Items.Add(menuTableResultsDisplay)

        PopupMenu.Items.Add(menuTableConnect)
        ' Display and Show As are added but start hidden and disabled, so of the three items
        ' placed on PopupMenu only Connect to cube is shown.
        menuTableDisplay.Visible = False
        menuTableDisplay.Enabled = False
        menuTableResultsDisplay.Visible = False
        menuTableResultsDisplay.Enabled = False
    End Sub
    ''' <summary>
    ''' The same panel object is stored in all three interface fields, so the base query, table
    ''' style and display mode are one object. ParseTableStyle runs after the fields are set and
    ''' before ParseQuery.
    ''' </summary>
    Public Overrides Sub ExecuteQuery(ByRef MyItem As QueryStaticReportPanel)
        mvarIQueryBaseObject = MyItem
        mvarIQueryTableStyle = MyItem
        mvarIQueryDisplayMode = MyItem
        ParseTableStyle()

        ParseQuery(MyItem)
        ' A missing result and an invalid result raise the same PC_Error and leave early, so the
        ' grid, title, notes and ExecutionCompleted are not reached for a bad report.
        If Me.mvarQueryStaticResult Is Nothing Then
            Dim MyError As ErrorInfo.VirtualErrorInfoBase = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.ApplicationError, ErrorInfo.ErrorSeverityEnum.Error, 65535, "The current report/Document is not valid.", "GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource", "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource" & vbNewLine & "Function: ParseQuery()")
            OnPropertyChanged(PropertyEnum.PC_Error, MyError)
            Exit Sub

        Else
            If Not Me.mvarQueryStaticResult.IsValid Then
                Dim MyError As ErrorInfo.VirtualErrorInfoBase = New ErrorInfo.ApplicationError(ErrorInfo.ErrorTypeEnum.ApplicationError, ErrorInfo.ErrorSeverityEnum.Error, 65535, "The current report/Document is not valid.", "GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource", "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource" & vbNewLine & "Function: ParseQuery()")
                OnPropertyChanged(PropertyEnum.PC_Error, MyError)
                Exit Sub
            End If
        End If
        ' The header lengths held on this control are pushed into the result before DisplayCellSet
        ' draws the grid.
        Me.QueryStaticResult.TableRowHeaderLength = Me.mvarQueryTableRowHeaderLength
        Me.QueryStaticResult.TableColumnHeaderLength = Me.mvarQueryTableColumnHeaderLength


        Me.DisplayCellSet()
        Me.SHTitle.Text = My.Resources.CubePlayerLocalization.Z0059_TABLE
        ' The title is the localized table caption, with the filter caption appended when there is
        ' one; a filter caption of "Region = North" gives "<caption> (Region = North)".
        If mvarQueryStaticResult.FilterCaption <> "" Then
            Me.SHTitle.Text += " (" + Me.mvarQueryStaticResult.FilterCaption + ")"
        End If

        ' The extended configuration is decoded first, so a decode failure or a missing element
        ' jumps straight to the empty Catch and no mini graph is applied. The grid is already
        ' drawn at that point.
        Try
            Dim MyConfig As Object
            MyConfig = GarroTix.Orion.Poly.ObjectFromBase64(Me.QueryStaticResult.QueryStaticReportPanel.ExtendedConfigurationElement.InnerText)
            Dim MyGenericConfig As Configuration.IGenericConfiguration = MyConfig
            Dim ColIndex As Integer = 1

            ' Only measures whose Display is not Nothing contribute, and SetMiniGraph is called
            ' only when at least one does.
            Dim lst As New List(Of IMiniGraphConfiguration)
            For Each qm As QueryMeasure In Me.QueryStaticResult.QueryMeasures
                If Not qm.Display Is Nothing Then
                    lst.Add(qm.Display)
                End If

            Next

            If Not lst Is Nothing AndAlso lst.Count > 0 Then
                SetMiniGraph(lst, False)
            End If


        Catch e1 As Exception

        End Try

        ' Notes are checked after the grid and title are complete and before completion is
        ' announced.
        Me.CheckForNotes()
        ' The report's panel builds its graph from this table once it has run.
        OnPropertyChanged(PropertyEnum.ExecutionCompleted, Nothing)
    End Sub
    ''' <summary>
    ''' Exits without a dialog when there is no result or the result has no measures. Otherwise the
    ''' dialog edits those measures together with mvarQueryTableDataStyle.
    ''' </summary>
    Public Overridable Sub ExecuteExceptions()
        If Me.mvarQueryStaticResult Is Nothing Then
            Exit Sub

        Else
            If Me.mvarQueryStaticResult.QueryMeasures Is Nothing Then
                Exit Sub
            Else
                If Me.mvarQueryStaticResult.QueryMeasures.Count <= 0 Then
                    Exit Sub
                End If
            End If
            Dim FrmTcData As New DialogDefineExceptions(Me.mvarQueryStaticResult.QueryMeasures, Me.mvarQueryTableDataStyle)
            ' Both image lists are assigned before SetButtonIcons, which is the call that applies
            ' them to the dialog's buttons.
            FrmTcData.ImageList16 = Me.ImageList16
            FrmTcData.ImageList16Olap = Me.ImageList16Olap
            FrmTcData.SetButtonIcons()

            ' The dialog is owned by the top-level control when there is one, else by the direct
            ' parent.
            If Not Me.TopLevelControl Is Nothing Then
                FrmTcData.ShowDialog(Me.TopLevelControl)
            Else
                FrmTcData.ShowDialog(Me.Parent)
            End If
            ' DialogOk is read into a local before the dialog is closed and disposed, so the
            ' result stays available after the form is gone.
            Dim OKPressed As Boolean = False
            If FrmTcData.DialogOk Then
                OKPressed = True
            End If
            FrmTcData.Close()
            FrmTcData.Dispose()
            FrmTcData = Nothing
            If Not OKPressed Then
                Exit Sub
            End If

            If OKPressed Then
                ' If the dialog left the result with no exceptions but the stored table style
                ' still has some, the style's exceptions are removed so they are not kept in the
                ' report.
                If Not Me.mvarQueryStaticResult.IsExceptionDefined Then
                    If Not Me.mvarIQueryTableStyle Is Nothing Then

                        If Me.mvarIQueryTableStyle.IsExceptionDefined Then
                            Me.mvarIQueryTableStyle.RemoveExceptions(True)
                        End If
                    End If
                End If

                ' Exceptions are drawn onto the grid first, which is where AddExceptions later
                ' reads the named styles from; nothing is added when no exception remains.
                Me.mvarQueryStaticResult.DisplayExceptions(Me.GridQueryResults, False)
                If Me.mvarQueryStaticResult.IsExceptionDefined = False Then
                    Exit Sub
                Else
                    AddExceptions()
                End If
            End If

            End If

    End Sub
    ''' <summary>
    ''' For each measure with an exception whose "&lt;caption&gt;_MAXIMUM" and
    ''' "&lt;caption&gt;_MINIMUM" grid styles both exist, the two style strings are passed to
    ''' AddExceptionMember. Only index 0 passes True as the fourth argument: with exceptions on
    ''' measures 0 and 2, measure 0 is added with True and measure 2 with False, and if measure 0 is
    ''' skipped no call passes True.
    ''' </summary>
    Public Overridable Sub AddExceptions()
        If Me.mvarQueryStaticResult Is Nothing Then
            Exit Sub
        End If

        If Me.mvarIQueryTableStyle Is Nothing Then
            Exit Sub
        End If
        If Me.mvarQueryStaticResult.QueryMeasures Is Nothing Then
            Exit Sub
        Else
            If Me.mvarQueryStaticResult.QueryMeasures.Count <= 0 Then
                Exit Sub
            End If
        End If

        For i As Integer = 0 To Me.mvarQueryStaticResult.QueryMeasures.Count - 1
            If Me.mvarQueryStaticResult.QueryMeasures(i).IsExceptionDefined Then
                ' A measure missing either named style is skipped even if it has an exception
                ' defined.
                If Not Me.GridQueryControl.Styles(Me.mvarQueryStaticResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM") Is Nothing AndAlso Not Me.GridQueryControl.Styles(Me.mvarQueryStaticResult.QueryMeasures(i).MeasureCaption & "_MINIMUM") Is Nothing Then
                    If i = 0 Then
                        Me.mvarIQueryTableStyle.AddExceptionMember(Me.mvarQueryStaticResult.QueryMeasures(i), Me.GridQueryControl.Styles(Me.mvarQueryStaticResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM").BuildString(), Me.GridQueryControl.Styles(Me.mvarQueryStaticResult.QueryMeasures(i).MeasureCaption & "_MINIMUM").BuildString, True, True, "")
                    Else
                        Me.mvarIQueryTableStyle.AddExceptionMember(Me.mvarQueryStaticResult.QueryMeasures(i), Me.GridQueryControl.Styles(Me.mvarQueryStaticResult.QueryMeasures(i).MeasureCaption & "_MAXIMUM").BuildString(), Me.GridQueryControl.Styles(Me.mvarQueryStaticResult.QueryMeasures(i).MeasureCaption & "_MINIMUM").BuildString, False, True, "")
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' MouseRow and MouseCol expose the stored mouse cell that the sort handlers use.
    ''' </summary>
    Public ReadOnly Property MouseRow() As Integer
        Get
            Return Me.mvarMouseRow
        End Get
    End Property
    Public ReadOnly Property MouseCol() As Integer
        Get
            Return Me.mvarMouseCol
        End Get
    End Property
    ''' <summary>
    ''' mvarPerFormsort is True only when the grid shows the default cursor at mouse-down and False
    ''' for any other cursor.
    ''' </summary>
    Protected Overridable Sub OnGridQueryResultsMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseDown
        If Me.GridQueryResults.Cursor = Cursors.Default Then
            Me.mvarPerFormsort = True
        Else
            Me.mvarPerFormsort = False

        End If

        If Me.Tag Is Nothing Then
            Exit Sub
        Else
            ' The match is on the exact full type name, so a subclass of
            ' CubePlayerStaticReportMultiDataSource in Tag does not trigger OnPanelChanged.
            Dim TypeName As String = Me.Tag.GetType().FullName
            If TypeName = "GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource" Then


                CType(Me.Tag,  MSOlap80.InteropAdomd.CubePlayerStaticReportMultiDataSource).OnPanelChanged(True)
            End If
        End If

    End Sub

#Region " IMOUSEOVERGRID Member "

    ''' <summary>
    ''' The tooltip is created lazily on the first move, bound to the grid's window handle.
    ''' </summary>
    Private Sub GridQueryResults_MouseMove(ByVal MySender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseMove
        If mvarTooltip Is Nothing Then
            mvarTooltip = New Common.Tooltips(GridQueryResults.Handle.ToInt32, "", True)
        End If
        If Not ShowToolTip Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If
        ' Only an exact C1FlexGrid or MultiSelectFlexGrid sender is handled; any other type,
        ' including a subclass, leaves the previous tooltip text in place.
        If MySender.GetType() Is GetType(C1FlexGrid) OrElse _
           MySender.GetType() Is GetType(MultiSelectFlexGrid) Then

        Else
            Exit Sub
        End If
        Dim tst2 As String = ""
        Dim theGrid As C1FlexGrid = CType(MySender, C1FlexGrid)
        Dim Rij As Integer = theGrid.MouseRow
        Dim Kol As Integer = theGrid.MouseCol

        ' MouseRow and MouseCol are negative when the pointer is outside the cells, so the tooltip
        ' is cleared.
        If Rij < 0 Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        If Kol < 0 Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        With theGrid
            If .GetUserData(Rij, Kol) Is Nothing Then
                mvarTooltip.ToolTipText = ""
                Exit Sub
            End If
            ' Comparing with True is the same as testing the type directly; user data of any other
            ' type leaves tst2 empty, which clears the tooltip below.
            Dim tst5 As Boolean = True
            If tst5 = (.GetUserData(Rij, Kol).GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)) Then
                tst2 = CType(.GetUserData(Rij, Kol), Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember).ShortToolTip
            ElseIf tst5 = (.GetUserData(Rij, Kol).GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                Dim tcVar As Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = CType(.GetUserData(Rij, Kol), Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                tst2 = tcVar.ShortTooltip
            End If
            ' Colours are copied from the hovered cell's style only when there is text to show, so
            ' the tooltip matches that cell's back and fore colours.
            If tst2 <> "" AndAlso .GetCellStyle(Rij, Kol) IsNot Nothing Then
                mvarTooltip.BackColor = .GetCellStyle(Rij, Kol).BackColor
                mvarTooltip.TextColor = .GetCellStyle(Rij, Kol).ForeColor
            End If
        End With

        ' Text is reassigned only when it changes, so moving within the same cell does not reset
        ' the tooltip.
        If Not tst2 = mvarTooltip.ToolTipText Then
            mvarTooltip.ToolTipText = tst2
        End If



    End Sub

#End Region

    ''' <summary>
    ''' Finds the measure under the stored mouse cell; if none, a fixed-row header in the sum-column
    ''' range is matched by caption. With FixedColumnCount 2, ColumnCount 5 and SumColumnCount 1,
    ''' only column 7 qualifies (7 &lt;= col &lt; 8).
    ''' </summary>
    Private Sub OnMenuSortAsc(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSortAsc.Click
        Dim tcVar1 As String = ""
        MeasureFound = False
        Dim foundMeasure As QueryMeasure = Nothing
        foundMeasure = Me.QueryStaticResult.GetFastQueryMeasure(Me.GridQueryResults, Me.mvarMouseRow, Me.mvarMouseCol)
        If foundMeasure Is Nothing Then
            If Me.mvarMouseRow < Me.QueryStaticResult.FixedRowCount AndAlso Me.mvarMouseCol >= Me.QueryStaticResult.FixedColumnCount + Me.QueryStaticResult.ColumnCount AndAlso Me.mvarMouseCol < Me.QueryStaticResult.FixedColumnCount + Me.QueryStaticResult.ColumnCount + Me.QueryStaticResult.SumColumnCount Then
                Try
                    Dim ser As String = CType(Me.GridQueryResults(Me.mvarMouseRow, Me.mvarMouseCol), String)
                    ' The last three characters of the header text are dropped before comparing
                    ' with captions; text shorter than three characters or Nothing throws and is
                    ' caught, leaving MeasureFound False.
                    ser = ser.Substring(0, ser.Length - 3)
                    For Each foundMeasure In Me.QueryStaticResult.QueryMeasures
                        If foundMeasure.MeasureCaption = ser Then
                            MeasureFound = True
                            Exit For
                        End If
                    Next
                Catch ex As Exception

                End Try
                ' For Each leaves the loop variable on the last measure when nothing matches, so
                ' it is reset to Nothing here.
                If Not MeasureFound Then foundMeasure = Nothing
            End If
        End If

        ' A data or sum column with no measure does nothing; a fixed column goes on to a row sort
        ' even without a measure.
        If foundMeasure Is Nothing AndAlso Me.mvarMouseCol >= Me.QueryStaticResult.FixedColumnCount Then
            Exit Sub
        End If
        ' PC_Cursor and PC_DefaultCursor are raised around the sort, so listeners see one before
        ' the sort and the other after it.
        Me.OnPropertyChanged(PropertyEnum.PC_Cursor, Nothing)
        If Me.mvarMouseCol >= Me.QueryStaticResult.FixedColumnCount Then
            ' foundMeasure cannot be Nothing here because of the check above; numeric measures
            ' pass False as the third argument and others pass True.
            If foundMeasure.IsNumeric Then
                Me.QueryStaticResult.SortGridByColumnAsc(Me.GridQueryResults, Me.mvarMouseCol, False)
            Else
                Me.QueryStaticResult.SortGridByColumnAsc(Me.GridQueryResults, Me.mvarMouseCol, True)
            End If
        Else
            ' A click in a fixed column sorts by that column's row headers.
            Me.QueryStaticResult.SortGridByRowAsc(Me.GridQueryResults, Me.mvarMouseCol)
        End If
        Me.OnPropertyChanged(PropertyEnum.PC_DefaultCursor, Nothing)
        ' Fixed column widths are reapplied after the sort has reordered the grid.
        SetTableExtendedTableProperties_SetFixColumnWidth(True)
    End Sub
    ''' <summary>
    ''' Same lookup, guard and cursor bracketing as the ascending handler, calling the descending
    ''' sorts instead.
    ''' </summary>
    Private Sub OnMenuSortDesc(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSortDesc.Click
        Dim tcVar1 As String = ""
        MeasureFound = False
        Dim foundMeasure As QueryMeasure = Nothing
        foundMeasure = Me.QueryStaticResult.GetFastQueryMeasure(Me.GridQueryResults, Me.mvarMouseRow, Me.mvarMouseCol)
        If foundMeasure Is Nothing Then
            If Me.mvarMouseRow < Me.QueryStaticResult.FixedRowCount AndAlso Me.mvarMouseCol >= Me.QueryStaticResult.FixedColumnCount + Me.QueryStaticResult.ColumnCount AndAlso Me.mvarMouseCol < Me.QueryStaticResult.FixedColumnCount + Me.QueryStaticResult.ColumnCount + Me.QueryStaticResult.SumColumnCount Then
                Try
                    Dim ser As String = CType(Me.GridQueryResults(Me.mvarMouseRow, Me.mvarMouseCol), String)
                    ser = ser.Substring(0, ser.Length - 3)
                    For Each foundMeasure In Me.QueryStaticResult.QueryMeasures
                        If foundMeasure.MeasureCaption = ser Then
                            MeasureFound = True
                            Exit For
                        End If
                    Next
                Catch ex As Exception

                End Try
                If Not MeasureFound Then foundMeasure = Nothing
            End If
        End If
        If foundMeasure Is Nothing AndAlso Me.mvarMouseCol >= Me.QueryStaticResult.FixedColumnCount Then
            Exit Sub
        End If

        Me.OnPropertyChanged(PropertyEnum.PC_Cursor, Nothing)
        If Me.mvarMouseCol >= Me.QueryStaticResult.FixedColumnCount Then
            ' The extra Nothing check does not change the outcome, since the guard above has
            ' already exited for a data column without a measure.
            If Not foundMeasure Is Nothing AndAlso foundMeasure.IsNumeric Then
                Me.QueryStaticResult.SortGridByColumnDesc(Me.GridQueryResults, Me.mvarMouseCol, False)
            Else
                Me.QueryStaticResult.SortGridByColumnDesc(Me.GridQueryResults, Me.mvarMouseCol, True)
            End If
        Else
            Me.QueryStaticResult.SortGridByRowDesc(Me.GridQueryResults, Me.mvarMouseCol)
        End If
        Me.OnPropertyChanged(PropertyEnum.PC_DefaultCursor, Nothing)
        SetTableExtendedTableProperties_SetFixColumnWidth(True)

    End Sub
    ''' <summary>
    ''' Returns the image at num, or Nothing when the list is missing or num is outside it, because
    ''' any exception from the lookup is caught.
    ''' </summary>
    Public Function GetGeneral16Icon(ByVal num As Integer) As Image
        Dim img As Image
        Try
            img = Me.ImageList16.Images(num)
        Catch ex As Exception
            img = Nothing
        End Try
        Return img
    End Function
End Class
End Namespace
