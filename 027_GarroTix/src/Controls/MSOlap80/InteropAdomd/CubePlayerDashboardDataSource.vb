' Hosts one dashboard panel's cube query and shows its results as a pivot grid or a 2D chart. The
' constructor stores the panel, and each run, tab switch or source notification reads the panel's
' type and item name to pick the tab and build the header title. ExecuteQuery and
' ExecuteWithParameters send the panel's MDX to the results table source, and a graph panel's
' chart is then filled from that same table source. Notifications from the table source, the graph
' source and the header are all sent on through the PropertyChanged event. SetCaption rebuilds the
' title after each change and saves the table source caption for SetCaption_Ctrl.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1Chart

Namespace Controls.MSOlap80.InteropAdomd
Public Class CubePlayerDashboardDataSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerMultiResultsDataSource

#Region "Private - Objects used in class"

    ''' <summary>
    ''' Raised for every notification this control passes on. The second argument tells whether it
    ''' came from the table source, the graph source, the panel or the header.
    ''' </summary>
    Public Event PropertyChanged As CubePlayerMultiResultsDataSource.PropertyChangeHandler
    ''' <summary>
    ''' Set once by the constructor. Nearly every method reads this panel's type, item name and MDX
    ''' text, so it must not be Nothing when they run.
    ''' </summary>
    Protected mvarPanel As QueryDashBoardPanel

#End Region

#Region " Class code"
    ''' <summary>
    ''' Filled at the end of each SetCaption call from the table source caption, and read back only
    ''' by SetCaption_Ctrl.
    ''' </summary>
    Private CaptionOriginal As String = ""
    Private CaptionNewWindow As String = ""
    ''' <summary>
    ''' The panel is kept by reference, so a type change made here (PivotGrid becoming PivotTable)
    ''' is seen by every other holder of that panel.
    ''' </summary>
    Public Sub New(ByRef MyPanel As QueryDashBoardPanel)
        MyBase.New()
        InitializeComponent()
        mvarPanel = MyPanel
        SHTitle.Text = mvarPanel.ItemName

    End Sub

    ''' <summary>
    ''' The base setup runs first. The rest only runs once the base reports the control as
    ''' initialised, so an early call does nothing and can be repeated later.
    ''' </summary>
    Friend Overrides Sub InitialiseControlState()
        MyBase.InitialiseControlState()
        Try
            If Me.IsInitialised = False Then

                Exit Sub
            End If
            Me.QueryTableSource.AllowCopySpecial = True
            ' Both sources get a Tag that points back to this dashboard control.
            Me.QueryTableSource.Tag = Me
            Me.CubePlayerResultsGraph2DSource.Tag = Me

            ' A PivotGrid panel is rewritten as PivotTable on the shared panel. The caption code
            ' only tests for PivotTable and Graph2D, so without this change a PivotGrid panel
            ' would never get a title there.
            Select Case mvarPanel.QueryDashBoardPanelType
                Case QueryPanelTypeEnum.PivotGrid
                    Me.TabMainControl.SelectedTabPage = Me.tpGrid
                    Me.TabMainControl.SelectedPageIndex = 0
                    mvarPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.PivotTable

                Case QueryPanelTypeEnum.PivotTable
                    Me.TabMainControl.SelectedTabPage = Me.tpGrid
                    Me.TabMainControl.SelectedPageIndex = 0
                Case QueryPanelTypeEnum.Graph2D
                    Me.TabMainControl.SelectedTabPage = Me.tpGraph2D
                    Me.TabMainControl.SelectedPageIndex = 1
            End Select
            ' Any exception from the steps above is swallowed, so a failed setup leaves the tab
            ' and title as they were.
            SHTitle.Text = mvarPanel.ItemName
            Me.SetHeaderImage()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the panel's parameterised MDX rather than its plain command. Both strings must be
    ''' non-blank, and the control must be initialised, or the method returns without running
    ''' anything.
    ''' </summary>
    Public Sub ExecuteWithParameters()
        Try
            If mvarPanel Is Nothing Then Exit Sub
            If mvarPanel.MdxCommand Is Nothing Then Exit Sub
            If mvarPanel.MdxCommand = "" Then Exit Sub
            If mvarPanel.MdxCommand.Trim.Length = 0 Then Exit Sub
            If mvarPanel.ParemeterisedMdxCommand Is Nothing Then Exit Sub
            If mvarPanel.ParemeterisedMdxCommand = "" Then Exit Sub
            If mvarPanel.ParemeterisedMdxCommand.Trim.Length = 0 Then Exit Sub
            ' Tries to initialise once. If the control is still not ready after that, the query is
            ' skipped.
            If Me.IsInitialised = False Then InitialiseControlState()
            If Me.IsInitialised = False Then Exit Sub
            If Me.CubePlayerResultsTableSource Is Nothing Then Exit Sub
            ' Picks the same tab as InitialiseControlState and turns PivotGrid into PivotTable
            ' before the query starts.
            Select Case mvarPanel.QueryDashBoardPanelType
                Case QueryPanelTypeEnum.PivotGrid
                    Me.TabMainControl.SelectedTabPage = Me.tpGrid
                    Me.TabMainControl.SelectedPageIndex = 0
                    mvarPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.PivotTable

                Case QueryPanelTypeEnum.PivotTable
                    Me.TabMainControl.SelectedTabPage = Me.tpGrid
                    Me.TabMainControl.SelectedPageIndex = 0
                Case QueryPanelTypeEnum.Graph2D
                    Me.TabMainControl.SelectedTabPage = Me.tpGraph2D
                    Me.TabMainControl.SelectedPageIndex = 1
            End Select
            Me.CubePlayerResultsTableSource.ExecuteQuery(Me.mvarPanel, Me.mvarPanel.ParemeterisedMdxCommand)
            ' Refreshes the title once the query call has returned. Any exception in this method
            ' is swallowed, and the title then stays as it was.
            SetCaption()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' When MyInternalQuery is set and a result already exists, this runs the panel's MDX through
    ''' the external-source path with the clipboard member. It can first rebuild the measure list
    ''' from the panel's exceptions. In every other case it runs the panel itself through the table
    ''' source.
    ''' </summary>
    Public Overrides Sub ExecuteQuery(Optional MyInternalQuery As Boolean = False, Optional ByVal MyQueryClipBoardMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryClipBoardMember = Nothing)
        Try
            If mvarPanel Is Nothing Then Exit Sub
            If mvarPanel.MdxCommand Is Nothing Then Exit Sub
            If mvarPanel.MdxCommand = "" Then Exit Sub
            If mvarPanel.MdxCommand.Trim.Length = 0 Then Exit Sub
            If Me.IsInitialised = False Then InitialiseControlState()
            If Me.IsInitialised = False Then Exit Sub
            If Me.CubePlayerResultsTableSource Is Nothing Then Exit Sub



            Select Case mvarPanel.QueryDashBoardPanelType
                Case QueryPanelTypeEnum.PivotGrid
                    Me.TabMainControl.SelectedTabPage = Me.tpGrid
                    Me.TabMainControl.SelectedPageIndex = 0
                    mvarPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.PivotTable

                Case QueryPanelTypeEnum.PivotTable
                    Me.TabMainControl.SelectedTabPage = Me.tpGrid
                    Me.TabMainControl.SelectedPageIndex = 0
                Case QueryPanelTypeEnum.Graph2D
                    Me.TabMainControl.SelectedTabPage = Me.tpGraph2D
                    Me.TabMainControl.SelectedPageIndex = 1
            End Select
            ' The exception rebuild only happens for an internal query that already has a result,
            ' because it replaces the measures of that result.
            If MyInternalQuery AndAlso Not Me.QueryTableResult Is Nothing Then
                If mvarPanel.IsExceptionDefined Then
                    Dim myStyleMin As CellStyle = Nothing
                    Dim myStyleMax As CellStyle = Nothing
                    Dim fmaxString As String = ""
                    Dim fminString As String = ""
                    Dim arrstrMaxStyles() As String
                    Dim arrstrMinStyles() As String
                    ' Step one removes the _MAXIMUM and _MINIMUM grid styles named after each
                    ' current measure caption. Step two empties the measure list, walking
                    ' backwards so RemoveAt does not shift the items still to be visited.
                    If Me.QueryTableResult.QueryMeasures.Count > 0 Then
                        Dim ncnt As Integer = 0
                        For ncnt = 0 To Me.QueryTableSource.QueryTableResult.QueryMeasures.Count - 1
                            If Not Me.QueryTableSource.GridQueryResults.Styles.Item(Me.QueryTableResult.QueryMeasures(ncnt).MeasureCaption & "_MAXIMUM") Is Nothing Then
                                Me.QueryTableSource.GridQueryResults.Styles.Remove(Me.QueryTableResult.QueryMeasures(ncnt).MeasureCaption & "_MAXIMUM")
                            End If
                            If Not Me.QueryTableSource.GridQueryResults.Styles.Item(Me.QueryTableResult.QueryMeasures(ncnt).MeasureCaption & "_MINIMUM") Is Nothing Then
                                Me.QueryTableSource.GridQueryResults.Styles.Remove(Me.QueryTableResult.QueryMeasures(ncnt).MeasureCaption & "_MINIMUM")
                            End If
                        Next
                        For ncnt = Me.QueryTableResult.QueryMeasures.Count - 1 To 0 Step -1
                            Me.QueryTableResult.QueryMeasures.RemoveAt(ncnt)
                        Next
                        Dim nindex As Integer = 0

                        ' Each panel exception becomes a new measure. Its unique name comes from
                        ' ItemUniqueName and its caption from ItemName, so the styles created
                        ' below are named after the exception's item name.
                        For Each myQueryException As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryException In Me.mvarPanel.QueryExceptions

                            Dim myQueryMeasure As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                            myQueryMeasure.MeasureName = myQueryException.ItemUniqueName
                            myQueryMeasure.MeasureCaption = myQueryException.ItemName
                            myQueryMeasure.IsExceptionDefined = True
                            myQueryMeasure.ExcludeEmptyCells = myQueryException.ExcludeEmptyCells
                            ' A failure while copying the bounds is ignored here. ResetExceptionsM
                            ' on the next line is still given the same two values.
                            Try

                                myQueryMeasure.MaximumValue = myQueryException.MaxValue
                                myQueryMeasure.MinimumValue = myQueryException.MinValue
                            Catch ex As Exception

                            End Try

                            myQueryMeasure.ResetExceptionsM(myQueryException.MaxValue, myQueryException.MinValue, True, True, "", "")
                            Me.QueryTableResult.QueryMeasures.Add(myQueryMeasure)
                            nindex += 1
                            ' Finds the measure in the table source result whose name equals the
                            ' exception's unique name. Only the first match is styled, because the
                            ' inner loop ends with Exit For.
                            For Each myQueryMeasure1 As QueryMeasure In Me.QueryTableSource.QueryTableResult.QueryMeasures
                                If myQueryMeasure1.MeasureName.Equals(myQueryException.ItemUniqueName) Then
                                    myQueryMeasure1.ExcludeEmptyCells = myQueryException.ExcludeEmptyCells
                                    Try
                                        myStyleMax = Me.QueryTableSource.GridQueryResults.Styles.Add(myQueryMeasure1.MeasureCaption & "_MAXIMUM")
                                        ' A style string that does not parse skips the styling of
                                        ' this exception. The remaining exceptions are still
                                        ' processed and the query is still executed.
                                        If myStyleMax.ParseString(myQueryException.MaxStyle) = False Then
                                            Me.QueryTableSource.GridQueryResults.Styles.Remove(myStyleMax)
                                            Exit For
                                        End If
                                    Catch ex As Exception
                                        ' If adding or parsing the maximum style throws, the
                                        ' partly made style is removed and the whole method
                                        ' returns. Later exceptions are then not processed and the
                                        ' query is not run.
                                        If Not myStyleMax Is Nothing Then
                                            Me.QueryTableSource.GridQueryResults.Styles.Remove(myStyleMax)
                                        End If
                                        Exit Sub
                                    End Try
                                    Try
                                        myStyleMin = Me.QueryTableSource.GridQueryResults.Styles.Add(myQueryMeasure1.MeasureCaption & "_MINIMUM")
                                        ' The minimum style follows the same rule as the maximum
                                        ' style. A string that does not parse removes the new
                                        ' style and skips the styling of this exception.
                                        If myStyleMin.ParseString(myQueryException.MinStyle) = False Then
                                            Me.QueryTableSource.GridQueryResults.Styles.Remove(myStyleMin)
                                            Exit For
                                        End If

                                        ' This block always runs. It pulls a plain colour name out
                                        ' of each style string. For example, "a;BackColor:Red;b"
                                        ' splits on ";" into 3 parts, and the second part
                                        ' "BackColor:Red" has fewer than 3 comma-separated pieces,
                                        ' so it becomes "Red".
                                        If True Then
                                            fmaxString = myQueryException.MaxStyle
                                            fminString = myQueryException.MinStyle
                                            arrstrMaxStyles = Split(fmaxString, ";")
                                            arrstrMinStyles = Split(fminString, ";")
                                            ' When the string has 2 or fewer ";" parts, or the
                                            ' second part has 3 or more commas, the text is not
                                            ' reduced to a colour name. Any text that still starts
                                            ' with "BackColor" leaves the colour from ParseString
                                            ' untouched below.
                                            If arrstrMaxStyles.Length > 2 Then
                                                fmaxString = arrstrMaxStyles(1)
                                                Dim tempstr() As String = Split(fmaxString, ",")
                                                If tempstr.Length < 3 Then
                                                    fmaxString = Replace(fmaxString, "BackColor:", "")
                                                End If
                                            End If
                                            If arrstrMinStyles.Length > 2 Then
                                                fminString = arrstrMinStyles(1)
                                                Dim tempstr() As String = Split(fminString, ",")
                                                If tempstr.Length < 3 Then
                                                    fminString = Replace(fminString, "BackColor:", "")
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' An exception here removes the minimum style and returns
                                        ' without running the query, as happens for the maximum
                                        ' style.
                                        If Not myStyleMin Is Nothing Then
                                            Me.QueryTableSource.GridQueryResults.Styles.Remove(myStyleMin)
                                        End If
                                        Exit Sub
                                    End Try

                                    ' Only text that was reduced to a name is passed to
                                    ' Color.FromName. The back and fore colours are then copied
                                    ' onto the measure so that it carries the final style colours
                                    ' as well as the bounds.
                                    If Not myStyleMax Is Nothing AndAlso Not myStyleMin Is Nothing Then
                                        If Not fmaxString.StartsWith("BackColor") Then
                                            Dim maxColor As System.Drawing.Color = System.Drawing.Color.FromName(fmaxString)
                                            myStyleMax.BackColor = maxColor
                                        End If
                                        If Not fminString.StartsWith("BackColor") Then
                                            Dim minColor As System.Drawing.Color = System.Drawing.Color.FromName(fminString)
                                            myStyleMin.BackColor = minColor
                                        End If
                                        myQueryMeasure1.IsExceptionDefined = True
                                        myQueryMeasure1.MaximumBackColor = myStyleMax.BackColor
                                        myQueryMeasure1.MaximumForeColor = myStyleMax.ForeColor
                                        myQueryMeasure1.MaximumValue = myQueryException.MaxValue
                                        myQueryMeasure1.MinimumBackColor = myStyleMin.BackColor
                                        myQueryMeasure1.MinimumForeColor = myStyleMin.ForeColor
                                        myQueryMeasure1.MinimumValue = myQueryException.MinValue


                                        ' Both exception styles take their text alignment from the
                                        ' measure's _MeasureStyle style in the query control's
                                        ' style collection, when that style exists.
                                        If Not Me.QueryTableSource.GridQueryControl.Styles.Item(myQueryMeasure1.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                            myStyleMin.TextAlign = Me.QueryTableSource.GridQueryControl.Styles.Item(myQueryMeasure1.MeasureCaption & "_MeasureStyle").TextAlign
                                            myStyleMax.TextAlign = Me.QueryTableSource.GridQueryControl.Styles.Item(myQueryMeasure1.MeasureCaption & "_MeasureStyle").TextAlign

                                        End If

                                    End If
                                    Exit For
                                End If
                            Next

                        Next


                    End If
                End If
                ' Reached for every internal query that has a result, whether or not exceptions
                ' were rebuilt above.
                Me.CubePlayerResultsTableSource.ExecuteQueryForExternalSource(Me.mvarPanel.MdxCommand, MyQueryClipBoardMember)

            Else
                Me.CubePlayerResultsTableSource.ExecuteQuery(Me.mvarPanel)
            End If
            SetCaption()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the grid page and resets the title to the bare item name before SetCaption adds
    ''' filter details to it.
    ''' </summary>
    Public Overrides Sub ShowGrid()
        Me.TabMainControl.SelectedPageIndex = 0
        SHTitle.Text = mvarPanel.ItemName
        SetCaption()
    End Sub

    ''' <summary>
    ''' The graph page is always selected first. The chart is only drawn when a cell set with one or
    ''' two axes exists, so other results leave the graph page as it was.
    ''' </summary>
    Public Overrides Sub ShowGraph2D()
        Me.TabMainControl.SelectedPageIndex = 1
        If Me.QueryTableResult Is Nothing Then
            Exit Sub
        End If
        If Me.QueryTableResult.CellSet Is Nothing Then
            Exit Sub
        End If
        If Me.QueryTableResult.CellSet.Axes.Count > 2 Or Me.QueryTableResult.CellSet.Axes.Count < 1 Then
            Exit Sub
        End If
        ' Only a Graph2D panel passes its graph style to the graph source and draws the chart from
        ' the table source's current results.
        If Me.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D Then
            If Not Me.QueryDashBoardPanel Is Nothing Then
                Dim MyGraphStyle1 As IQueryGraphStyle = Me.QueryDashBoardPanel
                Me.CubePlayerResultsGraph2DSource.IQueryGraphStyle = MyGraphStyle1

            End If
            Me.CubePlayerResultsGraph2DSource.ExecuteQuery(Me.CubePlayerResultsTableSource)
            SHTitle.Text = mvarPanel.ItemName & " - " & Me.CubePlayerResultsGraph2DSource.Caption
        End If
        ' Copies the Stacked setting of the first chart group onto the second one, but only when
        ' both groups are found.
        If Not Me.CubePlayerResultsGraph2DSource Is Nothing AndAlso Not Me.CubePlayerResultsGraph2DSource.GraphControl Is Nothing AndAlso Not Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups Is Nothing AndAlso Not Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups.Item(0) Is Nothing Then
            If Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups.Item(0).Stacked = True AndAlso Not Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups.Item(1) Is Nothing Then
                Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups.Item(1).Stacked = True
            ElseIf Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups.Item(0).Stacked = False AndAlso Not Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups.Item(1) Is Nothing Then
                Me.CubePlayerResultsGraph2DSource.GraphControl.ChartGroups.Item(1).Stacked = False
            End If
        End If
        SetCaption()
    End Sub

    ''' <summary>
    ''' Sets the title from the new panel name. PivotGrid and other types have no case here, and
    ''' their title is set only by the SetCaption call at the end.
    ''' </summary>
    Public Overrides Sub OnPanelNameChanged()

        Select Case mvarPanel.QueryDashBoardPanelType
            Case QueryPanelTypeEnum.PivotTable
                SHTitle.Text = mvarPanel.ItemName

            Case QueryPanelTypeEnum.Graph2D
                SHTitle.Text = mvarPanel.ItemName & " - " & CubePlayerResultsGraph2DSource.Caption
        End Select
        SetCaption()
    End Sub

    Public ReadOnly Property QueryDashBoardPanel() As QueryDashBoardPanel
        Get
            Return mvarPanel
        End Get
    End Property

    ''' <summary>
    ''' Handles the table source's notifications. Success brings the grid tab forward, and the busy
    ''' mark on the header is turned off on success, error, cancel and clear and turned on for
    ''' refresh. Every notification, handled or not, is then sent on as a QueryTableSource change.
    ''' </summary>
    Protected Overrides Sub OnQueryResultsTableSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)
        Select Case MyProperty
            Case CubePlayerBaseSource.PropertyEnum.RelationalColumns

            Case CubePlayerBaseSource.PropertyEnum.ExecuteBegin

            Case CubePlayerBaseSource.PropertyEnum.ExecuteEnd

            Case CubePlayerBaseSource.PropertyEnum.ExecuteSuccess
                Me.TabMainControl.SelectedTabPage = Me.tpGrid
                Me.SHTitle.ShowBusy = False
            Case CubePlayerBaseSource.PropertyEnum.ExecuteError
                Me.SHTitle.ShowBusy = False
            Case CubePlayerBaseSource.PropertyEnum.ExecuteCancel
                Me.SHTitle.ShowBusy = False
            Case CubePlayerBaseSource.PropertyEnum.CBPClear
                Me.SHTitle.ShowBusy = False
            Case CubePlayerBaseSource.PropertyEnum.CBPRefresh
                Me.SHTitle.ShowBusy = True
            Case CubePlayerBaseSource.PropertyEnum.Rebind

                ' On rebind, a Graph2D panel is drawn as a chart when graphing is enabled.
                ' Otherwise the shared panel is switched to PivotTable and shown as a grid, so
                ' later title builds treat it as a table.
                If Me.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D Then
                    If IsGraph2DEnabled Then
                        Me.ShowGraph2D()
                    Else
                        Me.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.PivotTable

                        Me.ShowGrid()
                    End If
                End If
                SetCaption()

            Case CubePlayerBaseSource.PropertyEnum.CBPStartGetData
            Case CubePlayerBaseSource.PropertyEnum.CBPEndGetData
            Case CubePlayerBaseSource.PropertyEnum.Notes

            Case CubePlayerBaseSource.PropertyEnum.Caption
                SetCaption()

            Case CubePlayerBaseSource.PropertyEnum.Grid_ItemChanged
            Case CubePlayerBaseSource.PropertyEnum.Grid_SortGrid
            Case CubePlayerBaseSource.PropertyEnum.Grid_LoadLayout
            Case CubePlayerBaseSource.PropertyEnum.Grid_SaveLayout

        End Select
        RaiseEvent PropertyChanged(MySender, CubePlayerMultiResultsDataSource.PropertyEnum.QueryTableSource, MyProperty, MyData)

    End Sub

    ''' <summary>
    ''' Only a caption change from the graph source updates the title. All graph notifications are
    ''' then sent on as QueryGraphSource changes.
    ''' </summary>
    Protected Overrides Sub OnQueryResultsGraph2DSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)
        Select Case MyProperty
            Case CubePlayerBaseSource.PropertyEnum.ExecuteBegin
            Case CubePlayerBaseSource.PropertyEnum.ExecuteEnd
            Case CubePlayerBaseSource.PropertyEnum.ExecuteSuccess
            Case CubePlayerBaseSource.PropertyEnum.ExecuteError
            Case CubePlayerBaseSource.PropertyEnum.ExecuteCancel
            Case CubePlayerBaseSource.PropertyEnum.Notes
            Case CubePlayerBaseSource.PropertyEnum.Caption
                SHTitle.Text = mvarPanel.ItemName & " - " & Me.CubePlayerResultsGraph2DSource.Caption
                SetCaption()

        End Select
        RaiseEvent PropertyChanged(MySender, CubePlayerMultiResultsDataSource.PropertyEnum.QueryGraphSource, MyProperty, MyData)
    End Sub

    Protected Overrides Sub OnHeaderClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs)
        ' A header click is reported as a Panel change and a double-click as a Header change. Both
        ' pass -1 in place of a source property, with the click arguments as the data.
        RaiseEvent PropertyChanged(Me, CubePlayerMultiResultsDataSource.PropertyEnum.Panel, -1, e)
    End Sub

    Protected Overrides Sub OnHeaderDoubleClick(ByRef Sender As Object, ByVal e As GarroTix.Controls.ControlBase.SuperHeaderClickEventArgs)
        RaiseEvent PropertyChanged(Me, CubePlayerMultiResultsDataSource.PropertyEnum.Header, -1, e)

    End Sub

    ''' <summary>
    ''' MyValue is not sent on. Listeners only receive a Panel change with no data.
    ''' </summary>
    Public Overrides Sub OnPanelChanged(ByVal MyValue As Boolean)
        RaiseEvent PropertyChanged(Me, CubePlayerMultiResultsDataSource.PropertyEnum.Panel, -1, Nothing)
    End Sub
    ''' <summary>
    ''' Builds the header title from the item name, plus the graph caption for Graph2D panels. The
    ''' captions of user-defined filters are added in brackets, for example "Sales (Year, Region)".
    ''' When there are no user-defined filters but the result has a where clause, " (***)" is added
    ''' instead.
    ''' </summary>
    Public Sub SetCaption()

        Dim CaptionStatus As String = ""
        Try
            If Me.QueryTableResult Is Nothing Then
                GoTo CaptionSpecified

            End If
            If Me.QueryTableResult.QueryTableFilters Is Nothing Then
                GoTo CaptionSpecified
            End If
            ' With no filters at all, a non-empty where clause sets the "(***)" title and returns
            ' straight away. In that case CaptionOriginal is not updated and the notes image is
            ' not checked.
            If Me.QueryTableResult.QueryTableFilters.Count <= 0 Then
                If Me.QueryTableResult.WhereClause <> "" Then
                    Select Case mvarPanel.QueryDashBoardPanelType
                        Case QueryPanelTypeEnum.PivotTable
                            SHTitle.Text = mvarPanel.ItemName & " (***)"
                        Case QueryPanelTypeEnum.Graph2D
                            SHTitle.Text = mvarPanel.ItemName & " - " & CubePlayerResultsGraph2DSource.Caption & " (***)"
                    End Select
                    Exit Sub
                End If
                GoTo CaptionSpecified

            End If
            If Me.CubePlayerResultsTableSource Is Nothing Then
                GoTo CaptionSpecified

            End If
            ' Filters not marked as user-defined are left out of the list. If none qualify, the
            ' text stays empty and the where-clause check below decides the suffix.
            For Each aFilter As QueryTableFilter In Me.QueryTableResult.QueryTableFilters
                If aFilter.IsUserDefined = True Then
                    If CaptionStatus <> "" Then
                        CaptionStatus &= ", "
                    End If
                    CaptionStatus &= aFilter.Caption
                End If
            Next

        Catch ex As Exception

        End Try


' Every path that is not an early return comes here. The plain title is written first, so it stays
' in place if a later step throws.
CaptionSpecified:
        Try
            Select Case mvarPanel.QueryDashBoardPanelType
                Case QueryPanelTypeEnum.PivotTable
                    SHTitle.Text = mvarPanel.ItemName
                Case QueryPanelTypeEnum.Graph2D
                    SHTitle.Text = mvarPanel.ItemName & " - " & CubePlayerResultsGraph2DSource.Caption
            End Select
            If CaptionStatus <> "" Then
                Select Case mvarPanel.QueryDashBoardPanelType
                    Case QueryPanelTypeEnum.PivotTable
                        SHTitle.Text = mvarPanel.ItemName & " (" & CaptionStatus & ")"
                    Case QueryPanelTypeEnum.Graph2D
                        SHTitle.Text = mvarPanel.ItemName & " - " & CubePlayerResultsGraph2DSource.Caption & " (" & CaptionStatus & ")"
                End Select
            Else
                ' When no result exists, reading WhereClause throws, and the Catch leaves the
                ' plain title written above.
                If Me.QueryTableResult.WhereClause <> "" Then
                    Select Case mvarPanel.QueryDashBoardPanelType
                        Case QueryPanelTypeEnum.PivotTable
                            SHTitle.Text = mvarPanel.ItemName & " (***)"
                        Case QueryPanelTypeEnum.Graph2D
                            SHTitle.Text = mvarPanel.ItemName & " - " & CubePlayerResultsGraph2DSource.Caption & " (***)"
                    End Select
                End If
            End If
        Catch ex As Exception

        End Try

        ' Saved after the title is built, so SetCaption_Ctrl shows the table source caption from
        ' the latest run.
        CaptionOriginal = CubePlayerResultsTableSource.Caption
        CheckForNotes()
    End Sub
    ''' <summary>
    ''' Shows an image from ImageList16 on the left of the header when the table style's
    ''' "DoWeHaveNotes" value equals "YES" in any letter case. Any other value, an empty one, or a
    ''' missing table source clears the image.
    ''' </summary>
    Public Sub CheckForNotes()
        Try
            If Not Me.CubePlayerResultsTableSource Is Nothing AndAlso Not String.IsNullOrEmpty(CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes")) AndAlso CubePlayerResultsTableSource.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes").ToUpper = "YES" Then
                Me.SHTitle.ImageList = Me.ImageList16
                Me.SHTitle.Image = Me.ImageList16.Images(119)
                Me.SHTitle.ImagePositionLeft = True


            Else
                Me.SHTitle.ImageList = Nothing
                Me.SHTitle.Image = Nothing
                Me.SHTitle.ImagePositionLeft = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the title from CaptionOriginal, so it reflects the last completed SetCaption. For a
    ''' table source in a new window, a localized marker in double angle brackets is put in front.
    ''' </summary>
    Public Sub SetCaption_Ctrl()
        If Me.QueryTableSource.IsNewWindow Then
            Me.SHTitle.Text = "<<" & My.Resources.CubePlayerLocalization.Z0038_NEW_WINDOW & ">> " & CaptionOriginal
        Else
            Me.SHTitle.Text = CaptionOriginal
        End If
    End Sub
#End Region

End Class
End Namespace
