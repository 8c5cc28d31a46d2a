' Handles the table's "remove column dimension" context-menu command. It takes the object in the
' clicked grid cell and the hierarchy names carried in the menu item's tag, and turns them into
' either a designer command or a rewritten MDX query that is run again. In designer mode the
' clicked dimension, hierarchy or member property is resolved to a unique name and passed to
' DesignerCommandClick. Otherwise a new query-history entry is labelled from the clicked item,
' column MDX is regenerated from the current or a rebuilt query table, and LetsExecute runs it.
' When table operations such as sums and averages are active, the base MDX is saved in the style
' before the operations MDX is added on top, so a later change can start again from that base.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Ribbon
Imports GarroTix.Controls.UMod
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports QueryCubeHierarchy = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCubeHierarchy
Imports GarroTix.Orion.Core.BootStrapper
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports QueryTableResult = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Chart.C1
Imports C1.C1Preview
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

#Region " Methods "

#Region " Event Handlers - Table "

    ''' <summary>
    ''' Both branches read the object stored at mvarMouseRow and mvarMouseCol, so those fields must
    ''' already point at the cell the menu was opened on. The tag's first string is the column
    ''' hierarchy unique name, and the whole Limits list is handed to GetColumnDimensionMdx.
    ''' </summary>
    Protected Sub OnMenuColumnDimensionRemoveSP(ByVal sender As Object, ByVal e As EventArgs)
        Dim ClassInfo As String = "{286CEB82-4C4E-43d4-B7BB-DF6ABF831FE0}"
        Dim strColumnMDX As String = ""
        If sender Is Nothing Then Return
        ' The exact-type comparison rejects a class derived from ToolStripMenuItem as well as any
        ' sender that is not a menu item.
        If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Return
        Dim Menu As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        If Menu Is Nothing Then Exit Sub
        If Menu.Tag Is Nothing Then Exit Sub
        ' The same exact-type rule applies to the tag: only a CPStrings instance with at least one
        ' entry lets the handler continue.
        If Not Menu.Tag.GetType() Is GetType(CPStrings) Then Return
        Dim Limits As CPStrings = TryCast(Menu.Tag, CPStrings)
        If Limits Is Nothing Then Exit Sub
        If Limits.Count < 1 Then Exit Sub
        Dim ColumnUniqueHierarchyName As String = ""
        ColumnUniqueHierarchyName = Limits(0)
        CheckForDesigner()
        ' CheckForDesigner decides the mode. The designer branch only issues a command and never
        ' builds or runs MDX itself.
        If IsItDesigner Then
            Try
                ' The flag is cleared before the command is sent, so it does not stay set after
                ' this click.
                IsItDesigner = False
                Dim LinkTo As String = ""
                Dim SelectedMemberProperty As Boolean = False
                Dim IsMeasure As Boolean = False
                Dim strCubeName As String = ""
                Dim strCubeUniqueName As String = ""
                With GridQueryResults
                    ' If the clicked cell holds no object, Exit Try leaves the block before any
                    ' designer command is sent.
                    If .GetUserData(mvarMouseRow, mvarMouseCol) Is Nothing Then Exit Try
                    Select Case True
                        Case .GetUserData(mvarMouseRow, mvarMouseCol).GetType() Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                            strCubeUniqueName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)).UniqueName
                            strCubeName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)).Name
                        Case .GetUserData(mvarMouseRow, mvarMouseCol).GetType() Is GetType(Heirarchy)
                            strCubeUniqueName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).UniqueName
                            ' When a hierarchy's unique name differs from its dimension's, the
                            ' display name joins the two with a dot. For example, dimension Date
                            ' with hierarchy Fiscal gives "Date.Fiscal"; when the unique names
                            ' match, only "Date" is used.
                            If (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Dimension.UniqueName <> (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).UniqueName Then
                                strCubeName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Dimension.Name & "." & (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Name
                            Else
                                strCubeName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Dimension.Name
                            End If
                        Case .GetUserData(mvarMouseRow, mvarMouseCol).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                            ' The "(MP)||" prefix marks member properties, and the StartsWith test
                            ' below checks for it to send "MP" instead of "Col" as the axis
                            ' argument.
                            strCubeUniqueName = "(MP)||" & (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty)).UniqueName
                            strCubeName = "(MP)||" & (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty)).Name
                    End Select
                End With
                ' LinkTo is still empty at this point, so the designer target is the unique name
                ' found from the clicked cell.
                If LinkTo = "" Then LinkTo = strCubeUniqueName
                Dim strColOrRow As String = "Col"
                If LinkTo.StartsWith("(MP)||") Then strColOrRow = "MP"
                If IsMeasure Then
                    DesignerCommandClick(sender, Nothing, "MeasuresRemove", False, ColumnUniqueHierarchyName, Nothing, "30", "Col", Nothing, Nothing)
                Else
                    ' The "30" and the axis string go to DesignerCommandClick as given. For a
                    ' member property, the target keeps its "(MP)||" prefix.
                    DesignerCommandClick(sender, Nothing, "HierarchyRemove", False, LinkTo, Nothing, "30", strColOrRow, Nothing, Nothing)
                End If
            Catch ex As System.Exception
                ' Errors go to the shared utility handler instead of propagating out of the menu
                ' event.
                GarroTix.Orion.Utility.E(ex)
            End Try
        Else
            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
            ' A fresh history entry is created for each non-designer click. It is labelled further
            ' down and replaces any earlier one held in the field.
            mvarQueryInternalBase = New Solutions.QueryHistory(mvarQueryHistories.Parent, Solutions.InternalDrillTypeEnum.FreeType)
            Dim strMDX As String = ""
            Dim NewQueryTable As QueryTableResult = Nothing
            Dim m_SelectedCube2 As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing
            ' The table is rebuilt only when operations exist and a base MDX was saved; otherwise
            ' the live table is reused as it is.
            If (QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then
                strMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX") '------As the required MDX command ( minus the TableOperations MDX part )
                m_SelectedCube2 = QueryTableResult.SelectedCube
                ' The rebuilt table takes the saved base MDX, which excludes the operations part,
                ' together with the current cube and the row and column hierarchies.
                NewQueryTable = New QueryTableResult(m_SelectedCube2, strMDX, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
                NewQueryTable.DisplayMode = QueryTableResult.DisplayMode
                NewQueryTable.TableOperationsList = QueryTableResult.TableOperationsList
                Try
                    ' Exceptions while copying measures are swallowed, so a failure leaves the new
                    ' table with whatever measures were added before it.
                    For Each qm As QueryMeasure In QueryTableResult.QueryMeasures
                        '----------This one is super important
                        '----------------We build up this list fresh and add anything that is not a AVG or a SUM. 
                        '----------------Sum ad Avg will be re-added when we perform the calculations
                        If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                            NewQueryTable.QueryMeasures.Add(qm)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                NewQueryTable = QueryTableResult
            End If
            Dim strMeasureHierarchyName As String = ""
            Dim boolIsItParentMeasure As Boolean = False
            Try
                Dim strMeasureName As String = ""
                Dim strMeasureUniqueName As String = ""
                With GridQueryResults
                    ' If the cell is empty or any step throws, the Try is left with the names
                    ' still empty. Execution then continues to the MDX generation below without
                    ' labelling the history entry.
                    If .GetUserData(mvarMouseRow, mvarMouseCol) Is Nothing Then Exit Try
                    Select Case True
                        Case .GetUserData(mvarMouseRow, mvarMouseCol).GetType() Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                            strMeasureUniqueName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)).UniqueName
                            strMeasureName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)).Name
                        Case .GetUserData(mvarMouseRow, mvarMouseCol).GetType() Is GetType(Heirarchy)
                            strMeasureUniqueName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).UniqueName
                            If (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Dimension.UniqueName <> (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).UniqueName Then
                                strMeasureName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Dimension.Name & "." & (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Name
                            Else
                                strMeasureName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Heirarchy)).Dimension.Name
                            End If
                        Case .GetUserData(mvarMouseRow, mvarMouseCol).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                            Dim Level As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                            ' A member cell is mapped to its hierarchy by looking up its level
                            ' name in the current cube. A missing level, or a level without a
                            ' hierarchy, leaves the block with empty names.
                            Level = mvarCurrentCube.LevelFromUniqueName((CType(.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.Member)).LevelName)
                            If Level Is Nothing Then Exit Try
                            If Level.Heirarchy Is Nothing Then Exit Try
                            strMeasureUniqueName = Level.Heirarchy.UniqueName
                            If (Level.Heirarchy.UniqueName <> Level.Dimension.UniqueName) Then
                                strMeasureName = Level.Dimension.Name & "." & Level.Heirarchy.Name
                            Else
                                strMeasureName = Level.Dimension.Name
                            End If
                        Case .GetUserData(mvarMouseRow, mvarMouseCol).GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty)
                            strMeasureUniqueName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty)).UniqueName
                            strMeasureName = (CType(.GetUserData(mvarMouseRow, mvarMouseCol), Microsoft.AnalysisServices.AdomdClient.MemberProperty)).Name
                            ' Member properties set this flag, which sends them to
                            ' RemoveMemberProperties_26 and also skips the column hierarchy
                            ' removal further down.
                            boolIsItParentMeasure = True
                    End Select
                End With
                strMeasureHierarchyName = strMeasureUniqueName
                ' Only a fully resolved item that is not a member property labels the history
                ' entry. For example, hierarchy "Date.Fiscal" gives the friendly name "Remove
                ' Dimension ( Date.Fiscal )".
                If (Not strMeasureName = "" AndAlso Not strMeasureUniqueName = "" AndAlso Not boolIsItParentMeasure) Then
                    mvarQueryInternalBase.ShortName = strMeasureName
                    mvarQueryInternalBase.ItemUniqueName = strMeasureUniqueName
                    mvarQueryInternalBase.FriendlyName = "Remove Dimension ( " & mvarQueryInternalBase.ShortName & " )"
                Else
                    ' This path ends the handler. Either a member property, or a case where only
                    ' one of the two names was found, is handed to RemoveMemberProperties_26 with
                    ' a "0" argument, and no column MDX is built here.
                    RemoveMemberProperties_26(Nothing, strMeasureName, strMeasureUniqueName, "0")
                    Exit Sub
                End If
            Catch ex As System.Exception

            End Try
            ' The column MDX is generated from the chosen table using the full Limits list and
            ' then optimized. An empty result means nothing is executed.
            strColumnMDX = NewQueryTable.GetColumnDimensionMdx(Limits)
            strColumnMDX = CommonRoutines.OptimizeMdxCommand(strColumnMDX)
            If strColumnMDX <> "" Then
                ' The table's cell properties are appended after a blank line, so the query that
                ' runs again keeps the same cell property request.
                If (NewQueryTable.CellPropertiesClause <> "") Then strColumnMDX = strColumnMDX & vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & NewQueryTable.CellPropertiesClause
                ' The operations rebuild runs only when this sum-and-average switch is on and the
                ' table still carries operations.
                If TestingMod_SumAndAverage Then
                    If NewQueryTable.TableOperationsList.Count > 0 Then
                        ' Storing the new MDX as the base before operations are added lets the
                        ' next removal or operation start from this query, rather than from one
                        ' that already includes the sums and averages.
                        IQueryTableStyle.SetValue("TableOperationsBaseMDX", strColumnMDX)
                        strMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX") '------As the required MDX command ( minus the TableOperations MDX part )
                        m_SelectedCube2 = NewQueryTable.SelectedCube
                        ' A second table is built from the new base so the operations calculation
                        ' sees hierarchies and measures that match the regenerated query.
                        Dim OperationsQueryTable As QueryTableResult = New QueryTableResult(m_SelectedCube2, strMDX, NewQueryTable.CPRowQueryHierarchies, NewQueryTable.CPColumnQueryHierarchies, False)
                        OperationsQueryTable.TableOperationsList = NewQueryTable.TableOperationsList '------The the sum, average and others get there backstory
                        Try
                            For Each qm As QueryMeasure In NewQueryTable.QueryMeasures
                                '----------This one is super important
                                '----------------We build up this list fresh and add anything that is not a AVG or a SUM. 
                                '----------------Sum ad Avg will be re-added when we perform the calculations
                                If Not qm.MeasureCaption.Contains(SUMA_STRING) AndAlso Not qm.MeasureCaption.Contains(AVG_STRING) Then
                                    OperationsQueryTable.QueryMeasures.Add(qm)
                                End If
                            Next
                        Catch ex As Exception

                        End Try
                        ' Limits has at least one entry because of the guard at the top. So
                        ' whenever a hierarchy name was found and it is not a member property, the
                        ' loop below runs.
                        If strMeasureHierarchyName <> "" AndAlso Not boolIsItParentMeasure Then
                            Dim intItemsInLimit As Integer = Limits.Count
                            If intItemsInLimit = 0 Then
                            ElseIf intItemsInLimit > 0 Then
                                For Each Item As Heirarchy In OperationsQueryTable.CPColumnQueryHierarchies
                                    If Item.UniqueName.Equals(strMeasureHierarchyName) Then
                                        ' Only the first hierarchy with a matching unique name is
                                        ' removed. Exit For stops the loop right after, so the
                                        ' enumeration does not continue over the changed
                                        ' collection.
                                        OperationsQueryTable.CPColumnQueryHierarchies.Remove(Item)
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        ' The same base MDX is kept in the TableOperationsBaseMDX member as well
                        ' as in the style.
                        TableOperationsBaseMDX = strColumnMDX
                        ' AdditionalRowsAndColumnsCalculation receives the reduced table and the
                        ' base MDX, and its result replaces the query text that gets executed.
                        strColumnMDX = AdditionalRowsAndColumnsCalculation(Nothing, Nothing, OperationsQueryTable, strColumnMDX)
                    End If
                End If
                ' Runs either the plain regenerated column MDX or, when operations apply, the
                ' version extended with them.
                LetsExecute(strColumnMDX)
            End If
        End If
    End Sub


#End Region 'Event Handlers - Table

#End Region

End Class
End Namespace
