' Handles two context-menu actions of the cube player table: rebuilding the query with a
' user-chosen set of measures, and filling the popup menu with cube dimensions.
' OnAddRemoveMeasures shows the measures dialog and splits its result into measure names. It then
' picks either the live QueryTableResult or one rebuilt from the stored TableOperationsBaseMDX,
' and asks it to regenerate MDX for the clicked member's axis. It records a QueryHistory entry and
' runs the query through ExecuteInternalQuery. OnMenuAddDimension prepares level menus and moves
' them under the popup's dimension item before showing it.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource.QueryHistories
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        ''' <summary>
        ''' MyMember is the clicked item, either a QueryTableParserMember or an ADOMD Member. Its
        ''' type and axis decide which hierarchy and axis the new measure set is inserted on.
        ''' </summary>
        Private Sub OnAddRemoveMeasures(ByRef MyMember As Object)
            Dim AddRemoveMeasuresList() As String
            Dim DialogPopupAddRemoveMeasures As DialogPopupAddRemoveMeasures
            Dim MDXstatement As String = ""
            Dim CPWithMemberExpression As String = ""
            Dim MDXCommand As String = ""
            Dim QueryMDX As String
            Dim CPAddRemoveMeasures As CPStrings
            Dim TmpQueryTableResult As QueryTableResult


            ' The dialog is built from the current QueryTableResult and must get its image lists
            ' and initial state before ShowDialog. It is disposed right after its two result
            ' strings are read.
            DialogPopupAddRemoveMeasures = New DialogPopupAddRemoveMeasures(QueryTableResult)
            DialogPopupAddRemoveMeasures.ImageList16 = ImageList16
            DialogPopupAddRemoveMeasures.ImageList16Olap = ImageList16Olap
            DialogPopupAddRemoveMeasures.InitialiseControlState()
            DialogPopupAddRemoveMeasures.SetButtonIcons()
            DialogPopupAddRemoveMeasures.ShowDialog(Me)
            If DialogPopupAddRemoveMeasures.DialogOk = True Then
                MDXstatement = DialogPopupAddRemoveMeasures.MdxCommand
                CPWithMemberExpression = DialogPopupAddRemoveMeasures.WithMemberExpression
            End If
            DialogPopupAddRemoveMeasures.Close()
            DialogPopupAddRemoveMeasures.Dispose()
            DialogPopupAddRemoveMeasures = Nothing
            ' A cancelled dialog or an empty selection leaves MDXstatement empty, so nothing is
            ' rebuilt or executed.
            If MDXstatement = "" Then Exit Sub
            QueryMDX = MDXstatement

            CPAddRemoveMeasures = New CPStrings
            ' The dialog joins measure names with "|||||". For example,
            ' "[Measures].[A]|||||[Measures].[B]" yields the names [Measures].[A] and
            ' [Measures].[B]. Empty pieces are skipped and the rest are trimmed before being kept
            ' for the measure reconciliation further down.
            AddRemoveMeasuresList = Split(QueryMDX, "|||||")
            If AddRemoveMeasuresList.Length > 0 Then
                For Each memberName In AddRemoveMeasuresList
                    If Not String.IsNullOrEmpty(memberName) Then
                        CPAddRemoveMeasures.Add(memberName.Trim)
                    End If
                Next
            End If
            ' The same example becomes "[Measures].[A], [Measures].[B]", the comma-separated set
            ' passed to GetInsertDimensionMdx.
            MDXstatement = MDXstatement.Replace("|||||", ", ")

            ' When table operations exist and a base query was stored, the rebuild starts from
            ' that base MDX instead of the current one. Only measures whose captions contain
            ' neither SUMA_STRING nor AVG_STRING are carried into the temporary result.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso
               Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then

                MDXCommand = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                TmpQueryTableResult = New QueryTableResult(Me.QueryTableResult.SelectedCube, MDXCommand,
                                                           Me.QueryTableResult.CPRowQueryHierarchies,
                                                           Me.QueryTableResult.CPColumnQueryHierarchies, False)
                TmpQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                TmpQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                        If Not measure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not measure.MeasureCaption.Contains(AVG_STRING) Then
                            TmpQueryTableResult.QueryMeasures.Add(measure)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                ' Without table operations or a stored base query, the current result is used as
                ' it is.
                TmpQueryTableResult = QueryTableResult
            End If

            MDXCommand = ""
            ' The WITH clause of the chosen result is what gets passed into GetInsertDimensionMdx,
            ' so its calculated members stay in the regenerated query.
            CPWithMemberExpression = TmpQueryTableResult.WithClause
            Select Case True
                ' The type test is an exact match, so a subclass of either type falls through. If
                ' no case matches, MDXCommand is still empty at this point.
                Case MyMember.GetType Is GetType(QueryTableParserMember)
                    Dim Tparser As QueryTableParserMember = MyMember
                    Select Case Tparser.TableAxisIndex
                        Case TableAxisIndexEnum.ColumnAxis
                            Dim TmpCPStrings As New CPStrings
                            ' The existing column-axis sets are collected into TmpCPStrings so
                            ' GetInsertDimensionMdx can combine them with the selected measures on
                            ' that axis.
                            TmpQueryTableResult.ExtractColumnDimensions(TmpCPStrings, True)
                            MDXCommand = TmpQueryTableResult.GetInsertDimensionMdx(Tparser.Level.Heirarchy, TmpCPStrings, MDXstatement, _
                                                                                   CPWithMemberExpression, TableAxisIndexEnum.ColumnAxis, True, True)

                        Case TableAxisIndexEnum.RowAxis
                            Dim TmpCPStrings As New CPStrings
                            TmpQueryTableResult.ExtractRowDimensions(TmpCPStrings, True)
                            MDXCommand = TmpQueryTableResult.GetInsertDimensionMdx(Tparser.Level.Heirarchy, TmpCPStrings, MDXstatement,
                                                                                   CPWithMemberExpression, TableAxisIndexEnum.RowAxis, True, True)

                    End Select
                Case MyMember.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                    Dim Tparser As Microsoft.AnalysisServices.AdomdClient.Member = MyMember
                    ' ADOMD members carry no axis index of their own, so GetTableAxisIndex
                    ' supplies it. Their hierarchy is resolved through the current cube.
                    Select Case GetTableAxisIndex(Tparser)
                        Case TableAxisIndexEnum.ColumnAxis
                            Dim TmpCPStrings As New CPStrings
                            TmpQueryTableResult.ExtractColumnDimensions(TmpCPStrings, True)
                            MDXCommand = TmpQueryTableResult.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(Tparser), TmpCPStrings, MDXstatement,
                                                                                   CPWithMemberExpression, TableAxisIndexEnum.ColumnAxis, True, True)

                        Case TableAxisIndexEnum.RowAxis
                            Dim TmpCPStrings As New CPStrings
                            TmpQueryTableResult.ExtractRowDimensions(TmpCPStrings, True)
                            MDXCommand = TmpQueryTableResult.GetInsertDimensionMdx(mvarCurrentCube.GetParentHeirarchy(Tparser), TmpCPStrings, MDXstatement,
                                                                                   CPWithMemberExpression, TableAxisIndexEnum.RowAxis, True, True)
                    End Select


            End Select

            MDXCommand = OptimizeMdxCommand(MDXCommand)
            ' A non-empty cell properties clause is appended after two blank lines under a CELL
            ' PROPERTIES heading, so formatting requested by the previous query is carried over.
            If Not TmpQueryTableResult.CellPropertiesClause = "" Then
                MDXCommand = String.Concat(MDXCommand, (ControlChars.CrLf & ControlChars.CrLf), "CELL PROPERTIES" & ControlChars.CrLf, _
                    TmpQueryTableResult.CellPropertiesClause)
            End If

            ' Each add/remove is recorded as a history entry under the same parent with a fixed
            ' ItemUniqueName and localized display names.
            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillAddRemoveMeasures)
            mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z0008_ADD_REMOVE_MEASURE
            mvarQueryInternalBase.ItemUniqueName = "[Add Remove Measures]"
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0008_ADD_REMOVE_MEASURE
            If TestingMod_SumAndAverage = True Then
                If QueryTableResult.TableOperationsList.Count > 0 Then
                    ' The newly generated MDX becomes the new base query for table operations. It
                    ' is then read back and used to build a fresh temporary result.
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", MDXCommand)

                    QueryMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                    TmpQueryTableResult = New QueryTableResult(Me.QueryTableResult.SelectedCube, QueryMDX,
                                                               Me.QueryTableResult.CPRowQueryHierarchies,
                                                               Me.QueryTableResult.CPColumnQueryHierarchies, False)
                    TmpQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                    TmpQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                    Try
                        For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                            If Not measure.MeasureCaption.Contains(SUMA_STRING) AndAlso Not measure.MeasureCaption.Contains(AVG_STRING) Then
                                TmpQueryTableResult.QueryMeasures.Add(measure)
                            End If
                        Next
                        Dim FlagIsMeasureOK As Boolean = False

                        ' Measures not in the dialog selection are removed. The loop runs
                        ' backwards so each removal does not shift the indexes still to be
                        ' visited.
                        For j As Integer = TmpQueryTableResult.QueryMeasures.Count - 1 To 0 Step -1
                            Dim QueryMeasures As QueryMeasure
                            QueryMeasures = TmpQueryTableResult.QueryMeasures.Item(j)
                            FlagIsMeasureOK = False
                            For Each measure As String In CPAddRemoveMeasures
                                If measure.Trim = QueryMeasures.MeasureName Then
                                    FlagIsMeasureOK = True
                                    Exit For
                                End If
                            Next
                            If FlagIsMeasureOK = False Then
                                TmpQueryTableResult.QueryMeasures.Remove(QueryMeasures)
                            End If
                        Next
                        Dim CurrentMeasure As String = ""
                        ' Selected measures still missing are added from the cube by unique name.
                        ' For example, with existing measures A and C and a selection of A and B,
                        ' C was removed above and B is added here. A name the cube cannot resolve
                        ' is skipped.
                        For Each measure As String In CPAddRemoveMeasures
                            FlagIsMeasureOK = False
                            For Each QueryMeasures As QueryMeasure In TmpQueryTableResult.QueryMeasures
                                If measure.Trim = QueryMeasures.MeasureName Then
                                    FlagIsMeasureOK = True
                                    Exit For
                                End If
                            Next
                            If FlagIsMeasureOK = False Then
                                Dim QueryMeasure As New QueryMeasure
                                Dim Measure1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = mvarCurrentCube.MeasureFromUniqueName(measure.Trim)
                                If Measure1 Is Nothing Then Continue For

                                QueryMeasure.MeasureName = Measure1.UniqueName
                                QueryMeasure.MeasureCaption = Measure1.Caption
                                QueryMeasure.FormatString = Measure1.FormatString

                                TmpQueryTableResult.QueryMeasures.Add(QueryMeasure)
                            End If
                        Next

                    Catch ex As Exception
                    End Try
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", QueryMDX)
                    TableOperationsBaseMDX = QueryMDX
                    ' The final command comes from AdditionalRowsAndColumnsCalculation, which
                    ' works on the reconciled measure list and the base query.
                    MDXCommand = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, TmpQueryTableResult, QueryMDX)
                End If
            End If
            ' Nothing runs when no command was produced.
            If MDXCommand <> "" Then ExecuteInternalQuery(MDXCommand, False)

        End Sub

        Private Sub OnMenuAddDimension(ByVal MySender As Object, ByVal e As System.EventArgs)

            Dim u As Integer
            Dim i As Integer

            ' The wait cursor stays on while the level menus are prepared, and it is reset after
            ' the popup is shown.
            Me.UseWaitCursor = True
            Me.Cursor = Cursors.WaitCursor

            PrepareLevelMenus(menuAddDimension)

            If QueryTableResult.ClearedAfterExecution = True Then
                For u = 0 To PopupMenu.Items.Count - 1
                    ' The target item is found by a case-insensitive comparison of its Name.
                    If PopupMenu.Items(u).Name.ToUpper = "Add Cube Dimensions".ToUpper Then
                        ' The items are copied into an array first because adding a ToolStripItem
                        ' to another collection removes it from its current owner. Moving items
                        ' while looping over menuAddDimension.DropDownItems directly would skip
                        ' entries. An empty source gives an empty array.
                        Dim DimensionItems(menuAddDimension.DropDownItems.Count - 1) As ToolStripItem
                        menuAddDimension.DropDownItems.CopyTo(DimensionItems, 0)
                        For i = 0 To DimensionItems.Length - 1
                            CType(PopupMenu.Items(u), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Add(DimensionItems(i))
                        Next

                        Exit For
                    End If
                Next
            End If

            PopupMenu.Show()

            Me.UseWaitCursor = False
            Me.Cursor = Cursors.Default
        End Sub

    End Class

End Namespace
