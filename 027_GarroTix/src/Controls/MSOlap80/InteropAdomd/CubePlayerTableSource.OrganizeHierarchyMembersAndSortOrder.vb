' Handles two table-result menu actions on a hierarchy: reorganizing its members and setting its
' sort order with user groups. Both actions check that the query result, its cell set and the
' current cube exist. They then pull the hierarchy's members from the current result, from
' cell-set members or parser members depending on DisplayMode, and pass them to a modal dialog
' before reading its output. Organize builds new MDX for the axis the hierarchy sits on, records a
' QueryHistory entry in mvarQueryInternalBase and runs the query through ExecuteInternalQuery.
' Sort order runs no query: it stores group settings in QueryTableResult and IQueryTableStyle,
' adds, removes or re-merges fixed grid columns in place, and then refreshes the mini graphs.
Imports System.Data.SqlClient
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.Definitions
Imports GarroTix.WinForms

Imports GarroTix.Strings
Imports GarroTix.Common.Tooltips
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common.Errors
Imports GarroTix.Synchronization

Imports C1.Win.C1Preview
Imports System.Drawing.Printing
Imports GarroTix.Orion.Core
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsing
Imports GarroTix.Constants.MSOlap80.AdomdInterop
Imports GarroTix.Common.DockingManager
Imports GarroTix.MiniGraph
Imports GarroTix.CP3.Expressions
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Is Fired from Organize Members  menu and Organize Members in Table Result Properties
    ''' Organizes Members of a Dimension in Rows or Columns 
    ''' based on the result of dialog DialogOrganizeDimensionMembers
    ''' </summary>
    ''' <param name="MyHeirarchy">Mandatory:Needed to Getting the Members</param>
    Public Overrides Sub OnMenuOrganizeMembers(ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)

        ' Feature gate checked first. When the option is off, the user gets the edition message
        ' for the "DE" and "SE" editions and the protection message for any other edition, and no
        ' dialog opens.
        If Not QueryTableResult.bOrganizeMembers_QTR Then
            If CPEdition1 = "DE" Or CPEdition1 = "SE" Then
                MessageEditionRestriction()
            Else
                MessageProtectionRestriction()
            End If

            Exit Sub
        End If

        If QueryTableResult Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub
        If mvarCurrentCube Is Nothing Then Exit Sub

        ' Only one of the two member collections gets filled, chosen by DisplayMode below.
        ' pAxisIndex starts at -1, the value tested after extraction to detect a hierarchy found
        ' on neither axis.
        Dim wParserMembers As QueryTableParserMembers = Nothing
        Dim wAdomdCellMembers As QueryAdomdCellMembers = Nothing
        Dim pAxisIndex As TableAxisIndexEnum = -1

        ' Simple and Partial modes read members from the cell set, and Full reads parsed members.
        ' Any other DisplayMode fills neither collection, so the method leaves at the next check.
        Select Case DisplayMode
            Case DisplayModeEnum.DisplayMode_Simple, DisplayModeEnum.DisplayMode_Partial
                'select from AdomdCellMembers
                QueryTableResult.ExtractDimensionMembers(MyHeirarchy, wAdomdCellMembers, pAxisIndex, True)
            Case DisplayModeEnum.Full
                'select from ParserMembers
                QueryTableResult.ExtractDimensionMembers(MyHeirarchy, wParserMembers, pAxisIndex, True)
        End Select

        ' Exits when neither collection was filled, when the filled one is empty, or when no axis
        ' was resolved, so the dialog never opens with nothing to show.
        If wParserMembers Is Nothing And wAdomdCellMembers Is Nothing Then Exit Sub
        If Not wParserMembers Is Nothing Then
            If wParserMembers.Count <= 0 Then Exit Sub
        End If
        If Not wAdomdCellMembers Is Nothing Then
            If wAdomdCellMembers.Count <= 0 Then Exit Sub
        End If
        If pAxisIndex = -1 Then Exit Sub

        Dim wMdxCommand As String = ""
        Dim varWithMemberExpression As String = ""

        'Show the dialog DialogOrganizeDimensionMembers
        Dim wDialog As DialogOrganizeDimensionMembers = New DialogOrganizeDimensionMembers(MyHeirarchy)
        wDialog.ImageList16 = ImageList16
        wDialog.ImageList16Olap = ImageList16Olap
        'Get The images for the buttons
        wDialog.SetButtonIcons()
        'Get The Members of the Dimension
        Dim varPositive As Boolean = True
        ' Comparing True with the Not-Is-Nothing test is the same as testing that the collection
        ' exists, so parser members win when both are set. In Simple mode only wAdomdCellMembers
        ' is set, and the ElseIf branch assigns it.
        If varPositive = (Not wParserMembers Is Nothing) Then
            wDialog.Members = wParserMembers
        ElseIf varPositive = (Not wAdomdCellMembers Is Nothing) Then
            wDialog.Members = wAdomdCellMembers
        End If
        ' The dialog receives the current WITH clause and may return an edited one, which is then
        ' passed to GetInsertDimensionMdx together with the dialog's member MDX.
        wDialog.WithMemberExpression = QueryTableResult.WithClause
        wDialog.ShowDialog(Me.ParentForm)
        ' On cancel wMdxCommand stays empty, so no new MDX is built and no query runs, but a new
        ' history entry is still assigned below.
        If wDialog.DialogOk Then
            wMdxCommand = wDialog.MdxCommand
            varWithMemberExpression = wDialog.WithMemberExpression
        End If

        ' The dialog's results are copied into locals above before it is closed and disposed here.
        wDialog.Close()
        wDialog.Dispose()
        wDialog = Nothing

        Dim varMdxCommand As String = ""
        Dim varWithMemberExpressionPositive As String = ""

        If Not wMdxCommand = "" Then
            varPositive = True

            ' Both member sources lead to the same calls: the axis index picks whether the column
            ' or the row dimension list is collected and rebuilt around the dialog's member set.
            If varPositive = (Not wParserMembers Is Nothing) Then
                Select Case pAxisIndex
                    Case TableAxisIndexEnum.eColumn
                        Dim obj1 As New GarroTix.Strings.CPStrings
                        QueryTableResult.ExtractColumnDimensions(obj1, True)
                        varMdxCommand = QueryTableResult.GetInsertDimensionMdx(MyHeirarchy, obj1, wMdxCommand, varWithMemberExpression, TableAxisIndexEnum.eColumn, True, True)

                    Case TableAxisIndexEnum.eRow
                        Dim obj2 As New GarroTix.Strings.CPStrings
                        QueryTableResult.ExtractRowDimensions(obj2, True)
                        varMdxCommand = QueryTableResult.GetInsertDimensionMdx(MyHeirarchy, obj2, wMdxCommand, varWithMemberExpression, TableAxisIndexEnum.eRow, True, True)

                End Select
            ElseIf varPositive = (Not wAdomdCellMembers Is Nothing) Then

                Select Case pAxisIndex
                    Case TableAxisIndexEnum.eColumn
                        Dim obj3 As New GarroTix.Strings.CPStrings
                        QueryTableResult.ExtractColumnDimensions(obj3, True)
                        varMdxCommand = QueryTableResult.GetInsertDimensionMdx(MyHeirarchy, obj3, wMdxCommand, varWithMemberExpression, TableAxisIndexEnum.eColumn, True, True)

                    Case TableAxisIndexEnum.eRow
                        Dim obj4 As New GarroTix.Strings.CPStrings
                        QueryTableResult.ExtractRowDimensions(obj4, True)
                        varMdxCommand = QueryTableResult.GetInsertDimensionMdx(MyHeirarchy, obj4, wMdxCommand, varWithMemberExpression, TableAxisIndexEnum.eRow, True, True)

                End Select
            End If

            ' The CELL PROPERTIES clause is appended only after optimization, separated by a blank
            ' line, so the optimizer only ever sees the axis and WITH parts.
            varMdxCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(varMdxCommand)
            If Not QueryTableResult.CellPropertiesClause = "" Then varMdxCommand &= ControlChars.CrLf & ControlChars.CrLf & "CELL PROPERTIES" & ControlChars.CrLf & QueryTableResult.CellPropertiesClause

        End If

        ' The history entry is created under the parent of mvarQueryHistories with the
        ' eOrganizeMembers kind. Its names are set only when the hierarchy's unique name differs
        ' from its dimension's. For example, dimension Name "Time" and hierarchy Name "Fiscal"
        ' give ShortName "Time.Fiscal" and FriendlyName "AddRemove Members ( Time.Fiscal )".
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.eOrganizeMembers)
        If Not (CType(MyHeirarchy.Dimension, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName = CType(MyHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName) Then
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName = CType(MyHeirarchy.Dimension, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name & "." & CType(MyHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).Name
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemUniqueName = CType(MyHeirarchy.Dimension, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName & "." & CType(MyHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
            CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).FriendlyName = "AddRemove Members ( " & CType(mvarQueryInternalBase, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ShortName & " )"
        End If
        ' The internal query runs only when MDX was built, which means the dialog returned a
        ' command.
        If Not varMdxCommand = "" Then ExecuteInternalQuery(varMdxCommand, False)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Menu handler whose sender must be exactly a ToolStripMenuItem, and the type comparison
    ''' rejects derived types. A Tag holding a Heirarchy is used as is, while a Dimension Tag yields
    ''' that dimension's first hierarchy.
    ''' </summary>
    Private Sub OnMenu_SortOrder(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then Exit Sub
        If Not sender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub
        If CType(sender, ToolStripMenuItem).Tag Is Nothing Then Exit Sub

        Dim pHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing
        Dim toolstripmenuitem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If toolstripmenuitem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
            pHeirarchy = CType(toolstripmenuitem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        ElseIf toolstripmenuitem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) Then

            pHeirarchy = CType(toolstripmenuitem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).Heirarchies(0)
        End If
        Dim varNumberOfGroups As Integer = 0

        Dim varDoWeHaveGroups1 As Boolean = False
        Dim ChangedShowRowNumbers As Boolean = False

        'Is dimiension already sorted
        Dim varHasDimensionAlreadyOrderExpression As Boolean

        ' pHeirarchy stays Nothing when the Tag is neither type, and the handler then ends here.
        If pHeirarchy Is Nothing Then Exit Sub
        If QueryTableResult Is Nothing Then Exit Sub
        If QueryTableResult.CellSet Is Nothing Then Exit Sub
        If mvarCurrentCube Is Nothing Then Exit Sub

        Dim wParserMembers As QueryTableParserMembers = Nothing
        Dim wAdomdCellMembers As QueryAdomdCellMembers = Nothing
        Dim pAxisIndex As TableAxisIndexEnum = -1

        Dim _stringsCol As CPStrings = New CPStrings
        Dim _stringsRow As CPStrings = New CPStrings

        QueryTableResult.ExtractColumnDimensions(_stringsCol, True)
        QueryTableResult.ExtractRowDimensions(_stringsRow, True)

        varHasDimensionAlreadyOrderExpression = False

        Select Case DisplayMode
            Case DisplayModeEnum.DisplayMode_Simple, DisplayModeEnum.DisplayMode_Partial
                'select from AdomdCellMembers
                QueryTableResult.ExtractDimensionMembers(pHeirarchy, wAdomdCellMembers, pAxisIndex, True)
            Case DisplayModeEnum.Full
                'select from ParserMembers
                QueryTableResult.ExtractDimensionMembers(pHeirarchy, wParserMembers, pAxisIndex, True)
        End Select

        If wParserMembers Is Nothing And wAdomdCellMembers Is Nothing Then Exit Sub
        If Not wParserMembers Is Nothing Then
            If wParserMembers.Count <= 0 Then Exit Sub
        End If
        If Not wAdomdCellMembers Is Nothing Then
            If wAdomdCellMembers.Count <= 0 Then Exit Sub
        End If
        If pAxisIndex = -1 Then Exit Sub

        Dim wMdxCommand As String = ""
        Dim varWithMemberExpression As String = ""

        'Show the dialog Dialog_SortOrder
        Dim varDialog As Dialog_SortOrder = New Dialog_SortOrder(pHeirarchy, 0)
        varDialog.ImageList16 = ImageList16
        varDialog.ImageList16Olap = ImageList16Olap
        varDialog.mvarIConfiguration = IQueryTableStyle

        varDialog.DoWeHaveGroups = QueryTableResult.DoIHaveUserGroups
        varDialog.GroupsName = QueryTableResult.UserGroupsName
        varDoWeHaveGroups1 = QueryTableResult.DoIHaveUserGroups

        'Get The images for the buttons
        varDialog.SetButtonIcons()
        'Get The Members of the Dimension
        Dim varPositive As Boolean = True
        If varPositive = (Not wParserMembers Is Nothing) Then
            varDialog.Members = wParserMembers
        ElseIf varPositive = (Not wAdomdCellMembers Is Nothing) Then
            varDialog.Members = wAdomdCellMembers
        End If
        varDialog.WithMemberExpression = QueryTableResult.WithClause
        varDialog.ShowDialog(Me.ParentForm)
        ' Brings this control back to the front after the modal dialog closes.
        Me.BringToFront()

        If varDialog.DialogOk Then
            wMdxCommand = varDialog.MdxCommand
            varWithMemberExpression = varDialog.WithMemberExpression
            ' ChangedShowRowNumbers takes the new group flag, so it is True only when the dialog
            ' was accepted and groups are now on. varNumberOfGroups keeps its initial 0 on cancel.
            varNumberOfGroups = varDialog.BrojGrupe

            QueryTableResult.DoIHaveUserGroups = varDialog.DoWeHaveGroups
            QueryTableResult.UserGroupsName = varDialog.GroupsName
            ChangedShowRowNumbers = QueryTableResult.DoIHaveUserGroups

        End If

        varDialog.Close()
        varDialog.Dispose()
        varDialog = Nothing

        ' These values are written even on cancel, when they are simply the unchanged current
        ' ones. UserGroupsHierarchy, however, is always set to this hierarchy.
        IQueryTableStyle.SetValue("DoIHaveUserGroups", QueryTableResult.DoIHaveUserGroups)
        IQueryTableStyle.SetValue("UserGroupsName", QueryTableResult.UserGroupsName)

        IQueryTableStyle.SetValue("UserGroupsCollection", QueryTableResult.UserGroupsCollection)

        QueryTableResult.UserGroupsHierarchy = CType(pHeirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName
        IQueryTableStyle.SetValue("UserGroupsHierarchy", QueryTableResult.UserGroupsHierarchy)

        ' With groups on, the dialog's MdxCommand is split on ",|" and each non-empty piece
        ' becomes a key mapped to the group number as text. For example, "A,|B,|" with 2 gives
        ' A→"2" and B→"2". An existing key is removed and re-added, so the newest number replaces
        ' the old one.
        If ChangedShowRowNumbers = True And varNumberOfGroups > -1 Then
            Dim _varGroup = Split(wMdxCommand, ",|")
            If _varGroup.Length > 0 Then
                For Each _varG As String In _varGroup
                    If Not String.IsNullOrEmpty(_varG) Then
                        If Not QueryTableResult.UserGroupsCollection.ContainsKey(_varG) Then
                            QueryTableResult.UserGroupsCollection.Add(_varG, varNumberOfGroups.ToString)
                        Else
                            QueryTableResult.UserGroupsCollection.Remove(_varG)
                            QueryTableResult.UserGroupsCollection.Add(_varG, varNumberOfGroups.ToString)
                        End If
                    End If
                Next

            End If
            IQueryTableStyle.SetValue("UserGroupsCollection", QueryTableResult.UserGroupsCollection)
        End If

        Dim varMDX As String = ""
        Dim varWithClause As String = ""

        ' Four cases come from the old and new group state. Groups before and after re-finalize
        ' the grid and re-merge. Groups before but not after remove the group column. Groups only
        ' after insert a new fixed column. No groups in either state leave the layout untouched.
        If varDoWeHaveGroups1 Then

            'merge fixed rows

            If ChangedShowRowNumbers = True Then
                GridQueryControl.BeginUpdate()

                Dim j As Integer = 0
                ' Re-finalizing the result redraws the fixed area. Column 0 is then resized, and
                ' merging is enabled on every fixed column and on each summary row.
                QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)
                GridQueryControl.AutoSizeCol(j)
                For m As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                    GridQueryControl.Cols(m).AllowMerging = True
                Next

                If Not ResultsMode = GridResultsModeEnum.eCompactReport Then
                    For k As Integer = 0 To QueryTableResult.SumRowCount - 1
                        ' Summary rows follow the fixed and data rows. For example, FixedRowCount
                        ' 2, RowCount 10 and SumRowCount 2 give rows 12 and 13. These rows are
                        ' skipped in compact report mode.
                        GridQueryControl.Rows(QueryTableResult.FixedRowCount + QueryTableResult.RowCount + k).AllowMerging = True
                    Next
                End If

                GridQueryControl.EndUpdate()
            Else
                'Row Num not selected
                For k As Integer = 0 To QueryTableResult.FixedColumnCount
                    ' The group header column is found by the "UGRH" string stored as user data in
                    ' the last fixed row. Removing it also lowers the frozen column count and
                    ' FixedColumnCount so they match the grid again.
                    If Not GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, k) Is Nothing Then
                        If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, k).GetType Is GetType(String) Then
                            If CType(GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, k), String) = "UGRH" Then
                                GridQueryControl.Cols.Remove(k)
                                ' Frozen is decremented only when it is positive, so it never
                                ' drops below zero.
                                If GridQueryControl.Cols.Frozen > 0 Then
                                    GridQueryControl.Cols.Frozen -= 1
                                End If
                                QueryTableResult.FixedColumnCount -= 1
                            End If
                        End If
                    End If
                Next
            End If
        Else
            If ChangedShowRowNumbers = True Then
                GridQueryControl.BeginUpdate()

                Dim y As Integer = 0
                ' The new group column goes after the row-number column when one exists. For
                ' example, with row numbers it is inserted at index 1 and the row-number column
                ' stays at 0.
                If QueryTableResult.DoIHaveRowNumbers = True Then y = 1

                GridQueryControl.Cols.Insert(y)
                ' FixedColumnCount and Frozen are raised before finalizing so that the inserted
                ' column is treated as part of the fixed area.
                QueryTableResult.FixedColumnCount += 1

                If GridQueryControl.Cols.Frozen > 0 Then
                    GridQueryControl.Cols.Frozen += 1
                End If

                QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)
                GridQueryControl.AutoSizeCol(y)
                For m As Integer = 0 To QueryTableResult.FixedColumnCount - 1
                    GridQueryControl.Cols(m).AllowMerging = True
                Next

                If Not ResultsMode = GridResultsModeEnum.eCompactReport Then
                    For k As Integer = 0 To QueryTableResult.SumRowCount - 1
                        GridQueryControl.Rows(QueryTableResult.FixedRowCount + QueryTableResult.RowCount + k).AllowMerging = True
                    Next
                End If

                GridQueryControl.EndUpdate()
            End If
        End If

        ' Mini graphs are re-applied after the layout change, using the Display configuration of
        ' each measure that has one.
        If varMiniGraph.Active Then
            Dim pconfigurations As New List(Of IMiniGraphConfiguration)
            For Each pMeasure As QueryMeasure In QueryTableResult.QueryMeasures
                If Not pMeasure.Display Is Nothing Then pconfigurations.Add(pMeasure.Display)
            Next
            SetMiniGraph(pconfigurations, False)
        End If

    End Sub

End Class
End Namespace
