' Moves the row hierarchies of the cube grid into the order carried by a context menu item and
' then re-runs the grid query, or hands the move to the designer. The handler reads the new order
' from the item's tag. In designer mode it forwards a joined path and the first changed position
' to DesignerCommandClick. Otherwise it records a TransformMove history entry, builds
' row-dimension MDX from the chosen query and executes it. When table operations are active it may
' also rebuild a result table in the new row order and pass it through
' AdditionalRowsAndColumnsCalculation first.
Option Strict On
Option Explicit On

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Strings
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryHistories

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


    ''' <summary>
    ''' Click handler for a row-position menu item; the item's Tag holds the hierarchy unique names
    ''' in the requested row order.
    ''' </summary>
    Protected Sub OnMenuRowDimensionPositionSP(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim SelectedMdx As String = ""
        Dim UserDrildownCaption As String = ""

        If sender Is Nothing Then Exit Sub
        ' The comparison is on the exact runtime type, so a class derived from ToolStripMenuItem
        ' is ignored here.
        If sender.GetType IsNot GetType(Windows.Forms.ToolStripMenuItem) Then Exit Sub

        Dim Tem As Windows.Forms.ToolStripMenuItem = CType(sender, Windows.Forms.ToolStripMenuItem)

        If Tem Is Nothing Then Exit Sub
        If Tem.Tag Is Nothing Then Exit Sub

        If Tem.Tag.GetType IsNot GetType(CPStrings) Then Exit Sub

        Dim Ref As CPStrings = CType(Tem.Tag, CPStrings)

        If Ref Is Nothing Then Exit Sub
        ' A single-name list leaves nothing to reorder, so at least two names are required.
        If Ref.Count <= 1 Then Exit Sub

        Dim uniqueNamePath As String = ""

        uniqueNamePath = Ref.Item(0)

        CheckForDesigner()

        ' CheckForDesigner refreshes IsItDesigner, which selects the branch below.
        If IsItDesigner = True Then
            Try
                Dim path As String = ""
                ' Joins every name with "||"; for example the names [A] and [B] give "[A]||[B]".
                For i As Integer = 0 To Ref.Count - 1
                    If i = 0 Then
                        path &= Ref.Item(i)
                    Else
                        path &= "||" & Ref.Item(i)
                    End If
                Next

                Dim desection As Integer = 0
                ' Finds the first index where the current row hierarchy differs from the requested
                ' one; if all compared positions match, the value stays 0.
                For j As Integer = 0 To QueryTableResult.CPRowQueryHierarchies.Count - 1
                    If QueryTableResult.CPRowQueryHierarchies.Item(j).UniqueName <> Ref.Item(j) Then
                        desection = j
                        Exit For
                    End If
                Next

                ' The flag is cleared before the designer call, so the next click re-runs
                ' CheckForDesigner from a false state.
                IsItDesigner = False
                DesignerCommandClick(sender, Nothing, "HierarchyMove", False, path, Nothing, desection.ToString, "Row", Nothing, Nothing)
            Catch ex As Exception
                Orion.Utility.E(ex)
            End Try
        Else
            If mvarQueryInternalBase IsNot Nothing Then mvarQueryInternalBase = Nothing

            ' A new TransformMove history entry replaces any previous one; it is labelled further
            ' down when the clicked cell yields a name.
            mvarQueryInternalBase = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.TransformMove)

            Dim BaseMdx As String
            Dim Query As QueryTableResult

            ' When table operations exist and a base MDX was stored, the query is rebuilt from
            ' that base. Measures whose captions contain SUMA_STRING or AVG_STRING are left out so
            ' the operations can be applied again.
            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
                BaseMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

                Query = New QueryTableResult(QueryTableResult.SelectedCube, BaseMdx, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                Query.DisplayMode = QueryTableResult.DisplayMode
                Query.TableOperationsList = QueryTableResult.TableOperationsList

                Try
                    For Each Measure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures
                        If Not (Measure.MeasureCaption.Contains(SUMA_STRING) OrElse Measure.MeasureCaption.Contains(AVG_STRING)) Then
                            Query.QueryMeasures.Add(Measure)
                        End If
                    Next
                Catch ex As Exception

                End Try

            Else
                ' Without operations or a stored base, the live result is reused directly.
                Query = QueryTableResult
            End If

            Dim NewMdx As String = ""
            Dim wasCrash As Boolean = False

            Try
                Dim ActionShortName As String = ""
                Dim ActionUniqueName As String = ""

                With GridQueryResults
                    ' An empty cell skips the label lookup and jumps straight to the label check,
                    ' which then finds both names empty.
                    If .GetUserData(mvarMouseRow, mvarMouseCol) Is Nothing Then GoTo LinkLabel1

                    Dim UserDataIsDimension As Boolean = (.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(Server.Dimension))

                    If UserDataIsDimension = True Then
                        ActionUniqueName = CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Dimension).UniqueName
                        ActionShortName = CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Dimension).Name
                    Else
                        ' For a hierarchy, the short name becomes "Dimension.Hierarchy" unless its
                        ' unique name equals its dimension's unique name. In that case only the
                        ' dimension name is used.
                        If .GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(Server.Heirarchy) Then
                            ActionUniqueName = CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Heirarchy).UniqueName
                            If CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Heirarchy).Dimension.UniqueName <> CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Heirarchy).UniqueName Then
                                ActionShortName = CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Heirarchy).Dimension.Name & "." & CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Heirarchy).Name
                            Else
                                ActionShortName = CType(.GetUserData(mvarMouseRow, mvarMouseCol), Server.Heirarchy).Dimension.Name
                            End If
                        End If
                    End If
                End With
LinkLabel1:
                ' The history entry is only labelled when the clicked cell gave both a short name
                ' and a unique name.
                If ActionShortName <> "" AndAlso ActionUniqueName <> "" Then
                    mvarQueryInternalBase.ShortName = ActionShortName
                    mvarQueryInternalBase.ItemUniqueName = ActionUniqueName
                    mvarQueryInternalBase.FriendlyName = "Move Dimension ( " & mvarQueryInternalBase.ShortName & " )"
                End If

            Catch ex As Exception

            End Try

            ' Builds row-axis MDX for the requested order from the chosen query; empty MDX after
            ' optimisation stops the handler without executing anything.
            UserDrildownCaption = Query.GetRowDimensionMdx(Ref)

            UserDrildownCaption = QueryContext.CommonRoutines.OptimizeMdxCommand(UserDrildownCaption)

            If UserDrildownCaption <> "" Then
                'define cell properties clause by using query query measures
                If Query.CellPropertiesClause <> "" Then UserDrildownCaption &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & Query.CellPropertiesClause

                ' In sum/average mode with operations present, the new MDX becomes the stored
                ' base, and a fresh table is built over it with the generated measures removed.
                If TestingMod_SumAndAverage = True Then
                    'define mdx command

                    If Query.TableOperationsList.Count > 0 Then
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", UserDrildownCaption)
                        BaseMdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                        Dim TemTable2 As New QueryTableResult(Query.SelectedCube, BaseMdx, Query.CPRowQueryHierarchies, Query.CPColumnQueryHierarchies, False)
                        TemTable2.TableOperationsList = Query.TableOperationsList

                        Try
                            For Each Measure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Query.QueryMeasures
                                If Not (Measure.MeasureCaption.Contains(SUMA_STRING) OrElse Measure.MeasureCaption.Contains(AVG_STRING)) Then
                                    TemTable2.QueryMeasures.Add(Measure)
                                End If
                            Next
                        Catch ex As Exception

                        End Try


                        ' Collects the hierarchies in the order of the names. A name with no
                        ' matching hierarchy is dropped, and the first match wins.
                        Dim RH As New CPQueryHierarchies
                        For Each Row As String In Ref
                            For Each item As Server.Heirarchy In TemTable2.CPRowQueryHierarchies
                                If item.UniqueName.Equals(Row) Then RH.Add(item) : Exit For
                            Next
                        Next

                        ' RH already holds the hierarchy objects, so clearing the list and
                        ' re-adding from RH applies the new order.
                        TemTable2.CPRowQueryHierarchies.Clear()

                        For Each Row As Server.Heirarchy In RH
                            TemTable2.CPRowQueryHierarchies.Add(Row)

                        Next

                        Me.TableOperationsBaseMDX = UserDrildownCaption

                        ' Its return value replaces the MDX that is executed; the plain MDX was
                        ' saved as TableOperationsBaseMDX just before.
                        UserDrildownCaption = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, TemTable2, UserDrildownCaption)
                    End If
                End If

                ' Runs the final MDX against the grid through the internal query path.
                ExecuteInternalQuery(UserDrildownCaption, True)
            End If
        End If
    End Sub
End Class

End Namespace
