' Handles two context-menu actions on the cube-player table: drilling up one member, and drilling
' down a set of members the user picks in a dialog. Both handlers first check that the sender is a
' ToolStripMenuItem with a Tag. They then start a new QueryHistory entry in mvarQueryInternalBase
' and choose a working QueryTableResult. If table operations are active, that table is rebuilt
' from the saved base MDX; otherwise it is the live table. From the tagged member or members they
' build MDX and pass it to LetsExecute. When TestingMod_SumAndAverage is on and operations exist,
' the new MDX is first saved as the base and then extended by AdditionalRowsAndColumnsCalculation.
#If Not SILVERLIGHT Then
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Errors
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Compare
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Strings
Imports GarroTix.UIControls
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource



    ''' <summary>
    ''' Builds drill-up MDX for the member carried in the clicked menu item's Tag. The Tag can be a
    ''' parsed table member or an ADOMD cell member, and each kind finds its hierarchy and axis in
    ''' its own way.
    ''' </summary>
    Protected Overrides Sub DrillUpMemberMenuClicked(ByVal sender As Object, ByVal e As EventArgs)

        CheckForDesigner()

        ' In designer mode the whole drill-up is handed to DrillUpMemberDesigner, and none of the
        ' query building below runs.
        If IsItDesigner = True Then
            DrillUpMemberDesigner(sender, e)
            Exit Sub
        End If

        Dim strDrillUpMember As String = ""
        Dim strExecuteQuery As String = ""
        If (sender Is Nothing) Then
            Exit Sub
        End If

        ' Checks whether the sender is really Toolstripmenuitem
        If (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False) Then
            ' The exact-type comparison turns away subclasses of ToolStripMenuItem as well as any
            ' other sender type.
            Exit Sub
        End If

        Dim DrillDown As System.Windows.Forms.ToolStripMenuItem
        DrillDown = sender

        If (DrillDown Is Nothing) Then
            Exit Sub
        End If

        ' Without a Tag there is no member to drill, so the handler ends before the query history
        ' is touched.
        If (DrillDown.Tag Is Nothing) Then
            Exit Sub
        End If

        If (mvarQueryInternalBase IsNot Nothing) Then mvarQueryInternalBase = Nothing
        ' This history entry is replaced again in whichever branch below matches the Tag type,
        ' each time with a more specific drill type and the member's names.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillUpMember)

        Dim executingTable As QueryTableResult

        ' When table operations exist and a base MDX was saved, the working table is rebuilt from
        ' that base. The base is the query saved before AdditionalRowsAndColumnsCalculation, so
        ' the drill works on a query without the added rows and columns.
        If (QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then

            Dim TempExecuteQuery As String
            TempExecuteQuery = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

            executingTable = New QueryTableResult(QueryTableResult.SelectedCube, TempExecuteQuery, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            executingTable.DisplayMode = QueryTableResult.DisplayMode
            executingTable.TableOperationsList = QueryTableResult.TableOperationsList

            ' Any exception while copying measures is swallowed, so executingTable may end up
            ' holding only the measures added before the failure.
            Try
                For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                    ' Measures whose caption contains SUMA_STRING or AVG_STRING are left out. For
                    ' example, a measure whose caption includes AVG_STRING is not copied to the
                    ' rebuilt table.
                    If measure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso measure.MeasureCaption.Contains(AVG_STRING) = False Then
                        executingTable.QueryMeasures.Add(measure)
                    End If
                Next
            Catch ex As Exception
            End Try
        Else
            ' Otherwise the live table is used directly, so the extraction and MDX calls below act
            ' on the current QueryTableResult itself.
            executingTable = Me.QueryTableResult
        End If

        ' Dispatches on the exact runtime type of the Tag. A Tag of any other type matches no case
        ' and leaves strExecuteQuery empty.
        Select Case True

            Case DrillDown.Tag.GetType Is GetType(QueryTableParserMember)

                Dim parserMember As QueryTableParserMember
                parserMember = CType(DrillDown.Tag, QueryTableParserMember)

                If (mvarQueryInternalBase IsNot Nothing) Then mvarQueryInternalBase = Nothing
                ' Parsed table members are recorded as DrillUpTableMember, while ADOMD cell
                ' members below keep the DrillUpMember type.
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillUpTableMember)
                mvarQueryInternalBase.ShortName = parserMember.Caption
                mvarQueryInternalBase.ItemUniqueName = parserMember.UniqueName
                mvarQueryInternalBase.FriendlyName = "DU Member ( " & mvarQueryInternalBase.ShortName & " )"

                ' Rows use QueryAxisObjects(1) and columns use QueryAxisObjects(0). Any other axis
                ' value builds no query.
                Select Case parserMember.TableAxisIndex
                    Case TableAxisIndexEnum.Rows ' Drill Up member on Rows
                        Dim rowDimensions As CPStrings = New CPStrings()
                        ' The number of dimensions extracted for the axis is passed to
                        ' GetDrillUpMemberString together with the hierarchy and member names.
                        executingTable.ExtractRowDimensions(rowDimensions, True)
                        strDrillUpMember = executingTable.QueryAxisObjects(1).GetDrillUpMemberString(parserMember.HierarchyUniqueName, parserMember.UniqueName, rowDimensions.Count)
                        ' GetInsertDimensionMdx rebuilds the full query and places the drill-up
                        ' member string on the same axis, using the member's hierarchy.
                        strExecuteQuery = executingTable.GetInsertDimensionMdx(parserMember.Level.Heirarchy, rowDimensions, strDrillUpMember, "", TableAxisIndexEnum.Rows, True, True)
                    Case TableAxisIndexEnum.Columns ' Drill Up member on Columns
                        Dim columnDimensions As CPStrings = New CPStrings()
                        executingTable.ExtractColumnDimensions(columnDimensions, True)
                        strDrillUpMember = executingTable.QueryAxisObjects(0).GetDrillUpMemberString(parserMember.HierarchyUniqueName, parserMember.UniqueName, columnDimensions.Count)
                        strExecuteQuery = executingTable.GetInsertDimensionMdx(parserMember.Level.Heirarchy, columnDimensions, strDrillUpMember, "", TableAxisIndexEnum.Columns, True, True)
                End Select

            ' For an ADOMD cell member, the hierarchy is found through the cube level that matches
            ' the member's LevelName.
            Case DrillDown.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)

                Dim cellMember As Microsoft.AnalysisServices.AdomdClient.Member
                cellMember = CType(DrillDown.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                If (mvarQueryInternalBase IsNot Nothing) Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillUpMember)
                mvarQueryInternalBase.ShortName = cellMember.Caption
                mvarQueryInternalBase.ItemUniqueName = cellMember.UniqueName
                mvarQueryInternalBase.FriendlyName = "DU Member ( " & mvarQueryInternalBase.ShortName & " )"

                Dim memberLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                memberLevel = mvarCurrentCube.LevelFromUniqueName(cellMember.LevelName)
                ' If the level is not found, the handler exits before any query runs.
                ' mvarQueryInternalBase has already been replaced by then.
                If memberLevel Is Nothing Then
                    Exit Sub
                End If

                ' GetTableAxisIndex decides whether the cell member sits on rows or columns, and
                ' so which axis object and extraction method are used.
                Select Case GetTableAxisIndex(cellMember)
                    Case TableAxisIndexEnum.Rows ' Drill Up member on Rows
                        Dim rowDimensions As CPStrings = New CPStrings()
                        executingTable.ExtractRowDimensions(rowDimensions, True)
                        strDrillUpMember = executingTable.QueryAxisObjects(1).GetDrillUpMemberString(memberLevel.Heirarchy.UniqueName, cellMember.UniqueName, rowDimensions.Count)
                        strExecuteQuery = executingTable.GetInsertDimensionMdx(memberLevel.Heirarchy, rowDimensions, strDrillUpMember, "", TableAxisIndexEnum.Rows, True, True)
                    Case TableAxisIndexEnum.Columns ' Drill Up member on Columns
                        Dim columnDimensions As CPStrings = New CPStrings()
                        executingTable.ExtractColumnDimensions(columnDimensions, True)
                        strDrillUpMember = executingTable.QueryAxisObjects(0).GetDrillUpMemberString(memberLevel.Heirarchy.UniqueName, cellMember.UniqueName, columnDimensions.Count)
                        strExecuteQuery = executingTable.GetInsertDimensionMdx(memberLevel.Heirarchy, columnDimensions, strDrillUpMember, "", TableAxisIndexEnum.Columns, True, True)
                End Select

        End Select

        ' The CELL PROPERTIES clause is appended after two line breaks, and only when a query was
        ' built and the table has a non-empty clause.
        If Not String.IsNullOrEmpty(strExecuteQuery) Then
            If executingTable.CellPropertiesClause <> "" Then
                strExecuteQuery = strExecuteQuery & vbCrLf & vbCrLf & "CELL PROPERTIES" & vbCrLf & executingTable.CellPropertiesClause
            End If
        End If

        ' With the flag on and operations present, the drill MDX (including its cell properties)
        ' becomes the new stored base. It is stored in both the style value and the field before
        ' being extended, so the next drill rebuilds from it.
        If TestingMod_SumAndAverage = True Then
            If (executingTable.TableOperationsList.Count > 0) Then
                IQueryTableStyle.SetValue("TableOperationsBaseMDX", strExecuteQuery)
                TableOperationsBaseMDX = strExecuteQuery

                strExecuteQuery = AdditionalRowsAndColumnsCalculation(sender, e, executingTable, strExecuteQuery)
            End If
        End If

        ' Runs even when strExecuteQuery is empty, for example when the Tag type or the axis
        ' matched no case.
        LetsExecute(strExecuteQuery)

    End Sub

    ''' <summary>
    ''' Shows a dialog listing the tagged members that have children, then drills down each checked
    ''' member in turn. Every drill is built on a clone of the previous result, so the final MDX
    ''' contains all the chosen drills.
    ''' </summary>
    Protected Overrides Sub DrillDownSetMoreOptions(ByVal sender As Object, ByVal e As EventArgs)

        Dim strExecuteQuery As String = ""
        If (sender Is Nothing) Then
            Exit Sub
        End If

        ' Checks whether the sender is really Toolstripmenuitem
        If (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False) Then
            Exit Sub
        End If

        Dim DrillDown As System.Windows.Forms.ToolStripMenuItem
        DrillDown = sender

        If (DrillDown Is Nothing) Then
            Exit Sub
        End If

        If (DrillDown.Tag Is Nothing) Then
            Exit Sub
        End If

        If (mvarQueryInternalBase IsNot Nothing) Then mvarQueryInternalBase = Nothing
        ' The history entry starts with empty names. ShortName and ItemUniqueName then build up a
        ' comma-separated list, one entry per checked member.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillDownMulti)

        Dim executingTable As QueryTableResult

        ' Rebuilds the working table from the saved base MDX, using the same rule and measure
        ' filter as the drill-up handler.
        If (QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX"))) Then

            Dim TempExecuteQuery As String
            TempExecuteQuery = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")

            executingTable = New QueryTableResult(QueryTableResult.SelectedCube, TempExecuteQuery, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            executingTable.DisplayMode = QueryTableResult.DisplayMode
            executingTable.TableOperationsList = QueryTableResult.TableOperationsList

            Try
                For Each measure As QueryMeasure In QueryTableResult.QueryMeasures
                    If measure.MeasureCaption.Contains(SUMA_STRING) = False AndAlso measure.MeasureCaption.Contains(AVG_STRING) = False Then
                        executingTable.QueryMeasures.Add(measure)
                    End If
                Next
            Catch ex As Exception
            End Try
        Else
            executingTable = Me.QueryTableResult
        End If

        Select Case True

            ' The Tag holds a collection of parsed table members; the case below handles a
            ' collection of ADOMD cell members instead.
            Case DrillDown.Tag.GetType Is GetType(QueryTableParserMembers)

                Dim drillMembers As QueryTableParserMembers
                drillMembers = CType(DrillDown.Tag, QueryTableParserMembers)

                ' ======================================================
                ' BLOCK TO PUT ALL POSSIBLE COMMON INITIALIZATIONS
                ' ======================================================
                Dim l As DialogMultipleDrillSelect
                l = New DialogMultipleDrillSelect()
                l.ListViewControl.SmallImageList = ImageList16Olap
                l.ImageList16 = ImageList16
                l.ImageList16Olap = ImageList16Olap
                l.SetButtonIcons()

                Dim n As ListViewItem
                Dim t As QueryTableParserMember
                For Each t In drillMembers
                    ' Only members with at least one child are offered, so the dialog can list
                    ' fewer members than the Tag holds, or none.
                    If t.ChildCount > 0 Then
                        n = New ListViewItem
                        n.Text = t.Caption
                        n.ImageIndex = 69
                        n.Tag = t
                        l.AddItem(n)
                    End If
                Next

                ' The dialog is modal, so the checked items are read only after it closes.
                l.ShowDialog(Me)

                If l.DialogOk = True Then

                    ' Stays Nothing until the first checked item is processed. After that, each
                    ' later drill is generated from the clone produced by the previous one.
                    Dim executingTable2 As QueryTableResult = Nothing

                    ' Example: with A and B checked, the first pass builds MDX1 from
                    ' executingTable and clones it. The second pass builds MDX2 from that clone,
                    ' so strExecuteQuery ends as MDX2 with both drills applied.
                    For Each n In l.ListViewControl.Items
                        If (n.Checked = True) Then

                            t = CType(n.Tag, QueryTableParserMember)
                            If (executingTable2 Is Nothing) Then
                                ' =====================================
                                strExecuteQuery = executingTable.QueryDrillDown.GetDrillDownSetMDX(New TableMember(t), False)
                                ' =====================================
                                executingTable2 = executingTable.Clone(strExecuteQuery, True)
                            Else
                                ' =====================================
                                strExecuteQuery = executingTable2.QueryDrillDown.GetDrillDownSetMDX(New TableMember(t), False)
                                ' =====================================
                                executingTable2 = executingTable2.Clone(strExecuteQuery, True)
                            End If

                            ' Captions are joined with commas. Checking A then B gives "A" after
                            ' the first pass and "A,B" after the second.
                            If mvarQueryInternalBase.ShortName = "" Then
                                mvarQueryInternalBase.ShortName = t.Caption
                            Else
                                mvarQueryInternalBase.ShortName &= "," & t.Caption
                            End If
                            If mvarQueryInternalBase.ItemUniqueName = "" Then
                                mvarQueryInternalBase.ItemUniqueName = t.UniqueName
                            Else
                                mvarQueryInternalBase.ItemUniqueName &= "," & t.UniqueName
                            End If

                            ' FriendlyName is rebuilt on every checked item, so its final value
                            ' lists all chosen captions.
                            mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_SET & " " & My.Resources.CubePlayerLocalization.MORE & "(" & mvarQueryInternalBase.ShortName & " )"

                        End If
                    Next
                End If
                ' The dialog is closed and disposed whether the user confirmed or cancelled it.
                l.Close()
                l.Dispose()
                l = Nothing

            ' Same flow as above, but each ADOMD member is wrapped in a TableMember together with
            ' its parent level from the cube and its table axis.
            Case DrillDown.Tag.GetType Is GetType(QueryAdomdCellMembers)

                Dim drillMembers As QueryAdomdCellMembers
                drillMembers = CType(DrillDown.Tag, QueryAdomdCellMembers)

                ' ======================================================
                ' BLOCK TO PUT ALL POSSIBLE COMMON INITIALIZATIONS
                ' ======================================================
                Dim l As DialogMultipleDrillSelect
                l = New DialogMultipleDrillSelect()
                l.ListViewControl.SmallImageList = ImageList16Olap
                l.ImageList16 = ImageList16
                l.ImageList16Olap = ImageList16Olap
                l.SetButtonIcons()

                Dim n As ListViewItem
                Dim t As Microsoft.AnalysisServices.AdomdClient.Member
                For Each t In drillMembers
                    ' As above, only ADOMD members with children are listed for selection.
                    If t.ChildCount > 0 Then
                        n = New ListViewItem
                        n.Text = t.Caption
                        n.ImageIndex = 69
                        n.Tag = t
                        l.AddItem(n)
                    End If
                Next

                l.ShowDialog(Me)

                If l.DialogOk = True Then

                    Dim executingTable2 As QueryTableResult = Nothing

                    For Each n In l.ListViewControl.Items
                        If (n.Checked = True) Then

                            t = CType(n.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                            ' The first checked member is drilled on executingTable and later ones
                            ' on the running clone, so the drills build on one another as in the
                            ' parsed-member case.
                            If (executingTable2 Is Nothing) Then
                                ' =====================================
                                strExecuteQuery = executingTable.QueryDrillDown.GetDrillDownSetMDX(New TableMember(t, mvarCurrentCube.GetParentLevel(t), GetTableAxisIndex(t)), False)
                                ' =====================================
                                executingTable2 = executingTable.Clone(strExecuteQuery, True)
                            Else
                                ' =====================================
                                strExecuteQuery = executingTable2.QueryDrillDown.GetDrillDownSetMDX(New TableMember(t, mvarCurrentCube.GetParentLevel(t), GetTableAxisIndex(t)), False)
                                ' =====================================
                                executingTable2 = executingTable2.Clone(strExecuteQuery, True)
                            End If

                            If mvarQueryInternalBase.ShortName = "" Then
                                mvarQueryInternalBase.ShortName = t.Caption
                            Else
                                mvarQueryInternalBase.ShortName &= "," & t.Caption
                            End If
                            If mvarQueryInternalBase.ItemUniqueName = "" Then
                                mvarQueryInternalBase.ItemUniqueName = t.UniqueName
                            Else
                                mvarQueryInternalBase.ItemUniqueName &= "," & t.UniqueName
                            End If

                            mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.Z0007_SET & " " & My.Resources.CubePlayerLocalization.MORE & "(" & mvarQueryInternalBase.ShortName & ")"

                        End If
                    Next
                End If
                ' Closed and disposed on both the OK and cancel paths.
                l.Close()
                l.Dispose()
                l = Nothing

        End Select

        ' In this branch an empty query ends the handler before the stored base MDX is
        ' overwritten, for example after a cancelled dialog or with nothing checked. Outside this
        ' branch, an empty query still reaches LetsExecute.
        If TestingMod_SumAndAverage = True Then
            If (executingTable.TableOperationsList.Count > 0) Then
                If String.IsNullOrEmpty(strExecuteQuery) Then
                    Exit Sub
                End If
                IQueryTableStyle.SetValue("TableOperationsBaseMDX", strExecuteQuery)
                TableOperationsBaseMDX = strExecuteQuery

                ' The stored base keeps the plain drill MDX, while the query that is executed
                ' carries the extra rows and columns from AdditionalRowsAndColumnsCalculation.
                strExecuteQuery = AdditionalRowsAndColumnsCalculation(sender, e, executingTable, strExecuteQuery)
            End If
        End If

        ' Executes the final chained drill-down query, or the extended version of it when the
        ' branch above applied.
        LetsExecute(strExecuteQuery)


    End Sub

End Class
End Namespace
#End If
