' Lets the user define threshold exceptions for the grid's measures, and builds a fresh query
' result from a designer item, a history entry or a dashboard panel. ExecuteExceptions shows the
' exceptions dialog over the current result's measures. After the user confirms, it clears
' exception formatting that no longer applies and records each remaining exception in a new
' internal history entry. The min and max cell styles are stored there as strings, and then the
' cell set is redrawn. Each ParseQuery overload first sets mvarQueryTableResult to Nothing, so any
' early exit leaves no result. When the MDX text and cube are present, it builds a new
' QueryTableResult plus a default measure with its format string in the shared fields
' mvarCurrentCube, mvarQueryTableResult and mvarDefaultQueryMeasure.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Utility

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTix.Connectors.MSOlap80.AdomdCubePlayer
Imports GarroTix.Connectors.MSOlap80.AdomdDimensionSource

Imports GarroTix.Dialogs.Olap80
Imports GarroTix.Dialogs.MSOlap80
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Imports C1.C1Preview
Imports GarroTix.MiniGraph

Namespace Controls.MSOlap80.InteropAdomd


Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

    Implements QueryContext.IQueryGridSyle

#Region " Code "

    ''' <summary>
    ''' Does nothing unless a result with at least one measure exists. Every later step sits inside
    ''' the outer Try, so any failure resets the cursor and shows a message box instead of
    ''' propagating.
    ''' </summary>
    Public Overridable Sub ExecuteExceptions()
        Try
            If mvarQueryTableResult Is Nothing Then Exit Sub
            If mvarQueryTableResult.QueryMeasures Is Nothing Then Exit Sub
            If mvarQueryTableResult.QueryMeasures.Count <= 0 Then Exit Sub

            ' The wait cursor covers only building the dialog. It is reset before ShowDialog so
            ' the cursor is normal while the user works in the modal dialog.
            Me.Cursor = Cursors.WaitCursor

            ' The dialog gets the result's QueryMeasures collection and the data cell style. The
            ' code below reads the IsExceptionDefined flags of that same collection after the
            ' dialog closes.
            Dim frmDefineExceptions As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefineExceptions = _
            New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogDefineExceptions(mvarQueryTableResult.QueryMeasures, mvarQueryTableDataStyle)

            frmDefineExceptions.ImageList16 = Me.ImageList16
            frmDefineExceptions.ImageList16Olap = Me.ImageList16Olap
            frmDefineExceptions.SetButtonIcons()
            Me.Cursor = Cursors.Default
            ' The dialog is owned by the top-level form when the control is hosted in one,
            ' otherwise by the direct parent.
            If Not Me.TopLevelControl Is Nothing Then
                frmDefineExceptions.ShowDialog(Me.TopLevelControl)
            Else : frmDefineExceptions.ShowDialog(Me.Parent)

            End If
            ' The OK state is copied out before Close and Dispose, because the form is not touched
            ' after it is released.
            Dim isOk As Boolean = False
            If frmDefineExceptions.DialogOk = True Then
                isOk = True
            End If
            frmDefineExceptions.Close()
            frmDefineExceptions.Dispose()
            frmDefineExceptions = Nothing

            If isOk = False Then Exit Sub
            ' Listeners are notified with PropertyEnum.All before the grid is rebuilt. A cancelled
            ' dialog returns above and raises no notification.
            Me.OnPropertyChanged(PropertyEnum.All, Nothing)
            Me.Cursor = Cursors.WaitCursor


            ' AddRemove stays at the "changed" text unless the result no longer has any exception,
            ' in which case it becomes the "removed" text. It feeds the history entry's names
            ' further down.
            Dim AddRemove As String = My.Resources.CubePlayerLocalization.Z0007_CHANGED

            ' "= Not True" is the same test as "= False". This branch runs when no exception
            ' remains on the result. Clearing happens only if the style object still reports
            ' exceptions: per-measure special cases first, then the style's exceptions, then the
            ' grid's. An error here is reported and processing continues.
            If mvarQueryTableResult.IsExceptionDefined = Not True Then

                If Not mvarIQueryTableStyle Is Nothing Then
                    If mvarIQueryTableStyle.IsExceptionDefined Then

                        Try
                            Dim queryms As QueryContext.QueryMeasure
                            For Each queryms In Me.QueryTableResult.QueryMeasures

                                Me.RemoveExceptionSpecialCase(queryms)

                            Next

                            mvarIQueryTableStyle.RemoveExceptions(True)

                            Me.RemoveExceptions()
                        Catch ex As Exception
                            MessageBox.Show("Add Exceptions:No Exceptions Added:Remove Exceptions: Clear All." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString), "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        End Try
                    End If
                End If

                AddRemove = My.Resources.CubePlayerLocalization.Z0007_REMOVED
            Else

                ' Some exceptions remain, so only the measures whose own flag was cleared lose
                ' their special-case formatting. Measures that still define an exception are left
                ' as they are.
                Try
                    Dim queryms As QueryContext.QueryMeasure
                    For Each queryms In Me.QueryTableResult.QueryMeasures

                        If queryms.IsExceptionDefined = Not True Then
                            Me.RemoveExceptionSpecialCase(queryms)
                        End If

                    Next

                Catch ex As Exception
                    MessageBox.Show("Add Exceptions:Exceptions Added:Remove Exceptions: Clear All." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString), "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                End Try
            End If

            mvarQueryInternalBase = New Solutions.QueryHistory(Me.mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.NewQueryResultOrExceptions)
            mvarIntenalQueryMeasures = QueryTableResult.QueryMeasures.Clone
            ' The internal result is built from the original MDX with True as the third argument,
            ' whereas ParseQuery passes False. It is flagged as an internal execution and inherits
            ' the exception flag, the measures, the last measure name, the header lengths and the
            ' default measure of the visible result.
            mvarIntenalQueryTableResult = New QueryContext.QueryTableResult(Me.mvarCurrentCube, QueryTableResult.OrginalMdx, True)
            mvarIntenalQueryTableResult.IsInternalExecution = True

            Me.mvarIntenalQueryMeasures = Me.QueryTableResult.QueryMeasures.Clone

            mvarIntenalQueryTableResult.IsExceptionDefined = Me.QueryTableResult.IsExceptionDefined

            If Me.QueryTableResult.QueryMeasures.Count > 0 Then
                Dim queryms As QueryContext.QueryMeasure
                For Each queryms In Me.QueryTableResult.QueryMeasures
                    Me.mvarIntenalQueryTableResult.QueryMeasures.Add(queryms)
                Next

            End If

            If Me.QueryTableResult.DoIHaveRowColors = True Then


            End If
            If Me.mvarQueryTableResult.IsExceptionDefined = True Then

            End If

            mvarIntenalQueryTableResult.LastMeasureName = Me.QueryTableResult.LastMeasureName
            mvarIntenalQueryTableResult.TableRowHeaderLength = Me.QueryTableResult.TableRowHeaderLength
            mvarIntenalQueryTableResult.TableColumnHeaderLength = Me.QueryTableResult.TableColumnHeaderLength

            ' The default measure is copied only when one is set, so a null default never
            ' overwrites the internal result's own value.
            If Not QueryTableResult.DefaultQueryMeasure Is Nothing Then
                mvarIntenalQueryTableResult.DefaultQueryMeasure = QueryTableResult.DefaultQueryMeasure
            End If


            ' This history entry is tagged NewQueryResultOrExceptions. Its names are built from
            ' AddRemove. For example, the friendly name follows the pattern "<exceptions text>(
            ' <AddRemove text> )" because the format places argument 1 before argument 0.
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(Me.mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.NewQueryResultOrExceptions)

            mvarQueryInternalBase.ShortName = String.Format(My.Resources.CubePlayerLocalization.Z0007_EXCEPTIONS, AddRemove)
            mvarQueryInternalBase.ItemUniqueName = String.Format("Exception(s) ", AddRemove)
            mvarQueryInternalBase.FriendlyName = String.Format("{1}( {0} )", AddRemove, My.Resources.CubePlayerLocalization.Z0007_EXCEPTIONS)
            ' The exception list is emptied so the entry holds only the exceptions defined after
            ' this dialog.
            mvarQueryInternalBase.QueryExceptions.Clear()

            Dim i As Integer
            ' For each measure with an exception, two temporary grid styles are derived from the
            ' data style and given the measure's minimum and maximum colours. They are then
            ' serialized with BuildString into a QueryException that also carries the min and max
            ' values and the empty-cell setting.
            For i = 0 To Me.mvarQueryTableResult.QueryMeasures.Count - 1


                If mvarQueryTableResult.QueryMeasures.Item(i).IsExceptionDefined Then

                    ' An existing temporary style is removed before Add. This keeps the name free,
                    ' and each measure's style starts from the data style rather than from the
                    ' previous measure's colours.
                    If Me.GridQueryResults.Styles.Contains("TMP_EXCEPTION_MIN") = True Then
                        Me.GridQueryResults.Styles.Remove("TMP_EXCEPTION_MIN")
                    End If

                    Dim exceptionMinStyle As C1.Win.C1FlexGrid.CellStyle = Me.GridQueryResults.Styles.Add("TMP_EXCEPTION_MIN", Me.mvarQueryTableDataStyle)
                    exceptionMinStyle.BackColor = Me.mvarQueryTableResult.QueryMeasures(i).MinimumBackColor

                    exceptionMinStyle.ForeColor = Me.mvarQueryTableResult.QueryMeasures(i).MinimumForeColor
                    If Me.GridQueryResults.Styles.Contains("TMP_EXCEPTION_MAX") = True Then
                        Me.GridQueryResults.Styles.Remove("TMP_EXCEPTION_MAX")
                    End If
                    Dim exceptionMaxStyle As C1.Win.C1FlexGrid.CellStyle = Me.GridQueryResults.Styles.Add("TMP_EXCEPTION_MAX", Me.mvarQueryTableDataStyle)
                    exceptionMaxStyle.BackColor = Me.mvarQueryTableResult.QueryMeasures(i).MaximumBackColor

                    exceptionMaxStyle.ForeColor = Me.mvarQueryTableResult.QueryMeasures(i).MaximumForeColor

                    Dim exceptionStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryException = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryException
                    exceptionStyle.ItemName = Me.mvarQueryTableResult.QueryMeasures(i).MeasureCaption
                    exceptionStyle.ItemUniqueName = Me.mvarQueryTableResult.QueryMeasures(i).MeasureName

                    exceptionStyle.ExcludeEmptyCells = mvarQueryTableResult.QueryMeasures(i).ExcludeEmptyCells
                    exceptionStyle.MinValue = Me.mvarQueryTableResult.QueryMeasures(i).MinimumValue
                    ' BuildString turns the style into a string, so the history entry keeps the
                    ' colours as text rather than as a CellStyle object belonging to the grid.
                    exceptionStyle.MinStyle = exceptionMinStyle.BuildString()

                    exceptionStyle.MaxValue = mvarQueryTableResult.QueryMeasures(i).MaximumValue
                    exceptionStyle.MaxStyle = exceptionMaxStyle.BuildString()

                    Me.mvarQueryInternalBase.QueryExceptions.Add(exceptionStyle)

                End If

            Next
            ' The temporary styles are removed once the loop ends so they do not stay in the
            ' grid's style collection. The checks also cover the case where no measure had an
            ' exception and nothing was added.
            If Me.GridQueryResults.Styles.Contains("TMP_EXCEPTION_MIN") = True Then
                Me.GridQueryResults.Styles.Remove("TMP_EXCEPTION_MIN")
            End If
            If Me.GridQueryResults.Styles.Contains("TMP_EXCEPTION_MAX") = True Then
                Me.GridQueryResults.Styles.Remove("TMP_EXCEPTION_MAX")
            End If


            DisplayCellSet(True)

            ' Exceptions are re-applied to the measures through AddExceptionsAki only when the
            ' MiniGraph is inactive and the result still defines exceptions.
            If MiniGraph.Active = False Then


                If Me.mvarQueryTableResult.IsExceptionDefined Then
                    Me.AddExceptionsAki(Me.QueryTableResult.QueryMeasures)
                End If

            End If


            Me.Cursor = Cursors.Default

        Catch ex As Exception
            ' The cursor is reset here as well, because the failure may have happened while the
            ' wait cursor was showing.
            Me.Cursor = Cursors.Default
            MessageBox.Show("Execute Exceptions" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString), "CubePlayer", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Exits, leaving the result Nothing, when the item, its MDX text or its cube is missing. MDX
    ''' made only of whitespace counts as missing because of the Trim check.
    ''' </summary>
    Protected Overrides Sub ParseQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)

        mvarQueryTableResult = Nothing


        Dim sMdx As String = ""
        If MyMdxItem Is Nothing Then Exit Sub
        If MyMdxItem.MdxCommand Is Nothing Then Exit Sub
        If MyMdxItem.MdxCommand.Trim.Length <= 0 Then Exit Sub
        If MyMdxItem.Cube Is Nothing Then Exit Sub

        sMdx = MyMdxItem.MdxCommand
        mvarCurrentCube = MyMdxItem.Cube

        mvarQueryTableResult = New QueryContext.QueryTableResult(Me.mvarCurrentCube, sMdx, False)

        If Not MyMdxItem.DefaultMeasure Is Nothing Then
            mvarDefaultQueryMeasure = New QueryContext.QueryMeasure


            mvarDefaultQueryMeasure.MeasureName = MyMdxItem.DefaultMeasure.UniqueName
            mvarDefaultQueryMeasure.MeasureCaption = MyMdxItem.DefaultMeasure.Name
            mvarQueryTableResult.DefaultQueryMeasure = mvarDefaultQueryMeasure
            ' The four server types listed take the format string from
            ' MeasureFormatFromUniqueName_CellSetStart. All other servers take it from property
            ' index 20 of the object returned by MeasureAboutFromUniqueName_CellSetStart,
            ' converted with CStr.
            If MyMdxItem.Server.ServerType = Server.OlapServerType.OS_ANALYSIS_SERVICES_2000 OrElse MyMdxItem.Server.ServerType = Server.OlapServerType.OS_ORION_ANALYSIS_SERVICES_2000 OrElse MyMdxItem.Server.ServerType = Server.OlapServerType.OS_SAPPHIRE_ANALYSIS_SERVICES_2000 OrElse MyMdxItem.Server.ServerType = Server.OlapServerType.OS_CUBESPROXY_ANALYSIS_SERVICES_2000 Then
                mvarQueryTableResult.DefaultQueryMeasure.FormatString = MyMdxItem.Cube.MeasureFormatFromUniqueName_CellSetStart(MyMdxItem.DefaultMeasure.UniqueName, "")
            Else
                mvarQueryTableResult.DefaultQueryMeasure.FormatString = CStr(MyMdxItem.Cube.MeasureAboutFromUniqueName_CellSetStart(MyMdxItem.DefaultMeasure.UniqueName, "").Properties(20).Value)
            End If
        End If


        ' The pending designer layout is applied. Pivot wins over mixed, and if neither flag is
        ' set the table is plain. Each branch writes the same settings to the style object and to
        ' the result, then clears both designer flags so they apply to one parse only. If
        ' IQueryTableStyle is Nothing, none of this runs and the flags stay set. Exceptions in
        ' this block are swallowed.
        Try
            If Not IQueryTableStyle Is Nothing Then

                If isDesignerPivot = True Then
                    IQueryTableStyle.SetValue("PivotHrows", Me.PivotHrows)
                    IQueryTableStyle.SetValue("PivotHcolumns", Me.PivotHcolumns)
                    IQueryTableStyle.SetValue("IsPivotTable", True)

                    IQueryTableStyle.SetValue("IsMixedTable", False)
                    Me.QueryTableResult.PivotHrows = Me.PivotHrows
                    Me.QueryTableResult.PivotHcolumns = Me.PivotHcolumns
                    Me.QueryTableResult.IsPivotTable = True

                    Me.QueryTableResult.IsMixedTable = False

                    Me.isDesignerPivot = False
                    Me.isDesignerMixed = False
                ElseIf isDesignerMixed = True Then
                    IQueryTableStyle.SetValue("PivotHrows", Me.PivotHrows)
                    IQueryTableStyle.SetValue("PivotHcolumns", Me.PivotHcolumns)
                    IQueryTableStyle.SetValue("IsMixedTable", True)

                    IQueryTableStyle.SetValue("IsPivotTable", False)
                    Me.QueryTableResult.PivotHrows = Me.PivotHrows
                    Me.QueryTableResult.PivotHcolumns = Me.PivotHcolumns
                    Me.QueryTableResult.IsMixedTable = True

                    Me.QueryTableResult.IsPivotTable = False
                    Me.isDesignerPivot = False
                    Me.isDesignerMixed = False
                Else
                    IQueryTableStyle.SetValue("PivotHrows", Me.PivotHrows)
                    IQueryTableStyle.SetValue("PivotHcolumns", Me.PivotHcolumns)
                    IQueryTableStyle.SetValue("IsMixedTable", False)

                    IQueryTableStyle.SetValue("IsPivotTable", False)
                    Me.QueryTableResult.PivotHrows = Me.PivotHrows
                    Me.QueryTableResult.PivotHcolumns = Me.PivotHcolumns
                    Me.QueryTableResult.IsMixedTable = False

                    Me.QueryTableResult.IsPivotTable = False
                    Me.isDesignerPivot = False
                    Me.isDesignerMixed = False

                End If
            End If

        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' The cube and default measure come from the entry's Parent. A missing Parent exits early. A
    ''' Parent without a cube leaves the result Nothing and mvarCurrentCube unchanged. No layout
    ''' flags are applied in this overload.
    ''' </summary>
    Protected Overrides Sub ParseQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory)
        mvarQueryTableResult = Nothing

        Dim sMdx As String = ""
        If MyMdxItem Is Nothing Then Exit Sub
        If MyMdxItem.Parent Is Nothing Then Exit Sub
        If MyMdxItem.MdxCommand Is Nothing Then Exit Sub
        If MyMdxItem.MdxCommand.Trim.Length <= 0 Then Exit Sub

        If Not MyMdxItem.Parent.Cube Is Nothing Then
            sMdx = MyMdxItem.MdxCommand
            mvarCurrentCube = MyMdxItem.Parent.Cube
            mvarQueryTableResult = New QueryContext.QueryTableResult(Me.mvarCurrentCube, sMdx, False)

            If Not MyMdxItem.Parent.DefaultMeasure Is Nothing Then
                mvarDefaultQueryMeasure = New QueryContext.QueryMeasure


                mvarDefaultQueryMeasure.MeasureName = MyMdxItem.Parent.DefaultMeasure.UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = MyMdxItem.Parent.DefaultMeasure.Name
                mvarQueryTableResult.DefaultQueryMeasure = mvarDefaultQueryMeasure
                If MyMdxItem.Parent.Server.ServerType = Server.OlapServerType.OS_ANALYSIS_SERVICES_2000 OrElse MyMdxItem.Parent.Server.ServerType = Server.OlapServerType.OS_ORION_ANALYSIS_SERVICES_2000 OrElse MyMdxItem.Parent.Server.ServerType = Server.OlapServerType.OS_SAPPHIRE_ANALYSIS_SERVICES_2000 OrElse MyMdxItem.Parent.Server.ServerType = Server.OlapServerType.OS_CUBESPROXY_ANALYSIS_SERVICES_2000 Then
                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = MyMdxItem.Parent.Cube.MeasureFormatFromUniqueName_CellSetStart(MyMdxItem.Parent.DefaultMeasure.UniqueName, "")
                Else
                    mvarQueryTableResult.DefaultQueryMeasure.FormatString = CStr(MyMdxItem.Parent.Cube.MeasureAboutFromUniqueName_CellSetStart(MyMdxItem.Parent.DefaultMeasure.UniqueName, "").Properties(20).Value)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' DefaultMeasure is cast with CType to Server.Measure, which throws if it holds another type.
    ''' Nothing here catches that, so the exception reaches the caller.
    ''' </summary>
    Protected Overrides Sub ParseQuery(ByRef MyMdxItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)
        mvarQueryTableResult = Nothing


        Dim sMdx As String = ""
        If MyMdxItem Is Nothing Then Exit Sub
        If MyMdxItem.MdxCommand Is Nothing Then Exit Sub
        If MyMdxItem.MdxCommand.Trim.Length <= 0 Then Exit Sub
        If Not MyMdxItem.Cube Is Nothing Then
            sMdx = MyMdxItem.MdxCommand
            mvarCurrentCube = MyMdxItem.Cube

            mvarQueryTableResult = New QueryContext.QueryTableResult(Me.mvarCurrentCube, sMdx, False)

            If Not MyMdxItem.DefaultMeasure Is Nothing Then
                mvarDefaultQueryMeasure = New QueryContext.QueryMeasure


                mvarDefaultQueryMeasure.MeasureName = CType(MyMdxItem.DefaultMeasure, Server.Measure).UniqueName
                mvarDefaultQueryMeasure.MeasureCaption = CType(MyMdxItem.DefaultMeasure, Server.Measure).Name
                mvarQueryTableResult.DefaultQueryMeasure = mvarDefaultQueryMeasure
                ' Unlike the other overloads, the format string comes from the cube's
                ' DefaultMeasureFormat whatever the server type.
                mvarQueryTableResult.DefaultQueryMeasure.FormatString = MyMdxItem.Cube.DefaultMeasureFormat
            End If
        End If

    End Sub


#End Region

		End Class

End Namespace
