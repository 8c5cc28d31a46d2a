' Routes each kind of query source (designer, parameter, editor, history, dashboard panel and
' pasted MDX) into one path that fills the result grid. Each public overload first stores the
' source as the holder of the query histories, statistics, table style and display mode. It then
' calls ParseTableStyle before ParseQuery, copies the header lengths onto the parsed
' QueryTableResult, and passes control to a further ExecuteQuery overload. When parsing yields no
' QueryTableResult, the grid is cleared and a statistics error is raised instead. The protected
' ExecuteQuery runs the MDX, sorts the result by its axis count and reports every outcome to
' listeners through OnPropertyChanged.
Imports System.Drawing.Color
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.AdomdInterop.Common.Tools
Imports GarroTix.Controls.MSOlap80.AdomdInterop.Solutions

#Region " COMPLETE CLASS "
Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource

#Region " DECLARATIONS"

#Region " VARIABLES "

#End Region

#End Region

#Region " OVERINDEXED PUBLIC METHODS "

#Region " EXECUTE QUERY "

        ''' <summary>
        ''' Runs QueryTableResult.SourceMdx against mvarCurrentCube and decides what reaches the
        ''' grid. Listeners first get QueryStatisticsNewResults and the grid is cleared, so a run
        ''' that fails leaves an empty grid rather than stale rows. Only a cell set with one or two
        ''' axes that all have positions is handed to the CellSet property. A scalar result, an
        ''' empty result or an extra axis ends in a dialog or a QueryStatisticsError. Any exception
        ''' is caught and reported the same way, so nothing escapes to the caller.
        ''' </summary>
        Protected Overrides Sub ExecuteQuery(ByRef MyQueryMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures)
            Dim xCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
            Dim xMessage As String
            Dim xIsCellSetEmpty As Boolean
            Dim xErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase

            Dim dlg As Dialogs.MSOlap80.InteropAdomd.DialogResultEmptyCellset
            Dim xMHT As String = ""

            Try

                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNewResults)

                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)

                ' Reset before the call so that any error info seen afterwards can only have come
                ' from ExecuteCellSet for this run.
                xErrorInfo = Nothing
                xCellSet = mvarCurrentCube.ExecuteCellSet(Me.QueryTableResult.SourceMdx, xErrorInfo)

                ' A null cell set ends the run: mvarCellSet is dropped so later reads do not see
                ' the previous result, and an error is raised only if ExecuteCellSet supplied one;
                ' otherwise listeners have seen just QueryStatisticsNewResults.
                If xCellSet Is Nothing Then

                    GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                    mvarCellSet = Nothing

                    'if we get an error when executing send it on
                    If xErrorInfo IsNot Nothing Then
                        OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError, xErrorInfo)
                    End If

                    Exit Sub

                End If


                ' The axis count picks the case: 0 is a single scalar cell, 1 is columns only, 2
                ' is columns and rows, and any higher count is rejected as a parsing error before
                ' the grid is touched.
                Select Case xCellSet.Axes.Count

                    Case 0

                        ' The flag stays True here even when the dialog is shown. Once the dialog
                        ' has been shown the method returns; otherwise control continues into the
                        ' empty-result branch below, and a scalar value never reaches the grid.
                        xIsCellSetEmpty = True
                        xMessage = ""
                        ' With zero axes, cell 0 holds the only value; if it or its FormattedValue
                        ' is missing, xMessage stays empty, the dialog is skipped and the run
                        ' falls through to the empty-result error.
                        If xCellSet(0) IsNot Nothing Then
                            If xCellSet(0).FormattedValue IsNot Nothing Then
                                xMessage = xCellSet(0).FormattedValue
                            End If
                        End If

                        ' For example, a query returning the single formatted value "1,234" shows
                        ' that text in the dialog; the grid is then cleared,
                        ' QueryStatisticsNoResults is raised and the method returns without
                        ' raising an error.
                        If xMessage <> "" Then
                            dlg = New Dialogs.MSOlap80.InteropAdomd.DialogResultEmptyCellset
                            dlg.txtResult.Text = xMessage
                            dlg.ImageList16 = ImageList16
                            dlg.ImageList16Olap = ImageList16Olap

                            dlg.SetButtonIcons()

                            ' ShowDialog with Me as owner blocks until the user closes it; the
                            ' form is then closed, disposed and released before the grid is
                            ' touched.
                            dlg.ShowDialog(Me)
                            dlg.Close()
                            dlg.Dispose()
                            dlg = Nothing

                            ' Redraws the control once the modal dialog has gone, before the grid
                            ' is cleared and listeners are told there are no results.
                            Me.Refresh()
                            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)
                            Exit Sub

                        End If

                    Case 1
                        ' With one axis the result counts as empty only when axis 0 has no
                        ' positions.
                        xIsCellSetEmpty = xCellSet.Axes(0).Positions.Count = 0

                    Case 2
                        ' Either axis being empty makes the whole result empty; for example, 5
                        ' column positions and 0 row positions gives True. Or evaluates both
                        ' counts, which is harmless here because both axes exist when the count is
                        ' 2.
                        xIsCellSetEmpty = ((xCellSet.Axes(0).Positions.Count = 0) Or ((xCellSet.Axes(1).Positions.Count = 0)))

                    Case Else

                        ' A cell set with three or more axes is reported as a faulted parsing
                        ' error using the localized too-many-axes message, and the method returns
                        ' without clearing the grid again.
                        xErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Parsing, _
                                                                    GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Faulted, _
                                                                    65535, _
                                                                    My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS, _
                                                                    "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                                                    "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" + vbCrLf + _
                                                                    "Function: ExecuteQuery()")

                        OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError, xErrorInfo)
                        Exit Sub

                End Select

                'we only want to show the grid if we have atleast one artifact on them, otherwise we 
                'just want to show an empty grid
                If xIsCellSetEmpty = False Then

                    ' Only a non-empty one- or two-axis result reaches this setter, which receives
                    ' the cell set together with the measures passed in by the caller.
                    Me.CellSet(False, MyQueryMeasures, -1.0) = xCellSet

                Else
                    ' Covers an axis with no positions and a scalar result without a formatted
                    ' value; both become a faulted parsing error with the localized empty-cellset
                    ' message, after the grid is cleared.
                    xErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Parsing, _
                                                                GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Faulted, _
                                                                65535, _
                                                                My.Resources.CubePlayerLocalization.MESSAGE_EMPTY_CELLSET, _
                                                                "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource", _
                                                                "Class:  GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource" + vbCrLf + _
                                                                "Function: ExecuteQuery()")
                    GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                    OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError, xErrorInfo)
                    Exit Sub
                End If

            Catch ex As Exception

                ' Any exception, including one thrown by ExecuteCellSet, the dialog or the CellSet
                ' setter, is wrapped as a faulted Core error and forwarded; the grid is not
                ' cleared here.
                xErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Core, _
                                                                  GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Faulted, _
                                                                  ex, _
                                                                  "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableSource")
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError, xErrorInfo)
            End Try


        End Sub

        ' Used by Query DESIGNER
        ' -------------------------------------------------------------------------------------------------------
        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
            ' Marks the run as a designer query; the flag is set here and not reset by this
            ' method.
            mvarIsDesignerQuery = True

            ' Raised before parsing so that listeners drop the previous result statistics before
            ' the new source is set up.
            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            ' The designer item fills all four roles at once: histories holder, statistics target,
            ' table style and display mode.
            mvarQueryHistories = MyMdxItem.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem

            ' The style also sets the display mode the table is filled in.
            ParseTableStyle()
            ' ParseQuery is expected to produce QueryTableResult; if it stays Nothing, the grid is
            ' cleared and an error is raised without error info.
            ParseQuery(MyMdxItem)

            If Me.QueryTableResult IsNot Nothing Then
                ' The header lengths held in the class fields are pushed onto the freshly parsed
                ' result before it is executed, so each run uses the style parsed just above.
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        ' Used by QUERY DESIGNER standard Panel Grid Textbox
        ' -------------------------------------------------------------------------------------------------------
        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter)

            ' Everything here is taken from the parameter's Parent, its table style (and display
            ' mode) too; the designer flag is not set.
            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            ' Parent must not be Nothing here, or the first access throws; this method has no
            ' handler for that.
            mvarQueryHistories = MyMdxItem.Parent.QueryHistories
            mvarIQueryStatistics = MyMdxItem.Parent
            mvarIQueryTableStyle = MyMdxItem.Parent
            mvarIQueryDisplayMode = MyMdxItem.Parent

            ParseTableStyle()
            ParseQuery(MyMdxItem)
            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If
        End Sub

        ''' <summary>
        ''' Same sequence as the designer overload without a command, but ParseQuery receives the
        ''' explicit MDX text instead of reading it from the item.
        ''' </summary>
        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, _
                                          ByVal MyMdxcommand As String)

            mvarIsDesignerQuery = True

            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            mvarQueryHistories = MyMdxItem.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem

            ParseTableStyle()
            ParseQuery(MyMdxItem, MyMdxcommand)
            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        ' Used by QUERY EDITOR when it uses Table as Target
        ' ---------------------------------------------------------
        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, _
                                          ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet)

            ' The editor has already produced a cell set, so parsing takes it along and execution
            ' goes to the cell-set overload instead of running MDX again.
            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            mvarQueryHistories = MyMdxItem.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem

            ParseTableStyle()
            ParseQuery(MyMdxItem, MyCellSet)
            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ' The typed Nothing selects the CPAsynQuery overload; a bare Nothing would fit the
                ' Parameters overload used further down as well.
                ExecuteQuery(MyCellSet, CType(Nothing, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery))
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        ' Used by QUERY EDITOR when it uses Table as Target
        ' ---------------------------------------------------------
        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, _
                                                 ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet, _
                                                 ByRef MyCPAsynQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPAsynQuery)

            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            mvarQueryHistories = MyMdxItem.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem

            ParseTableStyle()
            ParseQuery(MyMdxItem, MyCellSet)
            If QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ' The async query object is stored on the parsed result and also passed to
                ' execution, so both hold the same reference.
                Me.QueryTableResult.CPAsynQuery = MyCPAsynQuery
                ExecuteQuery(MyCellSet, MyCPAsynQuery)
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, _
                                                 ByRef MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet, _
                                                 ByRef MyServerParameters As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Parameters)


            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            mvarQueryHistories = MyMdxItem.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem


            ParseTableStyle()
            ' The server parameters go to both ParseQuery and execution, together with the
            ' editor's cell set.
            ParseQuery(MyMdxItem, MyCellSet, MyServerParameters)
            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery(MyCellSet, MyServerParameters)
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        ''' <summary>
        ''' Editor overload with neither a cell set nor a command; the query comes entirely from the
        ''' editor item.
        ''' </summary>
        Public Overrides Sub ExecuteQuery(ByRef qEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)

            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            mvarQueryHistories = qEditor.QueryHistories
            mvarIQueryStatistics = qEditor
            mvarIQueryTableStyle = qEditor
            mvarIQueryDisplayMode = qEditor

            ParseTableStyle()
            ParseQuery(qEditor)

            If QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        ' Used by QUERY HISTORIES case
        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)

            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            ' Only the histories come from the Parent; statistics, table style and display mode
            ' come from the history item itself.
            mvarQueryHistories = MyMdxItem.Parent.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem


            ParseTableStyle()
            ParseQuery(MyMdxItem)

            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        ''' <summary>
        ''' Editor variant with an explicit MDX command that ParseQuery uses, then ordinary
        ''' execution.
        ''' </summary>
        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, _
                                          ByVal MyMdxcommand As String)


            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            mvarQueryHistories = MyMdxItem.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem


            ParseTableStyle()
            ParseQuery(MyMdxItem, MyMdxcommand)
            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub

        Public Overrides Sub ExecuteQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)

            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)
            ' Sets the dashboard flag before the style is parsed; it is set here and not reset by
            ' this method.
            IsItDashboard = True
            mvarQueryHistories = MyMdxItem.QueryHistories
            mvarIQueryStatistics = MyMdxItem
            mvarIQueryTableStyle = MyMdxItem
            mvarIQueryDisplayMode = MyMdxItem

            ' No Palette Table but Row/Col Header as per Dashboard (DES v0.10)
            ParseTableStyle()
            ParseQuery(MyMdxItem)
            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub
        ''' <summary>
        ''' Dashboard variant that takes an explicit MDX command; it sets the same flag and follows
        ''' the same order as the panel-only overload.
        ''' </summary>
        Public Overrides Sub ExecuteQuery(ByRef qdp As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel, _
                                          ByVal MyMdxcommand As String)


            OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsNoResults)

            IsItDashboard = True

            mvarQueryHistories = qdp.QueryHistories
            mvarIQueryStatistics = qdp
            mvarIQueryTableStyle = qdp
            mvarIQueryDisplayMode = qdp

            ' No Palette Table but Row/Col Header as per Dashboard (DES v0.10)
            ParseTableStyle()

            ParseQuery(qdp, MyMdxcommand)
            If Me.QueryTableResult IsNot Nothing Then
                Me.QueryTableResult.TableRowHeaderLength = mvarQueryTableRowHeaderLength
                Me.QueryTableResult.TableColumnHeaderLength = mvarQueryTableColumnHeaderLength
                ExecuteQuery()
            Else
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridHelperClass.ClearGrid(GridQueryResults)
                OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.QueryStatisticsError)
            End If

        End Sub


        ' Used by Wat If!!! 
        Friend Sub ExecuteQueryForExternalSource(ByVal MyMdx As String, _
                                                 Optional ByVal MyQueryClipBoardMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryClipBoardMember = Nothing)

            ' Builds mvarQueryInternalBase to describe the pasted query before running it. A
            ' clipboard member with a known histories parent gives a ClipBoard_DataMember entry.
            ' Known histories without a member give an Undefined entry named Paste. Without
            ' histories or a parent, the current value is left as it is.
            If Not MyQueryClipBoardMember Is Nothing AndAlso Not mvarQueryHistories Is Nothing AndAlso Not mvarQueryHistories.Parent Is Nothing Then
                mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.ClipBoard_DataMember)
                If Not MyQueryClipBoardMember Is Nothing Then
                    mvarQueryInternalBase.ShortName = MyQueryClipBoardMember.Caption
                    mvarQueryInternalBase.ItemUniqueName = MyQueryClipBoardMember.UniqueName
                    ' For a member whose caption is Sales, FriendlyName becomes the localized
                    ' paste-special text followed by "(Sales)".
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.ELEMENT_PASTE_SPECIAL & "(" & mvarQueryInternalBase.ShortName & ")"
                End If

            ElseIf Not mvarQueryHistories Is Nothing AndAlso Not mvarQueryHistories.Parent Is Nothing Then

                If Not mvarQueryInternalBase Is Nothing Then
                    mvarQueryInternalBase = Nothing
                    ' The parent comes from the last history entry when there is one; for example,
                    ' with 3 entries it is Item(2).Parent, otherwise it is the histories' own
                    ' Parent.
                    If mvarQueryHistories.Count = 0 Then
                        mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Undefined)
                    Else
                        mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Item(mvarQueryHistories.Count - 1).Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Undefined)
                    End If
                    mvarQueryInternalBase.ItemName = "Paste"
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0033_PASTE_DB
                    mvarQueryInternalBase.ItemUniqueName = "[Paste]"
                Else
                    ' Builds the same Paste entry as the branch above, with no earlier internal
                    ' entry to drop first.
                    If mvarQueryHistories.Count = 0 Then
                        mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Undefined)
                    Else
                        mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Item(mvarQueryHistories.Count - 1).Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.Undefined)
                    End If
                    mvarQueryInternalBase.ItemName = "Paste"
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0033_PASTE_DB
                    mvarQueryInternalBase.ItemUniqueName = "[Paste]"
                End If
            End If

            ' The MDX runs even when no new history entry was built, using whatever
            ' mvarQueryInternalBase holds at this point.
            ExecuteInternalQuery(MyMdx, False)

        End Sub


#End Region

#End Region

#Region " INTERFACE (Parse/Execute) "

#End Region

    End Class

End Namespace
#End Region
