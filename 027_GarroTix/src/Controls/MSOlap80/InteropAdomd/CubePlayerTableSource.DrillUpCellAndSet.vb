' Handles the drill-up menu commands of the cube table view: each handler builds an MDX query from
' the clicked menu item's Tag and passes it to LetsExecute. Both handlers first choose a working
' QueryTableResult. When table operations exist and a base MDX is stored under
' "TableOperationsBaseMDX", they rebuild a result from that text and leave out the sum and average
' measures; otherwise they use the current result as is. Each handler replaces
' mvarQueryInternalBase with a new QueryHistory entry and appends the CELL PROPERTIES clause when
' one is set. When TestingMod_SumAndAverage is on and table operations exist, each stores the
' plain MDX as the new base and layers AdditionalRowsAndColumnsCalculation on top before
' executing.
Imports GarroTix.Controls.MSOlap80.InteropAdomd.TableSourceSettingsBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QuerySolution
Imports GarroTix.Common.UBase.CPString
Imports GarroTix.Common.Definitions

Imports GarroTix.Utility
Imports GarroTix.Common.Tooltips
Imports GarroTix.WinForms.formsMethods


Imports GarroTix.CP3.Expressions

Imports System.Drawing
Imports System.Windows.Forms

Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

#Region " SORT STRING HELPERS "

#Region " STRING VARIABLES "
#End Region

#End Region

#Region " TESTING MODE VARS "

#End Region

#Region " DRILL UP "

#Region " EVENTS  "

    ''' <summary>
    ''' Drills up from a single table cell: the Tag lists the cell's row and column members, and
    ''' each one becomes a drill-up expression for its own axis. A Tag that is neither
    ''' QueryTableParserMembers nor QueryAdomdCellMembers matches no case, so the query text reaches
    ''' LetsExecute still empty.
    ''' </summary>
    Protected Overrides Sub DrillUpOnCell(ByVal sender As Object, ByVal e As System.EventArgs)

        If sender Is Nothing Then Exit Sub
        ' The exact type is compared with Is, so a class derived from ToolStripMenuItem is
        ' rejected here as well.
        If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub

        Dim sDrillUpStr As String = ""

        Dim cmbParallerCommand As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        If cmbParallerCommand Is Nothing Then Exit Sub
        If cmbParallerCommand.Tag Is Nothing Then Exit Sub

        ' StartPoint collects the row-axis expressions and EndPoint the column-axis ones; which of
        ' them end up non-empty decides which GetInsertDimensionMdx overload is called further
        ' down.
        Dim StartPoint As New GarroTix.Strings.CPStrings
        Dim EndPoint As New GarroTix.Strings.CPStrings

        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
        ' A new history entry is created on every click. The member loops below fill in its
        ' ShortName, ItemUniqueName and FriendlyName, and they do so only for members that can
        ' actually move up a level.
        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillUp_Cell)

        Dim mdxBASE As String
        Dim _QueryResult As QueryTableResult
        ' A stored base MDX means the shown table already carries calculated rows or columns from
        ' table operations, so the drill is built from the query as it stood before them.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            mdxBASE = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            ' The rebuilt result keeps the current cube, row and column hierarchies, display mode
            ' and table operations list, but starts from the stored base MDX.
            _QueryResult = New QueryTableResult(QueryTableResult.SelectedCube, mdxBASE, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            _QueryResult.DisplayMode = QueryTableResult.DisplayMode
            _QueryResult.TableOperationsList = QueryTableResult.TableOperationsList
            ' Any exception while copying measures is swallowed, so the rebuilt result keeps only
            ' the measures copied before the failure.
            Try
                For Each m As QueryMeasure In QueryTableResult.QueryMeasures
                    ' Only measures whose caption contains neither SUMA_STRING nor AVG_STRING are
                    ' copied. For example, captions "Sales" and "Sales " & SUMA_STRING leave just
                    ' "Sales".
                    If Not (m.MeasureCaption.Contains(SUMA_STRING) OrElse m.MeasureCaption.Contains(AVG_STRING)) Then
                        _QueryResult.QueryMeasures.Add(m)
                    End If
                Next
            Catch ex As Exception
            End Try
        Else
            ' With no stored base, _QueryResult is the same object as QueryTableResult, not a
            ' copy.
            _QueryResult = QueryTableResult
        End If

        Dim rowHierarhySet As String = ""

        ' Select Case True runs the first branch whose type test is true, and each test needs an
        ' exact type match with the Tag.
        Select Case True
            Case (cmbParallerCommand.Tag.GetType Is GetType(QueryTableParserMembers))
                Dim _PrEXIST As Boolean = False
                Dim _PrEXIST_COLS As Boolean = False

                Dim member As QueryTableParserMember
                Dim cmbTags As QueryTableParserMembers = DirectCast(cmbParallerCommand.Tag, QueryTableParserMembers)
                ' This first pass only records which axes occur. TableAxisIndex 0 sets the column
                ' flag and 1 sets the row flag, and these match the Columns and Rows tests used
                ' later.
                For Each member In cmbTags
                    Select Case member.TableAxisIndex
                        Case 0 : _PrEXIST_COLS = True
                        Case 1 : _PrEXIST = True
                    End Select
                Next

                For Each member In cmbTags
                    sDrillUpStr = ""
                    ' A member below the top level (LevelDepth > 0) becomes "<UniqueName>.Parent",
                    ' e.g. "[Geo].[City].&[X]" gives "[Geo].[City].&[X].Parent". A top-level
                    ' member has no parent, so it takes its axis's current extract string for its
                    ' hierarchy instead.
                    If member.LevelDepth > 0 Then
                        If mvarQueryInternalBase.ShortName = "" Then
                            mvarQueryInternalBase.ShortName = member.Caption
                        Else
                            mvarQueryInternalBase.ShortName &= "," & member.Caption
                        End If
                        If mvarQueryInternalBase.ItemUniqueName = "" Then
                            mvarQueryInternalBase.ItemUniqueName = member.UniqueName
                        Else
                            mvarQueryInternalBase.ItemUniqueName &= "," & member.UniqueName
                        End If
                        ' FriendlyName is rebuilt on each qualifying member so that it lists every
                        ' caption gathered so far. Captions A and then B give "DU Cell ( A,B )".
                        mvarQueryInternalBase.FriendlyName = "DU Cell ( " & mvarQueryInternalBase.ShortName & " )"

                        sDrillUpStr = member.UniqueName & ".Parent"
                    Else
                        Select Case member.TableAxisIndex
                            Case 0 : sDrillUpStr = _QueryResult.QueryAxisObjects(0).GetExtractString(member.HierarchyUniqueName)
                            Case 1 : sDrillUpStr = _QueryResult.QueryAxisObjects(1).GetExtractString(member.HierarchyUniqueName)
                        End Select
                    End If
                    ' An empty expression is skipped. Otherwise the member goes to StartPoint or
                    ' EndPoint by its own axis, and the flags set in the first pass are already
                    ' true for whichever axis it is on.
                    If sDrillUpStr <> "" Then
                        If _PrEXIST Then
                            If member.TableAxisIndex = TableAxisIndexEnum.Rows Then StartPoint.Add(sDrillUpStr)
                        End If

                        If _PrEXIST_COLS Then
                            If member.TableAxisIndex = TableAxisIndexEnum.Columns Then EndPoint.Add(sDrillUpStr)
                        End If
                    End If
                Next

                ' When both axes have members, the first measure dimension's extract string is
                ' added to whichever axis MeasuresAxisPosition names. This keeps measures in the
                ' query, and nothing is added when MeasureNotSpecified is set or the cube lists no
                ' measure dimensions.
                If StartPoint.Count > 0 AndAlso EndPoint.Count > 0 Then
                    If Not _QueryResult.MeasureNotSpecified Then
                        Select Case _QueryResult.MeasuresAxisPosition
                            Case TableAxisIndexEnum.Columns
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    EndPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                            Case TableAxisIndexEnum.Rows
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    StartPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                        End Select
                    End If

                    rowHierarhySet = _QueryResult.GetInsertDimensionMdx(StartPoint, EndPoint)

                ElseIf StartPoint.Count > 0 Then

                    If Not _QueryResult.MeasureNotSpecified Then
                        Select Case _QueryResult.MeasuresAxisPosition
                            Case TableAxisIndexEnum.Rows
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    StartPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                        End Select
                    End If
                    rowHierarhySet = _QueryResult.GetInsertDimensionMdx(StartPoint, TableAxisIndexEnum.Rows)
                ElseIf EndPoint.Count > 0 Then

                    If Not _QueryResult.MeasureNotSpecified Then
                        Select Case _QueryResult.MeasuresAxisPosition
                            Case TableAxisIndexEnum.Columns
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    EndPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                        End Select
                    End If
                    rowHierarhySet = _QueryResult.GetInsertDimensionMdx(EndPoint, TableAxisIndexEnum.Columns)
                End If

            ' This branch does the same work for ADOMD client Member objects. GetTableAxisIndex
            ' supplies each member's axis, and top-level members look up their hierarchy through
            ' GetParentHeirarchyUniqueName.
            Case (cmbParallerCommand.Tag.GetType Is GetType(QueryAdomdCellMembers))

                Dim _PrEXIST As Boolean = False
                Dim _PrEXIST_COLS As Boolean = False

                Dim member As Microsoft.AnalysisServices.AdomdClient.Member
                Dim cmbTags As QueryAdomdCellMembers = DirectCast(cmbParallerCommand.Tag, QueryAdomdCellMembers)
                ' As in the first branch, this pass only sets the row and column flags; the
                ' expressions are built in the next loop.
                For Each member In cmbTags
                    Select Case GetTableAxisIndex(member)
                        Case TableAxisIndexEnum.Columns : _PrEXIST_COLS = True
                        Case TableAxisIndexEnum.Rows : _PrEXIST = True
                    End Select
                Next

                For Each member In cmbTags
                    sDrillUpStr = ""
                    If member.LevelDepth > 0 Then
                        If mvarQueryInternalBase.ShortName = "" Then
                            mvarQueryInternalBase.ShortName = member.Caption
                        Else
                            mvarQueryInternalBase.ShortName &= "," & member.Caption
                        End If
                        If mvarQueryInternalBase.ItemUniqueName = "" Then
                            mvarQueryInternalBase.ItemUniqueName = member.UniqueName
                        Else
                            mvarQueryInternalBase.ItemUniqueName &= "," & member.UniqueName
                        End If
                        mvarQueryInternalBase.FriendlyName = "DU Cell ( " & mvarQueryInternalBase.ShortName & " )"

                        sDrillUpStr = member.UniqueName & ".Parent"
                    Else
                        Select Case GetTableAxisIndex(member)
                            ' Top-level ADOMD members take the axis extract string of the
                            ' hierarchy found by the cube. Any other axis value leaves the
                            ' expression empty, so that member is skipped.
                            Case TableAxisIndexEnum.Columns : sDrillUpStr = _QueryResult.QueryAxisObjects(TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.GetParentHeirarchyUniqueName(member))
                            Case TableAxisIndexEnum.Rows : sDrillUpStr = _QueryResult.QueryAxisObjects(TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.GetParentHeirarchyUniqueName(member))
                        End Select
                    End If
                    If sDrillUpStr <> "" Then
                        If _PrEXIST Then
                            If GetTableAxisIndex(member) = TableAxisIndexEnum.Rows Then StartPoint.Add(sDrillUpStr)
                        End If

                        If _PrEXIST_COLS Then
                            If GetTableAxisIndex(member) = TableAxisIndexEnum.Columns Then EndPoint.Add(sDrillUpStr)
                        End If
                    End If
                Next

                ' Measures are added and the overload is chosen exactly as in the
                ' QueryTableParserMembers branch.
                If StartPoint.Count > 0 AndAlso EndPoint.Count > 0 Then

                    If Not _QueryResult.MeasureNotSpecified Then
                        Select Case _QueryResult.MeasuresAxisPosition
                            Case TableAxisIndexEnum.Columns
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    EndPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                            Case TableAxisIndexEnum.Rows
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    StartPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                        End Select
                    End If

                    rowHierarhySet = _QueryResult.GetInsertDimensionMdx(StartPoint, EndPoint)
                ElseIf StartPoint.Count > 0 Then

                    If Not _QueryResult.MeasureNotSpecified Then
                        Select Case _QueryResult.MeasuresAxisPosition
                            Case TableAxisIndexEnum.Rows
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    StartPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Rows).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                        End Select
                    End If
                    rowHierarhySet = _QueryResult.GetInsertDimensionMdx(StartPoint, TableAxisIndexEnum.Rows)
                ElseIf EndPoint.Count > 0 Then

                    If Not _QueryResult.MeasureNotSpecified Then
                        Select Case _QueryResult.MeasuresAxisPosition
                            Case TableAxisIndexEnum.Columns
                                If Not mvarCurrentCube.MeasureDimensions Is Nothing AndAlso mvarCurrentCube.MeasureDimensions.Count > 0 Then _
                                    EndPoint.Add(_QueryResult.QueryAxisObjects(TableAxisIndexEnum.Columns).GetExtractString(mvarCurrentCube.MeasureDimensions(0).UniqueName))
                        End Select
                    End If
                    rowHierarhySet = _QueryResult.GetInsertDimensionMdx(EndPoint, TableAxisIndexEnum.Columns)
                End If


        End Select

        ' CELL PROPERTIES is appended only to a non-empty query and only when a clause exists, and
        ' it is separated by blank lines. The clause here is read from QueryTableResult even when
        ' _QueryResult was rebuilt.
        If Not String.IsNullOrEmpty(rowHierarhySet) Then
            If Not QueryTableResult.CellPropertiesClause = "" Then _
                    rowHierarhySet &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & QueryTableResult.CellPropertiesClause
        End If

        ' The order matters here. The plain drill MDX is saved as "TableOperationsBaseMDX" (both
        ' in the style store and in the TableOperationsBaseMDX field) before the extra calculation
        ' is added, so that the next drill rebuilds from this query without the calculated parts.
        If TestingMod_SumAndAverage Then
            If _QueryResult.TableOperationsList.Count > 0 Then
                IQueryTableStyle.SetValue("TableOperationsBaseMDX", rowHierarhySet)
                TableOperationsBaseMDX = rowHierarhySet
                rowHierarhySet = AdditionalRowsAndColumnsCalculation(sender, e, _QueryResult, rowHierarhySet)
            End If
        End If

        ' The final query text, with or without the added calculation, is handed to LetsExecute.
        LetsExecute(rowHierarhySet)

    End Sub

    ''' <summary>
    ''' Drills a whole member set up one level on the member's axis. In designer mode the work goes
    ''' to DrillUpSetDesigner, and that happens before the sender or Tag is checked.
    ''' </summary>
    Protected Overrides Sub DrillUpSetMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckForDesigner()
        If IsItDesigner Then
            DrillUpSetDesigner(sender, e)
            Exit Sub
        End If

        Dim sDrillUpStr As String = ""
        Dim mxdHierarhySet As String = ""

        If sender Is Nothing Then Exit Sub
        If Not sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then Exit Sub
        Dim menuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        If menuItem Is Nothing Then Exit Sub
        If menuItem.Tag Is Nothing Then Exit Sub

        Dim _QueryResult As QueryTableResult
        Dim mdxBASE As String
        ' The working result is chosen in the same way as in DrillUpOnCell: rebuilt from the
        ' stored base MDX, without the sum and average measures, or else the current result shared
        ' by reference.
        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            mdxBASE = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            _QueryResult = New QueryTableResult(QueryTableResult.SelectedCube, mdxBASE, QueryTableResult.CPRowQueryHierarchies, QueryTableResult.CPColumnQueryHierarchies, False)
            _QueryResult.DisplayMode = QueryTableResult.DisplayMode
            _QueryResult.TableOperationsList = QueryTableResult.TableOperationsList
            Try
                For Each m As QueryMeasure In QueryTableResult.QueryMeasures
                    If Not (m.MeasureCaption.Contains(SUMA_STRING) OrElse m.MeasureCaption.Contains(AVG_STRING)) Then
                        _QueryResult.QueryMeasures.Add(m)
                    End If
                Next
            Catch ex As Exception
            End Try
        Else
            _QueryResult = QueryTableResult
        End If

        Select Case True
            ' The Tag holds one QueryTableParserMember, so the history entry records that member
            ' alone under the "DU Set" label.
            Case (menuItem.Tag.GetType Is GetType(QueryTableParserMember))

                Dim member As QueryTableParserMember = DirectCast(menuItem.Tag, QueryTableParserMember)

                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillUp_Set)
                mvarQueryInternalBase.ShortName = member.Caption
                mvarQueryInternalBase.ItemUniqueName = member.UniqueName
                mvarQueryInternalBase.FriendlyName = "DU Set ( " & mvarQueryInternalBase.ShortName & " )"

                Select Case member.TableAxisIndex
                    Case TableAxisIndexEnum.Rows
                        Dim startPoint As New GarroTix.Strings.CPStrings
                        ' ExtractRowDimensions fills startPoint from the working result.
                        ' GetInsertDimensionMdx then combines startPoint with the member's
                        ' ".Parent" expression for the member's own hierarchy on the rows axis.
                        _QueryResult.ExtractRowDimensions(startPoint, True)
                        sDrillUpStr = member.UniqueName & ".Parent"
                        mxdHierarhySet = _QueryResult.GetInsertDimensionMdx(member.Level.Heirarchy, startPoint, sDrillUpStr, "", TableAxisIndexEnum.Rows, True, True)
                    Case TableAxisIndexEnum.Columns
                        Dim startPoint As New GarroTix.Strings.CPStrings
                        ' The column case is built in the same way, except that startPoint comes
                        ' from ExtractColumnDimensions and the Columns axis is passed.
                        _QueryResult.ExtractColumnDimensions(startPoint, True)
                        sDrillUpStr = member.UniqueName & ".Parent"
                        mxdHierarhySet = _QueryResult.GetInsertDimensionMdx(member.Level.Heirarchy, startPoint, sDrillUpStr, "", TableAxisIndexEnum.Columns, True, True)
                End Select

            ' The Tag holds an ADOMD client Member, which has no Level object of this connector's
            ' type, so its level is looked up in the current cube by LevelName.
            Case (menuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member))

                Dim member_MicrosoftAnalysisServicesAdomdClientMember As Microsoft.AnalysisServices.AdomdClient.Member = DirectCast(menuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.DrillUp_Set)
                mvarQueryInternalBase.ShortName = member_MicrosoftAnalysisServicesAdomdClientMember.Caption
                mvarQueryInternalBase.ItemUniqueName = member_MicrosoftAnalysisServicesAdomdClientMember.UniqueName
                mvarQueryInternalBase.FriendlyName = "DU Set ( " & mvarQueryInternalBase.ShortName & " )"
                Dim levelToDrillUp As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                levelToDrillUp = mvarCurrentCube.LevelFromUniqueName(member_MicrosoftAnalysisServicesAdomdClientMember.LevelName)
                ' An unknown level ends the handler without executing, but mvarQueryInternalBase
                ' has already been replaced by the new entry.
                If levelToDrillUp Is Nothing Then Exit Sub

                ' The axis comes from GetTableAxisIndex. For any value other than Rows or Columns,
                ' mxdHierarhySet stays empty.
                Select Case GetTableAxisIndex(member_MicrosoftAnalysisServicesAdomdClientMember)
                    Case TableAxisIndexEnum.Rows
                        Dim startPoint_MicrosoftAnalysisServicesAdomdClientMember As New GarroTix.Strings.CPStrings
                        _QueryResult.ExtractRowDimensions(startPoint_MicrosoftAnalysisServicesAdomdClientMember, True)

                        sDrillUpStr = member_MicrosoftAnalysisServicesAdomdClientMember.UniqueName & ".Parent"

                        mxdHierarhySet = _QueryResult.GetInsertDimensionMdx(levelToDrillUp.Heirarchy, startPoint_MicrosoftAnalysisServicesAdomdClientMember, sDrillUpStr, "", TableAxisIndexEnum.Rows, True, True)

                    Case TableAxisIndexEnum.Columns
                        Dim startPoint_MicrosoftAnalysisServicesAdomdClientMember As New GarroTix.Strings.CPStrings
                        _QueryResult.ExtractColumnDimensions(startPoint_MicrosoftAnalysisServicesAdomdClientMember, True)

                        sDrillUpStr = member_MicrosoftAnalysisServicesAdomdClientMember.UniqueName & ".Parent"

                        mxdHierarhySet = _QueryResult.GetInsertDimensionMdx(levelToDrillUp.Heirarchy, startPoint_MicrosoftAnalysisServicesAdomdClientMember, sDrillUpStr, "", TableAxisIndexEnum.Columns, True, True)

                End Select

        End Select

        ' Unlike the cell handler, this one reads the CELL PROPERTIES clause from _QueryResult,
        ' which is the rebuilt result when a base MDX was stored.
        If Not String.IsNullOrEmpty(mxdHierarhySet) Then
            If Not _QueryResult.CellPropertiesClause = "" Then _
                    mxdHierarhySet &= vbNewLine & vbNewLine & "CELL PROPERTIES" & vbNewLine & _QueryResult.CellPropertiesClause
        End If

        ' As in the cell handler, the plain MDX is stored as the new base before
        ' AdditionalRowsAndColumnsCalculation adds its rows and columns.
        If TestingMod_SumAndAverage Then
            If _QueryResult.TableOperationsList.Count > 0 Then
                IQueryTableStyle.SetValue("TableOperationsBaseMDX", mxdHierarhySet)
                TableOperationsBaseMDX = mxdHierarhySet
                mxdHierarhySet = AdditionalRowsAndColumnsCalculation(sender, e, _QueryResult, mxdHierarhySet)
            End If
        End If

        ' LetsExecute runs even when no branch produced a query, in which case it receives an
        ' empty string.
        LetsExecute(mxdHierarhySet)

    End Sub

#End Region

#End Region

End Class
End Namespace
