' Runs the MDX behind the table grid and swaps the result into the grid, dispatches drill and
' filter menu commands, and switches the table between simple and partial display.
' ExecuteInternalQuery first decides whether to run at all: in designer mode, when parameters are
' pending, or for a new window it only passes the MDX on through OnPropertyChanged. It also hands
' off to a threaded path when a display mode is set. Otherwise it fetches a cellset from
' mvarCurrentCube and judges emptiness from the axis count. It then installs a new
' QueryTableResult or reports a warning and a history entry. Every outcome, including errors,
' reaches listeners as a PropertyEnum notification.
Imports C1.Win.C1Preview.Export
Imports C1.Win.C1FlexGridPrintable
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CubeBuilder

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
		Inherits CubePlayerBaseSource

		Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle
		Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryInternalDrill

        ''' <summary>
        ''' Runs MySourceMdx on a connection of its own, built from the current cube's database
        ''' connection string, with every entry of ServerParameters bound by name and value. It
        ''' returns Nothing when there are no server parameters, when QueryTableResult or
        ''' mvarCurrentCube is Nothing, when the connection does not reach the Open state, or when
        ''' any exception is caught. MyErrorInfo is assigned only in the Catch branches, so on a
        ''' plain Nothing return the caller's value is left as it was.
        ''' </summary>
        Private Function GetParameterizedCellset(ByVal MySourceMdx As String, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As CellSet
            Dim oCellSet As CellSet = Nothing
            Dim oCommand As AdomdCommand = Nothing
            Dim oConnection As AdomdConnection = Nothing
            Dim oParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameter

            Try
                ' With no server parameters nothing is opened and the method falls through to
                ' return Nothing.
                If ServerParameters.Count > 0 Then
                    If QueryTableResult Is Nothing Then
                        Return Nothing
                    End If
                    If mvarCurrentCube Is Nothing Then
                        Return Nothing
                    End If

                    oConnection = New AdomdConnection
                    oConnection.ConnectionString = mvarCurrentCube.Database.ConnectionString
                    oConnection.Open()
                    ' The command is only built when Open actually left the connection open;
                    ' otherwise oCellSet stays Nothing.
                    If oConnection.State = ConnectionState.Open Then
                        oCommand = New AdomdCommand(MySourceMdx)
                        oCommand.Connection = oConnection
                        ' The command is new, so clearing is a guard that ensures only the loop
                        ' below defines parameters.
                        oCommand.Parameters.Clear()
                        For Each oParameter In ServerParameters
                            Dim oParam As AdomdParameter = oCommand.Parameters.Add( _
                                                           New AdomdParameter(oParameter.ParameterName, oParameter.Value) _
                                                           )
                        Next
                        oCellSet = oCommand.ExecuteCellSet
                    End If
                End If
            Catch ex As AdomdConnectionException
                ' Every Catch builds the same critical ApplicationError from the exception. VB
                ' takes the first matching Catch, so the specific Adomd exceptions sit before
                ' AdomdException, and Exception comes last.
                MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.[Error], ErrorSeverityEnum.Critical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            Catch ex As AdomdErrorResponseException
                MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.[Error], ErrorSeverityEnum.Critical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            Catch ex As AdomdUnknownResponseException
                MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.[Error], ErrorSeverityEnum.Critical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            Catch ex As AdomdCacheExpiredException
                MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.[Error], ErrorSeverityEnum.Critical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            Catch ex As AdomdException
                MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.[Error], ErrorSeverityEnum.Critical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            Catch ex As Exception
                MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.[Error], ErrorSeverityEnum.Critical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
            Finally
                ' Runs on every path, including the early Returns, where both objects are still
                ' Nothing and the checks skip disposal.
                If oCommand IsNot Nothing Then oCommand.Dispose()
                If oConnection IsNot Nothing Then oConnection.Dispose()
            End Try

            Return oCellSet

        End Function

        ''' <summary>
        ''' Main execution path for the table. MyCheckExceptionsDefined chooses between the
        ''' Designer_Exceptions and Designer notifications when execution is deferred. When it is
        ''' True and exceptions are defined, it also keeps the current measures for the new cellset.
        ''' The method never throws. Every failure ends in an Exception notification.
        ''' </summary>
        Protected Overrides Sub ExecuteInternalQuery(ByVal MyMdxCommand As String, Optional ByVal MyCheckExceptionsDefined As Boolean = False)
            Dim oCheckForEmptyCellset As Boolean
            Dim tableCellset As CellSet
            Dim oErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase
            Dim oEmptyCellset As String

            Dim oQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
            Dim queryEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor
            Dim queryDashBoard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard
            Dim dashboardDataSource As CubePlayerDashboardDataSource
            Dim errorDialog As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogResultEmptyCellset

            Try
                ' In designer mode the query is not run here. The MDX is handed to listeners
                ' instead, and the same deferral pattern repeats for the parameter and new-window
                ' checks below.
                If IsDeignerQuery Then
                    If MyCheckExceptionsDefined Then
                        OnPropertyChanged(PropertyEnum.Designer_Exceptions, MyMdxCommand)
                    Else
                        OnPropertyChanged(PropertyEnum.Designer, MyMdxCommand)
                    End If
                    Return
                End If

                If ParentForm IsNot Nothing Then
                    If ParentForm.Tag IsNot Nothing Then
                        ' A hosting query editor that has parameters defers execution, so an
                        ' unparameterised run never hits the server.
                        If TypeOf ParentForm.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor Then
                            queryEditor = ParentForm.Tag
                            If queryEditor.HasParameters Then
                                If MyCheckExceptionsDefined Then
                                    OnPropertyChanged(PropertyEnum.Designer_Exceptions, MyMdxCommand)
                                Else
                                    OnPropertyChanged(PropertyEnum.Designer, MyMdxCommand)
                                End If
                                Return
                            End If
                        End If

                        ' A dashboard with linked parameters defers in the same way. Without
                        ' linked parameters, the panel of this control's own dashboard data source
                        ' is checked next.
                        If TypeOf ParentForm.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard Then
                            queryDashBoard = ParentForm.Tag
                            If queryDashBoard.LinkedParameters.Count > 0 Then
                                If MyCheckExceptionsDefined Then
                                    OnPropertyChanged(PropertyEnum.Designer_Exceptions, MyMdxCommand)
                                Else
                                    OnPropertyChanged(PropertyEnum.Designer, MyMdxCommand)
                                End If
                                Return
                            Else
                                ' Any failure while inspecting Tag is swallowed, so a bad Tag lets
                                ' the query run normally instead of aborting it.
                                Try
                                    If Tag IsNot Nothing AndAlso TypeOf Tag Is CubePlayerDashboardDataSource Then
                                        dashboardDataSource = Tag
                                        If dashboardDataSource IsNot Nothing Then
                                            If dashboardDataSource.QueryDashBoardPanel IsNot Nothing AndAlso dashboardDataSource.QueryDashBoardPanel.HasParameters Then
                                                If MyCheckExceptionsDefined Then
                                                    OnPropertyChanged(PropertyEnum.Designer_Exceptions, MyMdxCommand)
                                                Else
                                                    OnPropertyChanged(PropertyEnum.Designer, MyMdxCommand)
                                                End If
                                                Return
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                            End If

                        End If
                    End If
                End If

                ' A query meant for a new window is only announced, not executed in this control.
                If IsNewWindow Then
                    If MyCheckExceptionsDefined Then
                        OnPropertyChanged(PropertyEnum.Designer_Exceptions, MyMdxCommand)
                    Else
                        OnPropertyChanged(PropertyEnum.Designer, MyMdxCommand)
                    End If
                    Return
                End If

                ' Any display mode other than None goes to the threaded path. Everything below
                ' therefore runs only in DisplayMode_None.
                If DisplayMode <> GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_None Then
                    ExecuteInternalQueryInNewThread(MyMdxCommand, MyCheckExceptionsDefined)
                    Return
                End If

                Dim oExistingQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures

                oExistingQueryMeasures = Nothing

                ' Signals the start of a fresh cellset check before any state is touched.
                OnPropertyChanged(PropertyEnum.CheckedCellset, Nothing)

                ' The measure clone is taken only when the caller asks for exceptions and the
                ' current result has them. It is taken before the old result is cleaned up further
                ' down, and it is handed to the CellSet setter. Otherwise Nothing is passed.
                If MyCheckExceptionsDefined AndAlso QueryTableResult.IsExceptionDefined Then
                    oExistingQueryMeasures = QueryTableResult.QueryMeasures.Clone
                End If

                ' The replacement result is built from the current cube and the MDX. Row and
                ' column header lengths, the last measure name and any default measure carry over
                ' from the result still in use, which must therefore not be Nothing here.
                oQueryTableResult = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(mvarCurrentCube, MyMdxCommand, True)

                oQueryTableResult.IsInternalExecution = True
                oQueryTableResult.LastMeasureName = QueryTableResult.LastMeasureName
                oQueryTableResult.TableRowHeaderLength = QueryTableResult.TableRowHeaderLength
                oQueryTableResult.TableColumnHeaderLength = QueryTableResult.TableColumnHeaderLength
                If QueryTableResult.DefaultQueryMeasure IsNot Nothing Then
                    oQueryTableResult.DefaultQueryMeasure = QueryTableResult.DefaultQueryMeasure
                End If

                ' Begins the grid update and empties the grid before the server is queried, so a
                ' failed or empty query leaves a cleared grid.
                OnPropertyChanged(PropertyEnum.BeginUpdate, Nothing)
                GridHelperClass.ClearGrid(GridQueryResults)
                oErrorInfo = Nothing
                ' With server parameters the cube's parameterised call is used. Otherwise a plain
                ' GetCellSet runs, and both report errors through oErrorInfo.
                If ServerParameters.Count > 0 Then
                    tableCellset = mvarCurrentCube.ExecuteCellSetWithParameters(oQueryTableResult.SourceMdx, oErrorInfo, ServerParameters)
                Else
                    tableCellset = mvarCurrentCube.GetCellSet(oQueryTableResult.SourceMdx, oErrorInfo)
                End If

                ' A missing cellset is reported with the error info when there is one, or with
                ' Nothing when the call gave no reason.
                If tableCellset Is Nothing Then
                    If oErrorInfo IsNot Nothing Then
                        OnPropertyChanged(PropertyEnum.Exception, oErrorInfo)
                    Else
                        OnPropertyChanged(PropertyEnum.Exception, Nothing)
                    End If
                    Return
                End If

                'Workaround to handle multiple axis cellsets
                Select Case tableCellset.Axes.Count
                    ' A cellset without axes holds a single value. When its formatted text is not
                    ' empty it is shown in a dialog and the grid is left alone. An empty text
                    ' keeps oCheckForEmptyCellset True and falls into the empty-cellset warning.
                    Case 0
                        oCheckForEmptyCellset = True
                        oEmptyCellset = ""
                        ' Guards against a missing cell or a Nothing FormattedValue, so
                        ' oEmptyCellset stays the empty string in those cases.
                        If tableCellset.Item(0) IsNot Nothing AndAlso tableCellset.Item(0).FormattedValue IsNot Nothing Then
                            oEmptyCellset = tableCellset.Item(0).FormattedValue
                        End If
                        If oEmptyCellset <> "" Then
                            errorDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogResultEmptyCellset()
                            errorDialog.ImageList16 = ImageList16
                            errorDialog.ImageList16Olap = ImageList16Olap
                            errorDialog.SetButtonIcons()
                            errorDialog.txtResult.Text = oEmptyCellset
                            ' The dialog is modal and owned by this control. It is closed and
                            ' disposed before the control refreshes and ends the intermediate
                            ' update.
                            errorDialog.ShowDialog(Me)
                            errorDialog.Close()
                            errorDialog.Dispose()
                            errorDialog = Nothing
                            Me.Refresh()
                            OnPropertyChanged(PropertyEnum.EndUpdate_Intermediate, Nothing)
                            Return
                        End If
                    Case 1
                        ' One axis: the result is empty when that axis has no positions, for
                        ' example an axis with 0 positions gives True.
                        oCheckForEmptyCellset = tableCellset.Axes(0).Positions.Count = 0
                    Case 2
                        ' Two axes: empty when either axis has no positions. For example, 5
                        ' columns and 0 rows give True. Or evaluates both counts, which is
                        ' harmless here because both axes exist.
                        oCheckForEmptyCellset = (tableCellset.Axes(0).Positions.Count = 0) Or (tableCellset.Axes(1).Positions.Count = 0)
                    ' More than two axes cannot be shown in the table. A warning with code 65535
                    ' is raised and the grid is not updated.
                    Case Is > 2
                        oErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.Warning, _
                                                                                ErrorSeverityEnum.Critical, _
                                                                                65535, _
                                                                                My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, _
                                                                                "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                                                                "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbNewLine & _
                                                                                "Function: ExecuteQuery()")
                        OnPropertyChanged(PropertyEnum.Exception, oErrorInfo)
                        Return
                End Select

                ' Only a non-empty result replaces the current one. The order matters: painting
                ' status is cleared, the old result is cleaned up, the new result is installed,
                ' and only then is the cellset handed to the grid.
                If Not oCheckForEmptyCellset Then
                    OnPropertyChanged(PropertyEnum.Clear_GridPainting_Status, Nothing)
                    QueryTableResult.CleanupALL()
                    QueryTableResult = oQueryTableResult

                    ' Setting CellSet hands the new cellset to the grid, together with the
                    ' measures saved when exceptions were defined.
                    CellSet(True, oExistingQueryMeasures) = tableCellset

                Else
                    ' An empty result keeps the previous QueryTableResult and raises a warning
                    ' with code 65535 instead of touching it.
                    oErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.Warning, ErrorSeverityEnum.Critical, 65535, My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" & vbNewLine & "Function: ExecuteQuery()")
                    OnPropertyChanged(PropertyEnum.Exception, oErrorInfo)

                    ' A history entry for the empty result is added only when a history collection
                    ' exists.
                    If mvarQueryHistories IsNot Nothing Then
                        Dim queryHistory As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory

                        ' When this run came from a drill, the entry takes the drill type and
                        ' names from mvarQueryInternalBase. Otherwise it is recorded as
                        ' InternalDrillNone under fixed empty-cellset names.
                        If mvarQueryInternalBase IsNot Nothing Then
                            queryHistory = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, mvarQueryInternalBase.InternalDrillType)
                            ' Display and parse times come from the result still installed,
                            ' because the new one was never swapped in. Prepare times are 0 since
                            ' no grid was built.
                            queryHistory.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                            queryHistory.QueryExecutionTime = mvarQueryExecutionTime
                            queryHistory.QueryParseTime = QueryTableResult.QueryParseTime
                            queryHistory.QueryPrepareDataTime = 0
                            queryHistory.QueryPrepareGridTime = 0

                            queryHistory.ShortName = mvarQueryInternalBase.ShortName
                            queryHistory.ItemUniqueName = mvarQueryInternalBase.ItemUniqueName
                            queryHistory.FriendlyName = mvarQueryInternalBase.FriendlyName

                        Else
                            queryHistory = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory( _
                                                                                                mvarQueryHistories.Parent, _
                                                                                                GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillNone
                                                                                                )
                            ' Same timings as the drill branch: the old result's display and parse
                            ' times and zero prepare times.
                            queryHistory.QueryDisplayTime = QueryTableResult.QueryDisplayTime
                            queryHistory.QueryExecutionTime = mvarQueryExecutionTime
                            queryHistory.QueryParseTime = QueryTableResult.QueryParseTime
                            queryHistory.QueryPrepareDataTime = 0
                            queryHistory.QueryPrepareGridTime = 0

                            queryHistory.ShortName = "Empty CellSet"
                            queryHistory.ItemUniqueName = "Empty CellSet"
                            queryHistory.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_EMPTY_CELLSET
                        End If

                        ' Listeners receive the finished entry; this method does not store it.
                        OnPropertyChanged(PropertyEnum.AddToQueryHistory, queryHistory)

                    End If
                End If

            Catch ex As Exception
                ' Only an exception of exactly ArgumentOutOfRangeException, not a subclass, whose
                ' ParamName is "index" in any case is passed on raw. Every other exception is
                ' wrapped in a critical ApplicationError.
                If ex.GetType Is GetType(System.ArgumentOutOfRangeException) Then
                    If (CType(ex, System.ArgumentOutOfRangeException)).ParamName.ToUpper.Equals("INDEX") Then
                        OnPropertyChanged(PropertyEnum.Exception, ex)
                        Return
                    End If
                End If
                ' Wraps the exception so listeners receive the same error type as the other
                ' failure paths.
                oErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(ErrorTypeEnum.Error, ErrorSeverityEnum.Critical, ex, "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
                OnPropertyChanged(PropertyEnum.Exception, oErrorInfo)

            End Try

        End Sub

#Region "QueryInternalDrill"

        ''' <summary>
        ''' Entry point for drill commands raised through IQueryInternalDrill. Each drill type is
        ''' routed to the matching handler with sender and e unchanged. Types marked as not used
        ''' fall through and do nothing, so no query runs for them.
        ''' </summary>
        Public Overloads Sub ExecuteInternalQuery(ByVal MyInternalDrillType As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum, ByVal sender As Object, ByVal e As System.EventArgs) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryInternalDrill.ExecuteInternalQuery
            Select Case MyInternalDrillType
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownCell
                    ' Cell-level drill down; DrillUpOnCell further down is its counterpart.
                    DrillDownOnCell(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownLevel
                    DrillDownLevelMenuClicked(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownLevelDefaultMeasure
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownLevelSpecificMeasures
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownLevelMoreOptions
                    ' The MoreOptions variants of level, member and set go to their own handlers,
                    ' separate from the plain menu-click handlers.
                    DrillDownLevelMoreOptions(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownMember
                    DrillDownMemberMenuClicked(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownMemberDefaultMeasure
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownMemberSpecificMeasures
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownMemberMoreOptions
                    DrillDownMemberMoreOptions(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownSet
                    DrillDownSetMenuClicked(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillDownSetMoreOptions
                    DrillDownSetMoreOptions(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpCell
                    DrillUpOnCell(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpLevel
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpLevelDefaultMeasure
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpLevelSpecificMeasures
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpLevelMoreOptions
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpMember
                    DrillUpMemberMenuClicked(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpMemberDefaultMeasure
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpMemberSpecificMeasures
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpMemberMoreOptions
                    DrillUpMemberMoreOptions(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpSet
                    DrillUpSetMenuClicked(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillUpSetMoreOptions
                    DrillUpSetMoreOptions(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillNone
                    'not used in CubePlayerTableSource
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillFilterMember

                    ' Filter and isolate commands, each in a plain, fast and remove form, plus
                    ' pushing a dimension to the filter, all map one-to-one onto menu handlers.
                    OnFilterMember(sender, e)
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillFilterFastMember

                    OnFilterFastMember(sender, e)

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillFilterRemoveMember

                    OnMenuRemoveMembers(sender, e)

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillIsolateMember

                    OnIsolateMember(sender, e)

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillIsolateFastMember

                    OnIsolateFastMember(sender, e)

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillIsolateRemoveMember

                    OnMenuIsolateMembers(sender, e)

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.InternalDrillFilterPushDimension

                    OnMenuPushDimensionToFilter(sender, e)

            End Select
        End Sub

#End Region

#Region "TableDisplayProperties"

#Region "TableDisplayMode"

        ''' <summary>
        ''' Switches the table to simple display only when it is not already simple, so repeated
        ''' clicks cost nothing. The field and the display-mode interface are updated together,
        ''' counters are reset, and the cellset is redrawn. The grid is then sized and shown again.
        ''' The cursor returns to Default on both paths.
        ''' </summary>
        Public Overridable Sub OnMenuTableDisplaySimple(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Cursor = Cursors.WaitCursor

            If mvarDisplayMode <> GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Simple Then
                mvarDisplayMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Simple
                mvarIQueryDisplayMode.QueryDisplayMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Simple
                QueryTableResult.ChangeDisplayTypeResetCounters()
                DisplayCellsetSimple(False, False)
                Me.Cursor = Cursors.WaitCursor
                ' With the mini graph active, its per-measure configurations are rebuilt.
                ' Otherwise rows and columns are auto-sized.
                If MiniGraph.Active Then
                    IfMiniActive()
                Else
                    QueryTableResult.AutoSizeRandC(GridQueryControl)
                End If
                Me.Cursor = Cursors.WaitCursor
                ' After the redraw the fixed column width is turned off, then drawing is
                ' re-enabled and the grid made visible.
                SetTableExtendedTableProperties_SetFixColumnWidth(False)
                GridQueryControl.Redraw = True
                GridQueryControl.Visible = True
            End If

            Me.Cursor = Cursors.Default
        End Sub
        ''' <summary>
        ''' Collects the Display configuration of each measure that has one and passes the list to
        ''' SetMiniGraph with False. Measures whose Display is Nothing are skipped, so the list may
        ''' be empty.
        ''' </summary>
        Private Sub IfMiniActive()
            If MiniGraph.Active Then
                Dim oConfs As New System.Collections.Generic.List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
                Dim oQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                For Each oQueryMeasure In QueryTableResult.QueryMeasures
                    If oQueryMeasure.Display IsNot Nothing Then
                        oConfs.Add(oQueryMeasure.Display)
                    End If
                Next
                SetMiniGraph(oConfs, False)
            End If
        End Sub
        ''' <summary>
        ''' Partial display follows the same steps as OnMenuTableDisplaySimple, with
        ''' DisplayMode_Partial and DisplayCellsetPartial in place of the simple ones.
        ''' </summary>
        Public Overridable Sub OnMenuTableDisplayPartial(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Cursor = Cursors.WaitCursor

            If mvarDisplayMode <> GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Partial Then
                mvarDisplayMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Partial
                mvarIQueryDisplayMode.QueryDisplayMode = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.DisplayMode_Partial
                QueryTableResult.ChangeDisplayTypeResetCounters()
                DisplayCellsetPartial(False, False)
                Me.Cursor = Cursors.WaitCursor
                ' Mini graph configurations or auto-sizing are chosen just as in the simple-mode
                ' switch.
                If MiniGraph.Active Then
                    IfMiniActive()
                Else
                    QueryTableResult.AutoSizeRandC(GridQueryControl)
                End If
                Me.Cursor = Cursors.WaitCursor
                SetTableExtendedTableProperties_SetFixColumnWidth(False)
                GridQueryControl.Redraw = True
                GridQueryControl.Visible = True
            End If

            Me.Cursor = Cursors.Default

        End Sub

#End Region
#End Region

    End Class

End Namespace
