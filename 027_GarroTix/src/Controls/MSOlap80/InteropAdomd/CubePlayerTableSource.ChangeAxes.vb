' Swaps the row and column axes of the current cube query and re-runs it. OnMenuTableChangeAxis
' rebuilds the MDX with the axis clauses in reverse order, passing the WITH section through
' ParseWithMdxForChangeAxis to swap AXIS(0) and AXIS(1) references. It then exchanges the row and
' column settings kept in IQueryTableStyle: colours, pivot dictionaries, hierarchies, and
' sum/average operations via TableListOperations_SwapAxes. Pivot tables are rebuilt through
' GeneatePivotTableMDX, while other tables run the new MDX through ExecuteInternalQuery.
' GetWithMdx and SetTableOperations read the same WITH members and operation list for other
' callers.
Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


        ''' <summary>
        ''' Handles the change-axis menu command. In designer mode it only raises the ChangeAxe
        ''' property notification. Otherwise it builds the swapped MDX, records a ChangeAxis history
        ''' entry, swaps the row and column state, and executes the result.
        ''' </summary>
        Public Overrides Sub OnMenuTableChangeAxis(ByVal sender As Object, ByVal e As System.EventArgs)
            If IsDeignerQuery Then
                Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.ChangeAxe, Nothing)
            Else
                Dim myResultMdx As String = ""
                Dim baseMdx As String

                ' The handler quietly does nothing unless there is a result, a cube, axis objects
                ' and a cell set with exactly two axes, because the swap only makes sense for a
                ' row/column grid.
                If QueryTableResult Is Nothing Then Exit Sub
                If mvarCurrentCube Is Nothing Then Exit Sub
                If QueryTableResult.QueryAxisObjects Is Nothing Then Exit Sub
                If QueryTableResult.CellSet Is Nothing Then Exit Sub
                If Not QueryTableResult.CellSet.Axes.Count = 2 Then Exit Sub

                Dim TempQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult

                ' When sum or average operations are active and a base MDX was stored, the query
                ' is rebuilt from that base MDX with a fresh result. Measures whose caption
                ' contains SUMA_STRING or AVG_STRING are left out, so the swapped query starts
                ' without the added total measures. Otherwise the live result object itself is
                ' used, and later changes to it act on QueryTableResult directly.
                If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                    baseMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                    TempQueryTableResult = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(QueryTableResult.SelectedCube, baseMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                    TempQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                    TempQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                    ' An exception while copying measures is swallowed, and the measures copied so
                    ' far are kept.
                    Try
                        For Each Measure1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                            If Not (Measure1.MeasureCaption.Contains(SUMA_STRING) OrElse Measure1.MeasureCaption.Contains(AVG_STRING)) Then TempQueryTableResult.QueryMeasures.Add(Measure1)
                        Next
                    Catch ex As Exception
                    End Try
                Else
                    TempQueryTableResult = QueryTableResult
                End If

                ' At this point myResultMdx holds only the WITH fragment. Passing it to
                ' ParseWithMdxForChangeAxis therefore replaces it with a rebuilt WITH section in
                ' which single-axis references are swapped.
                If Not TempQueryTableResult.WithClause = "" Then
                    myResultMdx &= "WITH|" & TempQueryTableResult.WithClause & "|"
                    myResultMdx = ParseWithMdxForChangeAxis(myResultMdx)
                End If

                ' Fragments are joined with "|" and handed to OptimizeMdxCommand afterwards. The
                ' axes are written from the last index down. With two axes, index 1's clause is
                ' emitted first as ON AXIS(0), and index 0's clause follows as ON AXIS(1), which
                ' puts the old rows on columns and the old columns on rows.
                myResultMdx &= "SELECT|"
                For myAxesCounter As Integer = TempQueryTableResult.QueryAxisObjects.Count - 1 To 0 Step -1
                    myResultMdx &= TempQueryTableResult.QueryAxisObjects(myAxesCounter).AxisClause & "|"
                    If myAxesCounter = 0 Then
                        myResultMdx &= "ON AXIS(1)|"
                    Else
                        myResultMdx &= "ON AXIS(0),|"
                    End If
                Next

                myResultMdx &= "FROM|"
                myResultMdx &= TempQueryTableResult.CubeName & "|"

                If Not TempQueryTableResult.WhereClause = "" Then
                    myResultMdx &= "WHERE|" & TempQueryTableResult.WhereClause
                End If

                ' The CELL PROPERTIES clause is appended after OptimizeMdxCommand, so it is not
                ' passed through that routine.
                myResultMdx = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(myResultMdx)

                If Not TempQueryTableResult.CellPropertiesClause = "" Then
                    myResultMdx &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & TempQueryTableResult.CellPropertiesClause
                End If

                ' A new history entry of type ChangeAxis is created under the same parent as the
                ' current histories, with the localized change-axis caption as its short and
                ' friendly name.
                mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.ChangeAxis)

                mvarQueryInternalBase.ShortName = My.Resources.CubePlayerLocalization.Z0013_CHANGE_AXIS
                mvarQueryInternalBase.ItemUniqueName = "Change Axis"
                mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0013_CHANGE_AXIS

                ' Colour settings are exchanged only when row or column colours exist. Row colours
                ' become column colours and each flag takes the other's value. The swapped-axes
                ' flag is toggled only inside this block.
                If TempQueryTableResult.DoIHaveRowColors Or TempQueryTableResult.bDoIHaveColumnColors Then
                    Dim tempbDoIHaveColumnColors As Boolean = TempQueryTableResult.bDoIHaveColumnColors
                    Dim tempDoIHaveRowColors As Boolean = TempQueryTableResult.DoIHaveRowColors
                    Dim tempColumnsColors As String = IQueryTableStyle.GetValue(Of String)("ColumnColors")
                    Dim tempRowsColors As String = IQueryTableStyle.GetValue(Of String)("RowColors")
                    IQueryTableStyle.SetValue("ColumnColors", tempRowsColors)
                    IQueryTableStyle.SetValue("RowColors", tempColumnsColors)
                    IQueryTableStyle.SetValue("DoIHaveColumnColors", tempDoIHaveRowColors)
                    IQueryTableStyle.SetValue("DoIHaveRowColors", tempbDoIHaveColumnColors)
                    OnChangeAxes(TempQueryTableResult)
                End If

                ' For pivot tables the pivot row and column dictionaries are stored crosswise and
                ' read back into PivotHrows and PivotHcolumns. The hierarchies are resolved again
                ' from the cube by unique name and placed on the opposite side.
                ' GeneatePivotTableMDX then regenerates the query, and this branch does not reach
                ' ExecuteInternalQuery.
                If IsPivotTable Then
                    IQueryTableStyle.SetValue("PivotHcolumns", QueryTableResult.PivotHrows)
                    IQueryTableStyle.SetValue("PivotHrows", QueryTableResult.PivotHcolumns)

                    PivotHrows = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows")
                    PivotHcolumns = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns")

                    Dim myCPQueryHierarchiesRows As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPQueryHierarchies
                    Dim myCPQueryHierarchiesColumns As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPQueryHierarchies
                    Dim myHiera As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    ' The current hierarchies are snapshotted into new lists before any list is
                    ' cleared, so the swap does not read from a list it is emptying.
                    For Each myCPH As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In TempQueryTableResult.CPColumnQueryHierarchies
                        myHiera = mvarCurrentCube.GetHeirarchyFromString(myCPH.UniqueName)
                        myCPQueryHierarchiesColumns.Add(myHiera)
                    Next
                    For Each myCPH As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In TempQueryTableResult.CPRowQueryHierarchies
                        myHiera = mvarCurrentCube.GetHeirarchyFromString(myCPH.UniqueName)
                        myCPQueryHierarchiesRows.Add(myHiera)
                    Next

                    TempQueryTableResult.CPRowQueryHierarchies.Clear()
                    For Each myCPQH As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In myCPQueryHierarchiesColumns
                        myHiera = mvarCurrentCube.GetHeirarchyFromString(myCPQH.UniqueName)
                        TempQueryTableResult.CPRowQueryHierarchies.Add(myHiera)
                    Next

                    QueryTableResult.CPColumnQueryHierarchies.Clear()
                    For Each myCPQH As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In myCPQueryHierarchiesRows
                        myHiera = mvarCurrentCube.GetHeirarchyFromString(myCPQH.UniqueName)
                        TempQueryTableResult.CPColumnQueryHierarchies.Add(myHiera)
                    Next

                    GeneatePivotTableMDX()
                Else
                    'Operation Swap Axis of operations.
                    Try
                        ' When TestingMod_SumAndAverage is set and operations exist, row and
                        ' column hierarchies are swapped through cloned copies. Each hierarchy is
                        ' cloned into a temporary list, both lists are cleared, and fresh clones
                        ' are added to the opposite side. The result therefore holds no objects
                        ' shared with the temporary lists. The operation strings are then swapped
                        ' and saved to the style.
                        If TestingMod_SumAndAverage Then
                            If TempQueryTableResult.TableOperationsList.Count > 0 Then
                                Dim myCPColumnsList1 As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPQueryHierarchies
                                Dim myCPRowsList As New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPQueryHierarchies
                                For Each myHiera1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In TempQueryTableResult.CPRowQueryHierarchies
                                    Dim myHieraBis As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy(myHiera1.Dimension)
                                    myHieraBis = myHieraBis.Clone(myHiera1)
                                    myCPColumnsList1.Add(myHieraBis)
                                Next
                                For Each myHiera1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In TempQueryTableResult.CPColumnQueryHierarchies
                                    Dim myHieraBis As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy(myHiera1.Dimension)
                                    myHieraBis = myHieraBis.Clone(myHiera1)
                                    myCPRowsList.Add(myHieraBis)
                                Next

                                TempQueryTableResult.CPRowQueryHierarchies.Clear()
                                TempQueryTableResult.CPColumnQueryHierarchies.Clear()
                                For Each myHiera1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In myCPColumnsList1
                                    Dim myHieraBis As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy(myHiera1.Dimension)
                                    myHieraBis = myHieraBis.Clone(myHiera1)
                                    TempQueryTableResult.CPColumnQueryHierarchies.Add(myHieraBis)
                                Next
                                For Each myHiera1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In myCPRowsList
                                    Dim myHieraBis As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy(myHiera1.Dimension)
                                    myHieraBis = myHieraBis.Clone(myHiera1)
                                    TempQueryTableResult.CPRowQueryHierarchies.Add(myHieraBis)
                                Next

                                TableListOperations_SwapAxes(TempQueryTableResult.TableOperationsList)

                                IQueryTableStyle.SetValue("TableOperationsList", TempQueryTableResult.TableOperationsList)
                            End If
                        End If

                    Catch ex As Exception

                    End Try

                    ' The swapped MDX becomes the new TableOperationsBaseMDX, and the result is
                    ' rebuilt from it without the sum and average measures.
                    ' AdditionalRowsAndColumnsCalculation can then add the totals back onto the
                    ' swapped layout.
                    If TestingMod_SumAndAverage Then
                        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                            IQueryTableStyle.SetValue("TableOperationsBaseMDX", myResultMdx)
                            baseMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                            TempQueryTableResult = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(QueryTableResult.SelectedCube, baseMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                            TempQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                            TempQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                            Try
                                For Each Measure1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                                    If Not (Measure1.MeasureCaption.Contains(SUMA_STRING) OrElse Measure1.MeasureCaption.Contains(AVG_STRING)) Then TempQueryTableResult.QueryMeasures.Add(Measure1)
                                Next
                            Catch ex As Exception
                            End Try
                        Else
                            TempQueryTableResult = QueryTableResult
                        End If

                        If QueryTableResult.TableOperationsList.Count > 0 Then
                            IQueryTableStyle.SetValue("TableOperationsList", TempQueryTableResult.TableOperationsList)
                            IQueryTableStyle.SetValue("TableOperationsBaseMDX", baseMdx)

                            Me.TableOperationsBaseMDX = baseMdx

                            ' AdditionalRowsAndColumnsCalculation returns the MDX that is actually
                            ' executed. It replaces the plain swapped query built above.
                            myResultMdx = AdditionalRowsAndColumnsCalculation(sender, e, TempQueryTableResult, baseMdx)
                        End If

                    End If

                    ' An empty MDX string means nothing is executed, and the grid keeps its
                    ' previous results.
                    If Not myResultMdx = "" Then
                        ExecuteInternalQuery(myResultMdx, True)
                    End If

                End If

            End If
        End Sub

        ''' <summary>
        ''' Swaps each operation entry to the opposite axis in two independent steps. First the
        ''' leading operation name is flipped: Bottom becomes Right and Right becomes Bottom. Then
        ''' an AxisIndexColumn token becomes AxisIndexRow, or the reverse. For example, an entry
        ''' starting "SumBottom" and containing "AxisIndexColumn" comes out starting "SumRight" and
        ''' containing "AxisIndexRow". Replace acts on every occurrence in the entry, not only the
        ''' prefix. Entries matching neither pattern are copied unchanged.
        ''' </summary>
        Public Sub TableListOperations_SwapAxes(ByRef tableListOperations As List(Of String))
            Dim myTempList As New List(Of String)

            For Each myStr As String In tableListOperations
                If myStr.StartsWith("SumBottom") Then
                    myStr = myStr.Replace("SumBottom", "SumRight")
                ElseIf myStr.StartsWith("SumRight") Then
                    myStr = myStr.Replace("SumRight", "SumBottom")
                ElseIf myStr.StartsWith("AvgBottom") Then
                    myStr = myStr.Replace("AvgBottom", "AvgRight")
                ElseIf myStr.StartsWith("AvgRight") Then
                    myStr = myStr.Replace("AvgRight", "AvgBottom")
                End If

                If myStr.Contains("AxisIndexColumn") Then
                    myStr = myStr.Replace("AxisIndexColumn", "AxisIndexRow")
                ElseIf myStr.Contains("AxisIndexRow") Then
                    myStr = myStr.Replace("AxisIndexRow", "AxisIndexColumn")
                End If


                myTempList.Add(myStr)
            Next

            ' The converted entries are written back into the same list instance rather than a new
            ' list, so callers holding this list see the swapped operations.
            tableListOperations.Clear()
            For Each myStr As String In myTempList
                tableListOperations.Add(myStr)
            Next

        End Sub

        ''' <summary>
        ''' Toggles the swapped-axes flag on the current result and mirrors it into the style
        ''' settings, so applying it twice restores the original value.
        ''' </summary>
        Private Sub OnChangeAxes()
            QueryTableResult.DoIHaveSwapedAxes = Not QueryTableResult.DoIHaveSwapedAxes
            IQueryTableStyle.SetValue("DoIHaveSwapedAxes", QueryTableResult.DoIHaveSwapedAxes)
        End Sub

        ''' <summary>
        ''' Does the same toggle as the parameterless overload, but on the given result. This
        ''' matters when the change-axis handler works on a rebuilt result instead of
        ''' QueryTableResult.
        ''' </summary>
        Private Sub OnChangeAxes(ByVal qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
            qtr.DoIHaveSwapedAxes = Not qtr.DoIHaveSwapedAxes
            IQueryTableStyle.SetValue("DoIHaveSwapedAxes", qtr.DoIHaveSwapedAxes)
        End Sub

        ''' <summary>
        ''' Rebuilds a WITH section as " member|" fragments prefixed by "WITH|". It returns an empty
        ''' string for empty input or when no members are extracted. Any exception returns the input
        ''' unchanged.
        ''' </summary>
        Private Function ParseWithMdxForChangeAxis(ByVal MyWithMdx As String) As String
            Dim MyTool As New GarroTix.Strings.CPStrings
            Dim myResultStr As String = ""

            Dim myTempWithMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers
            Try
                If MyWithMdx = "" Then Return myResultStr

                myTempWithMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.ExtractWithMembers(mvarCurrentCube, myTempWithMembers, MyWithMdx)
                If myTempWithMembers Is Nothing Then Return myResultStr
                If Not myTempWithMembers.Count > 0 Then Return myResultStr

                Dim myCurrentItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMember
                Dim myString As String
                myResultStr = ""

                For Each myCurrentItem In myTempWithMembers
                    myString = myCurrentItem.Expression

                    ' Only calculated members whose expression mentions AXIS in any case are
                    ' candidates for swapping. Every other member is copied as it is.
                    If myString.ToUpper.Contains("AXIS") AndAlso myCurrentItem.QueryWithType = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithTypeEnum.qwtCalculatedMember Then

                        ' An expression that refers to both AXIS(0) and AXIS(1) is left untouched,
                        ' because a one-way replace would make both references point to the same
                        ' axis.
                        If myString.ToUpper.Contains("AXIS(0)") AndAlso myString.ToUpper.Contains("AXIS(1)") Then
                        Else
                            Dim InvertAxisString As Boolean = True

                            ' Because InvertAxisString is True, each test is simply a
                            ' case-sensitive Contains check. Only the first matching spelling is
                            ' replaced, in every place it occurs. For example, "Axis(0).Item(0)"
                            ' becomes "Axis(1).Item(0)". Spellings not listed, such as lower-case
                            ' "axis(0)", pass the upper-case filter but stay unchanged.
                            If InvertAxisString = myString.Contains("AXIS(0)") Then
                                myString = Replace(myString, "AXIS(0)", "AXIS(1)")
                            ElseIf InvertAxisString = myString.Contains("AXIS(1)") Then
                                myString = Replace(myString, "AXIS(1)", "AXIS(0)")
                            ElseIf InvertAxisString = myString.Contains("AXIS (0)") Then
                                myString = Replace(myString, "AXIS (0)", "AXIS (1)")
                            ElseIf InvertAxisString = myString.Contains("AXIS (1)") Then
                                myString = Replace(myString, "AXIS (1)", "AXIS (0)")

                            ElseIf InvertAxisString = myString.Contains("Axis(0)") Then
                                myString = Replace(myString, "Axis(0)", "Axis(1)")
                            ElseIf InvertAxisString = myString.Contains("Axis(1)") Then
                                myString = Replace(myString, "Axis(1)", "Axis(0)")
                            ElseIf InvertAxisString = myString.Contains("Axis (0)") Then
                                myString = Replace(myString, "Axis (0)", "Axis (1)")
                            ElseIf InvertAxisString = myString.Contains("Axis (1)") Then
                                myString = Replace(myString, "Axis (1)", "Axis (0)")
                            End If
                        End If

                        myResultStr &= " " & myString & "|"

                    Else
                        myResultStr &= " " & myString & "|"
                    End If
                Next
                If Not myResultStr = "" Then
                    myResultStr = "WITH|" & myResultStr & "|"
                End If
            Catch ex As Exception
                myResultStr = MyWithMdx
            End Try
            Return myResultStr
        End Function

        ''' <summary>
        ''' Rebuilds the WITH section from the members extracted from the given MDX, joined as "
        ''' expression|" with a leading "WITH|". It returns an empty string for empty input or no
        ''' members, and the input unchanged if an exception occurs.
        ''' </summary>
        Protected Function GetWithMdx(ByVal MyWithMdx As String) As String
            Dim MyTool As New GarroTix.Strings.CPStrings
            Dim myResultStr As String = ""

            Dim myTempWithMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers
            Try
                If MyWithMdx = "" Then Return myResultStr

                myTempWithMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.ExtractWithMembers(mvarCurrentCube, myTempWithMembers, MyWithMdx)
                If myTempWithMembers Is Nothing Then Return myResultStr
                If Not myTempWithMembers.Count > 0 Then Return myResultStr

                Dim myCurrentItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMember
                myResultStr = ""
                For Each myCurrentItem In myTempWithMembers
                    myResultStr &= " " & myCurrentItem.Expression & "|"
                Next
                If Not myResultStr = "" Then
                    myResultStr = "WITH|" & myResultStr & "|"
                End If
            Catch ex As Exception
                myResultStr = MyWithMdx
            End Try
            Return myResultStr
        End Function

        ''' <summary>
        ''' Same as the single-argument overload, except the member whose unique name exactly equals
        ''' MyUniqueName is dropped. The comparison is case-sensitive. If that member was the only
        ''' one, the result is an empty string.
        ''' </summary>
        Protected Function GetWithMdx(ByVal MyWithMdx As String, ByVal MyUniqueName As String) As String
            Dim MyTool As New GarroTix.Strings.CPStrings
            Dim myResultStr As String = ""

            Dim myTempWithMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers
            Try
                If MyWithMdx = "" Then Return myResultStr

                myTempWithMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMembers
                GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.ExtractWithMembers(mvarCurrentCube, myTempWithMembers, MyWithMdx)
                If myTempWithMembers Is Nothing Then Return myResultStr
                If Not myTempWithMembers.Count > 0 Then Return myResultStr

                Dim myCurrentItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithMember
                myResultStr = ""
                For Each myCurrentItem In myTempWithMembers
                    If Not myCurrentItem.UniqueName.Equals(MyUniqueName) Then
                        myResultStr &= " " & myCurrentItem.Expression & "|"
                    End If
                Next
                If Not myResultStr = "" Then
                    myResultStr = "WITH|" & myResultStr & "|"
                End If
            Catch ex As Exception
                myResultStr = MyWithMdx
            End Try
            Return myResultStr
        End Function

        ''' <summary>
        ''' Recomputes the four total flags from the current operation list. All flags are cleared
        ''' first, so a removed operation does not leave its flag set. Each entry sets at most one
        ''' flag, chosen by its leading name, and entries with other names set none.
        ''' </summary>
        Public Sub SetTableOperations()
            hasAvgBottom = False
            hasAvgRight = False
            hasSumBottom = False
            hasSumRight = False
            If QueryTableResult.TableOperationsList.Count > 0 Then
                For Each myTableListOperation As String In QueryTableResult.TableOperationsList
                    If myTableListOperation.StartsWith("SumBottom") Then
                        hasSumBottom = True
                    ElseIf myTableListOperation.StartsWith("SumRight") Then
                        hasSumRight = True
                    ElseIf myTableListOperation.StartsWith("AvgBottom") Then
                        hasAvgBottom = True
                    ElseIf myTableListOperation.StartsWith("AvgRight") Then
                        hasAvgRight = True
                    End If
                Next
            End If
        End Sub

    End Class
End Namespace
