' Handles three context-menu commands on the results table, and each one replaces the current
' query with a narrower one. The first builds member-worst drill-down MDX for a clicked member.
' The other two insert a descendant-level-best set for a member, one fed by query-context Tags and
' one ("Fast") fed by ADOMD client Tags. Each handler checks the clicked ToolStripMenuItem and the
' Tags of its owner items, asks ReturnMemberCountFromDialog for a count and starts a new
' QueryHistory in mvarQueryInternalBase. It then builds MDX from either the displayed
' QueryTableResult or one rebuilt from the stored "TableOperationsBaseMDX". When
' TestingMod_SumAndAverage is on and table operations exist, the new MDX is stored as the base
' first and only then extended by AdditionalRowsAndColumnsCalculation. Only a non-empty final
' string reaches ExecuteInternalQuery, and any exception is shown in a message box and clears that
' string.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap.AdomdControlBase

Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Strings
Imports C1.Win.C1FlexGrid
Imports GarroTix.WinForms.FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerResultsTableSource
        Inherits CubePlayerTableSource

#Region " Isolate MemberWorst Fast Method "

        ''' <summary>
        ''' Runs for a menu item whose Tag is an ADOMD Cell and whose grandparent item's Tag is an
        ''' ADOMD Member. It builds MDX through QueryDrillDown.GetDrillDownMemberWorstMDX from that
        ''' member, the count, the measure at the stored mouse position and the other-axis members
        ''' at that position, then runs it.
        ''' </summary>
        Private Sub OnIsolateMemberWorstFast(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
            'isolate a few members (default 10) from the 
            'popup menu
            Dim iMemberCount As Integer = 10
            ' Stays empty on every early-exit path, and the final If treats empty as "do nothing".
            Dim bestworstString As String = ""

            Dim PCCellToIsolateObject As Microsoft.AnalysisServices.AdomdClient.Cell
            Dim PCMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim oQueryMeasure As QueryMeasure

            If Not IsNothing(sender) Then
                ' GetType comparison matches the exact runtime type, so a class derived from
                ' ToolStripMenuItem is rejected too; the same exact-type rule applies to every Tag
                ' check below.
                If sender.GetType() IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then
                    Exit Sub
                End If

                Dim tsi As System.Windows.Forms.ToolStripMenuItem
                tsi = sender
                If tsi Is Nothing Then
                    Exit Sub
                End If
                If tsi.Tag Is Nothing Then
                    Exit Sub
                End If
                ' The clicked item must carry exactly an ADOMD Cell, not a subclass of it.
                If tsi.Tag.GetType IsNot GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
                    Exit Sub
                End If
                PCCellToIsolateObject = tsi.Tag
                ' The member sits two menu levels up, on the owner of the owner item, so both
                ' levels must exist before that Tag can be read.
                If tsi.OwnerItem Is Nothing Then
                    Exit Sub
                End If
                If tsi.OwnerItem.OwnerItem Is Nothing Then
                    Exit Sub
                End If
                If tsi.OwnerItem.OwnerItem.Tag Is Nothing Then
                    Exit Sub
                End If
                ' Only an ADOMD client Member is accepted here, unlike the QueryTableParserMember
                ' expected by OnIsolateDescendantLevelBest.
                If tsi.OwnerItem.OwnerItem.Tag.GetType IsNot GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                    Exit Sub
                End If

                'returns the number of members that should participate
                iMemberCount = ReturnMemberCountFromDialog(tsi.Text, False)
                ' A zero count ends the handler before any history or query state is touched, so
                ' the previous mvarQueryInternalBase stays in place.
                If iMemberCount = 0 Then
                    Exit Sub
                End If

                bestworstString = ""
                Try
                    'we may add new elements, so request a new history object
                    If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                    ' The history entry is replaced before the MDX is known; if no measure is
                    ' found or a later step throws, this new cpIsolateWorstSubset entry stays in
                    ' mvarQueryInternalBase and the replacement is not undone.
                    mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.cpIsolateWorstSubset) 'for table from the pivot table!

                    PCMember = tsi.OwnerItem.OwnerItem.Tag

                    Dim oTrendQueryTableResult As QueryTableResult
                    ' Both parts must hold: with operations present and a stored base MDX, the
                    ' drill is built against a fresh QueryTableResult made from that MDX and the
                    ' current row and column hierarchies. An empty stored string falls back to the
                    ' displayed result even when operations exist.
                    If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(DirectCast(Me, IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")) Then

                        'execute this as normal
                        Dim TableOperationsBaseMDX As String = DirectCast(Me, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")
                        oTrendQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, TableOperationsBaseMDX, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                        oTrendQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                        ' Carries the operations list across so the TestingMod_SumAndAverage check
                        ' further down sees the same count on the rebuilt result.
                        oTrendQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                        ' Any exception while copying measures is swallowed, so the rebuilt result
                        ' may hold only the measures added before the failure, and processing
                        ' continues anyway.
                        Try
                            'add all the measures from the old table
                            'copy only the measures that aren't totals or averages
                            For Each mq As QueryMeasure In QueryTableResult.QueryMeasures
                                ' Measures whose caption contains SUMA_STRING or AVG_STRING are
                                ' skipped; e.g. with three measures where one caption contains
                                ' AVG_STRING, two are added to the rebuilt result.
                                If mq.MeasureCaption.Contains(SUMA_STRING) = False _
                                    AndAlso mq.MeasureCaption.Contains(AVG_STRING) = False Then

                                    oTrendQueryTableResult.QueryMeasures.Add(mq)
                                End If
                            Next
                        Catch ex2 As Exception
                        End Try

                    Else
                        ' Uses the displayed result as it is, without rebuilding it from stored
                        ' MDX.
                        oTrendQueryTableResult = QueryTableResult
                    End If

                    oQueryMeasure = Nothing
                    ' The measure comes from the grid cell at mvarMouseRow and mvarMouseCol,
                    ' fields read here rather than anything passed in by the event.
                    oQueryMeasure = oTrendQueryTableResult.GetFastQueryMeasure(Me.GridQueryControl, mvarMouseRow, mvarMouseCol)
                    If oQueryMeasure Is Nothing Then
                        ' Exit Try leaves with bestworstString still empty, so the handler ends
                        ' without a query and without a message box.
                        Exit Try
                    End If

                    'gets the table axis index
                    Dim tai As TableAxisIndexEnum = GetTableAxisIndex(PCMember)
                    ' The level is resolved through the cube of the result in use, which is the
                    ' displayed result's SelectedCube in both branches.
                    Dim oTrendLevelGet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = oTrendQueryTableResult.SelectedCube.GetParentLevel(PCMember)
                    Dim oMember As New TableMember(PCMember, oTrendLevelGet, tai)
                    Dim tmpMemberCollection As New List(Of ITableMember)()
                    ' The other-axis members pin down the cell. For a member on the columns, the
                    ' row elements at mvarMouseRow are collected; for a member on the rows, the
                    ' column elements at mvarMouseCol. Any other axis value leaves the list empty,
                    ' and the TableCell gets the measure with no members.
                    Select Case tai

                        Case TableAxisIndexEnum.cpColumnOnCube
                            tmpMemberCollection = oTrendQueryTableResult.GetFastDDRowElements(Me.GridQueryControl, mvarMouseRow)

                        Case TableAxisIndexEnum.cpRowOnCube
                            tmpMemberCollection = oTrendQueryTableResult.GetFastDDColumnElements(Me.GridQueryControl, mvarMouseCol)

                    End Select

                    'get the best/worst execution string
                    bestworstString = oTrendQueryTableResult.QueryDrillDown.GetDrillDownMemberWorstMDX(oMember, iMemberCount, New TableCell(oQueryMeasure, tmpMemberCollection))
                    ' The history entry is labelled only once the MDX is built. FriendlyName puts
                    ' the caption in parentheses after a localized prefix, e.g. a member captioned
                    ' "North" gives that prefix followed by "(North)".
                    mvarQueryInternalBase.ShortName = PCMember.Caption
                    mvarQueryInternalBase.ItemUniqueName = PCMember.UniqueName
                    mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0022_DDMEMBER_EX_BOTTOM1 & "(" & PCMember.Caption & ")"

                    'added on 11.06.2007
                    If Me.TestingMod_SumAndAverage = True AndAlso oTrendQueryTableResult.TableOperationsList.Count > 0 Then

                        ' The freshly built MDX becomes the stored base before it is extended, so
                        ' a later drill that rebuilds from "TableOperationsBaseMDX" starts from
                        ' the query without the extra rows and columns.
                        DirectCast(Me, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle).SetValue("TableOperationsBaseMDX", bestworstString)
                        ' The local TableOperationsBaseMDX declared inside the earlier If is out
                        ' of scope here, so this assigns the class member of that name and keeps
                        ' it in step with the value just stored through IQueryTableStyle.
                        TableOperationsBaseMDX = bestworstString
                        ' If this call throws, the exception is shown and nothing runs below.
                        bestworstString = Me.AdditionalRowsAndColumnsCalculation(Nothing, Nothing, oTrendQueryTableResult, bestworstString)
                    End If

                Catch ex As Exception
                    ' Clearing the string on failure is what keeps the final guard from running a
                    ' half-built query.
                    bestworstString = ""
                    MessageBox.Show(ex.Message)
                End Try
            End If

            ' Nothing runs when the sender or its Tags fail the checks, when no measure is found,
            ' or when an exception occurs.
            If bestworstString <> "" Then
                'execute the query only if bestworstString <> ""
                ExecuteInternalQuery(bestworstString, False) 'we are NOT adding to list
            End If

        End Sub
#End Region

#Region " Isolate DescendantLevelBest Method "

        ''' <summary>
        ''' Query-context variant: the clicked item carries a QueryTableCell, its owner carries the
        ''' target Level and the owner's owner carries the member. It builds the set from
        ''' GetDescendantMemberBestString for that level, count and cell, inserts it into the
        ''' member's hierarchy on the member's own axis through GetInsertDimensionMdx, and runs the
        ''' result.
        ''' </summary>
        Private Sub OnIsolateDescendantLevelBest(ByVal sender As Object, ByVal MyEvent As System.EventArgs)

            'isolate a few members (default 10) from the 
            'popup menu
            Dim iMemberCount As Integer = 10
            ' Only its UniqueName is used, passed to GetDescendantMemberBestString as the level to
            ' take descendants from.
            Dim oLevelToInsert As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

            ' Stays empty unless the grandparent Tag has the expected member type and the member's
            ' axis matches a case; the final guard then runs nothing.
            Dim MDXResult As String = ""
            Dim DescendantMemberBestString As String

            Dim oQueryTableResult As QueryTableResult
            Dim oQueryMeasure As QueryMeasure

            Dim oQDDMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
            Dim tsi As System.Windows.Forms.ToolStripMenuItem

            'check if we have a cell and member as the tags for this mouse menu
            If Not IsNothing(sender) Then
                ' Every nested check must pass in order, and a failed one falls straight through
                ' to the final guard with MDXResult still empty; all type checks are exact-type
                ' matches.
                If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                    tsi = sender
                    If Not tsi Is Nothing Then
                        If Not tsi.Tag Is Nothing Then
                            If tsi.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then

                                Dim PCCellToIsolate As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell = tsi.Tag

                                'get the next ToolStripItem
                                'the list is like this:
                                'SavedQuery
                                '  +--Parent
                                '      +--Dimension
                                '          +--Heirarchy
                                '              +--Level
                                '                  +--Member
                                '                      +--AA          <<< menu item
                                '                          +--BB      <<< menu item
                                '                              +--CC  <<< this sender menu item
                                If Not tsi.OwnerItem Is Nothing Then
                                    If Not tsi.OwnerItem.Tag Is Nothing Then
                                        ' Here the owner item's Tag matters too: it supplies the
                                        ' level, while the grandparent supplies the member.
                                        If tsi.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then
                                            oLevelToInsert = tsi.OwnerItem.Tag

                                            If Not tsi.OwnerItem.OwnerItem Is Nothing Then
                                                ' Only the presence of the grandparent Tag is
                                                ' checked at this point; its type is tested later,
                                                ' inside the Try, after the history object and the
                                                ' result have already been prepared.
                                                If Not tsi.OwnerItem.OwnerItem.Tag Is Nothing Then

                                                    'returns the number of members that should participate
                                                    iMemberCount = ReturnMemberCountFromDialog(tsi.Text, True)
                                                    ' A zero count exits before the history object is
                                                    ' replaced.
                                                    If iMemberCount = 0 Then
                                                        Exit Sub
                                                    End If

                                                    DescendantMemberBestString = ""

                                                    Try

                                                        'we may add new elements, so request a new history object
                                                        If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                                                        ' This cpBestWorst entry is replaced further down by
                                                        ' a cpDescendantBest one when the grandparent Tag is
                                                        ' a QueryTableParserMember; otherwise it is the
                                                        ' entry left in mvarQueryInternalBase.
                                                        mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.cpBestWorst) 'for table from the pivot table!

                                                        ' Same choice as in OnIsolateMemberWorstFast:
                                                        ' rebuild from the stored base MDX only when
                                                        ' operations exist and that string is non-empty.
                                                        If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(DirectCast(Me, IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")) Then

                                                            'execute this as normal
                                                            Dim TableOperationsBaseMDX As String = DirectCast(Me, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")
                                                            oQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, TableOperationsBaseMDX, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                                                            oQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                                                            oQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                                                            Try
                                                                'add all the measures from the old table
                                                                'copy only the measures that aren't totals or averages
                                                                For Each oQueryMeasure In QueryTableResult.QueryMeasures
                                                                    ' Same caption filter as in
                                                                    ' OnIsolateMemberWorstFast, with the method-level
                                                                    ' oQueryMeasure reused as the loop variable.
                                                                    If oQueryMeasure.MeasureCaption.Contains(SUMA_STRING) = False _
                                                                        AndAlso oQueryMeasure.MeasureCaption.Contains(AVG_STRING) = False Then

                                                                        oQueryTableResult.QueryMeasures.Add(oQueryMeasure)
                                                                    End If
                                                                Next
                                                            Catch ex2 As Exception
                                                            End Try
                                                        Else
                                                            oQueryTableResult = QueryTableResult
                                                        End If

                                                        ' Only a QueryTableParserMember grandparent produces
                                                        ' MDX here; with any other Tag type MDXResult keeps
                                                        ' its empty value.
                                                        If tsi.OwnerItem.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember) Then

                                                            oQDDMember = tsi.OwnerItem.OwnerItem.Tag

                                                            'we may add new elements, so request a new history object
                                                            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                                                            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.cpDescendantBest) 'kind of member extension, not new file in list - useful only for references type in tool tips

                                                            ' The axis is read from the member's own
                                                            ' TableAxisIndex, and a value other than rows or
                                                            ' columns matches no case and leaves MDXResult
                                                            ' empty.
                                                            Select Case oQDDMember.TableAxisIndex

                                                                Case TableAxisIndexEnum.cpRowOnCube
                                                                    Dim CPRow As New CPStrings

                                                                    'extract back the assignment of the rows sets for the current table
                                                                    oQueryTableResult.ExtractRowDimensions(CPRow, True)

                                                                    ' Row axis objects, member, target level unique
                                                                    ' name, count and the clicked QueryTableCell all go
                                                                    ' in; the cell is the argument the Fast variant
                                                                    ' leaves out.
                                                                    DescendantMemberBestString = GetDescendantMemberBestString(oQueryTableResult.QueryAxisObjects(TableAxisIndexEnum.cpRowOnCube), oQDDMember, oLevelToInsert.UniqueName, iMemberCount, PCCellToIsolate)

                                                                    ' The set goes into the hierarchy of the member's
                                                                    ' own level and on the row axis, so the result keeps
                                                                    ' the new rows where the member was clicked.
                                                                    MDXResult = oQueryTableResult.GetInsertDimensionMdx(oQDDMember.Level.Heirarchy, CPRow, DescendantMemberBestString, "", TableAxisIndexEnum.cpRowOnCube, True, True)

                                                                Case TableAxisIndexEnum.cpColumnOnCube
                                                                    Dim CPColumn As New CPStrings

                                                                    'extract back the assignment of the columns sets for the current table
                                                                    oQueryTableResult.ExtractColumnDimensions(CPColumn, True)

                                                                    DescendantMemberBestString = GetDescendantMemberBestString(oQueryTableResult.QueryAxisObjects(TableAxisIndexEnum.cpColumnOnCube), oQDDMember, oLevelToInsert.UniqueName, iMemberCount, PCCellToIsolate)

                                                                    ' Inserts on the column axis into the member's level
                                                                    ' hierarchy, mirroring the row case.
                                                                    MDXResult = oQueryTableResult.GetInsertDimensionMdx(oQDDMember.Level.Heirarchy, CPColumn, DescendantMemberBestString, "", TableAxisIndexEnum.cpColumnOnCube, True, True)

                                                            End Select

                                                        End If

                                                        'added on 11.06.2007
                                                        If Me.TestingMod_SumAndAverage = True Then
                                                            ' Written as a nested If, but it means the same as
                                                            ' the combined condition in the other handlers: both
                                                            ' TestingMod_SumAndAverage and a non-empty
                                                            ' operations list are required.
                                                            If oQueryTableResult.TableOperationsList.Count > 0 Then

                                                                ' Stored as the base before
                                                                ' AdditionalRowsAndColumnsCalculation extends it,
                                                                ' the same order as in OnIsolateMemberWorstFast.
                                                                DirectCast(Me, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle).SetValue("TableOperationsBaseMDX", MDXResult)
                                                                ' Assigns the class member of that name; the local
                                                                ' declared inside the earlier If is out of scope
                                                                ' here.
                                                                TableOperationsBaseMDX = MDXResult
                                                                ' If this call throws, the exception is shown and
                                                                ' nothing runs below.
                                                                MDXResult = Me.AdditionalRowsAndColumnsCalculation(Nothing, Nothing, oQueryTableResult, MDXResult)

                                                            End If
                                                        End If

                                                    Catch ex As Exception
                                                        ' Cleared so that the final guard skips execution
                                                        ' after a failure.
                                                        MDXResult = ""
                                                        MessageBox.Show(ex.Message)
                                                    End Try

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The single point where the query runs; every failed check above reaches it with
            ' MDXResult empty.
            If MDXResult <> "" Then
                'execute the query only if MDXResult <> ""
                ExecuteInternalQuery(MDXResult, False) 'we are NOT adding to list
            End If

        End Sub
#End Region

        ''' <summary>
        ''' Same flow as OnIsolateDescendantLevelBest, but the Tags are ADOMD client objects: a Cell
        ''' on the clicked item and a Member on the grandparent, whose type is checked before the
        ''' count dialog instead of inside the Try. The axis comes from GetTableAxisIndex and the
        ''' hierarchy from SelectedCube.GetParentHeirarchy rather than from the member object.
        ''' </summary>
        Private Sub OnIsolateDescendantLevelBestFast(ByVal sender As Object, ByVal MyEvent As System.EventArgs)
            'isolate a few members (default 10) from the 
            'popup menu
            Dim iMemberCount As Integer = 10
            Dim oLevelToInsert As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

            Dim MDXResult As String = ""
            Dim DescendantMemberBestString As String

            Dim PCCellToIsolateObject As Microsoft.AnalysisServices.AdomdClient.Cell

            Dim oQueryTableResult As QueryTableResult
            Dim oQueryMeasure As QueryMeasure

            Dim oQDDMember As Microsoft.AnalysisServices.AdomdClient.Member
            Dim tsi As System.Windows.Forms.ToolStripMenuItem

            'check if we have a cell and member as the tags for this mouse menu
            If Not IsNothing(sender) Then
                If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                    tsi = sender
                    If Not tsi Is Nothing Then
                        If Not tsi.Tag Is Nothing Then
                            If tsi.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then

                                PCCellToIsolateObject = tsi.Tag

                                'get the next ToolStripItem
                                'the list is like this:
                                'SavedQuery
                                '  +--Parent
                                '      +--Dimension
                                '          +--Heirarchy
                                '              +--Level
                                '                  +--Member
                                '                      +--AA          <<< menu item
                                '                          +--BB      <<< menu item
                                '                              +--CC  <<< this sender menu item
                                If Not tsi.OwnerItem Is Nothing Then
                                    If Not tsi.OwnerItem.Tag Is Nothing Then
                                        If tsi.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then
                                            ' The owner item's Tag supplies the level whose
                                            ' UniqueName selects the descendants.
                                            oLevelToInsert = tsi.OwnerItem.Tag

                                            If Not tsi.OwnerItem.OwnerItem Is Nothing Then
                                                If Not tsi.OwnerItem.OwnerItem.Tag Is Nothing Then
                                                    ' Testing the member's type here means the count
                                                    ' dialog is shown only when a usable member is
                                                    ' present.
                                                    If tsi.OwnerItem.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                                                        'returns the number of members that should participate
                                                        iMemberCount = ReturnMemberCountFromDialog(tsi.Text, True)
                                                        ' A zero count exits before the history object is
                                                        ' replaced.
                                                        If iMemberCount = 0 Then
                                                            Exit Sub
                                                        End If

                                                        DescendantMemberBestString = ""

                                                        Try

                                                            'we may add new elements, so request a new history object
                                                            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                                                            ' Always replaced a few lines down by the
                                                            ' cpDescendantBest entry, because the member's type
                                                            ' has already been confirmed.
                                                            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.cpBestWorst) 'for table from the pivot table!

                                                            ' Same rebuild-or-reuse choice as the other
                                                            ' handlers, with the same two-part condition.
                                                            If QueryTableResult.TableOperationsList.Count > 0 AndAlso Not String.IsNullOrEmpty(DirectCast(Me, IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")) Then

                                                                'execute this as normal
                                                                Dim TableOperationsBaseMDX As String = DirectCast(Me, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle).GetValue(Of String)("TableOperationsBaseMDX")
                                                                oQueryTableResult = New QueryTableResult(QueryTableResult.SelectedCube, TableOperationsBaseMDX, Me.QueryTableResult.CPRowQueryHierarchies, Me.QueryTableResult.CPColumnQueryHierarchies, False)
                                                                oQueryTableResult.DisplayMode = QueryTableResult.DisplayMode
                                                                oQueryTableResult.TableOperationsList = QueryTableResult.TableOperationsList

                                                                Try
                                                                    'add all the measures from the old table
                                                                    'copy only the measures that aren't totals or averages
                                                                    For Each oQueryMeasure In QueryTableResult.QueryMeasures
                                                                        ' Same caption filter; measures whose caption
                                                                        ' contains SUMA_STRING or AVG_STRING are left out of
                                                                        ' the rebuilt result.
                                                                        If oQueryMeasure.MeasureCaption.Contains(SUMA_STRING) = False _
                                                                            AndAlso oQueryMeasure.MeasureCaption.Contains(AVG_STRING) = False Then

                                                                            oQueryTableResult.QueryMeasures.Add(oQueryMeasure)
                                                                        End If
                                                                    Next
                                                                Catch ex2 As Exception
                                                                End Try
                                                            Else
                                                                oQueryTableResult = QueryTableResult
                                                            End If

                                                            oQDDMember = tsi.OwnerItem.OwnerItem.Tag

                                                            'we may add new elements, so request a new history object
                                                            If Not mvarQueryInternalBase Is Nothing Then mvarQueryInternalBase = Nothing
                                                            mvarQueryInternalBase = New QueryHistory(mvarQueryHistories.Parent, InternalDrillTypeEnum.cpDescendantBest) 'kind of member extension, not new file in list - useful only for references type in tool tips

                                                            ' The axis is derived from the ADOMD member through
                                                            ' GetTableAxisIndex, the same helper
                                                            ' OnIsolateMemberWorstFast uses; any axis other than
                                                            ' rows or columns leaves MDXResult empty.
                                                            Select Case GetTableAxisIndex(oQDDMember)

                                                                Case TableAxisIndexEnum.cpRowOnCube
                                                                    Dim CPRow As New CPStrings

                                                                    'extract back the assignment of the rows sets for the current table
                                                                    oQueryTableResult.ExtractRowDimensions(CPRow, True)

                                                                    ' No cell is passed here, unlike the query-context
                                                                    ' variant: GetDescendantMemberBestString receives
                                                                    ' only the axis objects, member, level unique name
                                                                    ' and count.
                                                                    DescendantMemberBestString = GetDescendantMemberBestString(oQueryTableResult.QueryAxisObjects(TableAxisIndexEnum.cpRowOnCube), oQDDMember, oLevelToInsert.UniqueName, iMemberCount)

                                                                    ' The target hierarchy is looked up through the cube
                                                                    ' of the result in use, because the ADOMD member is
                                                                    ' not a query-context member with its own Level.
                                                                    MDXResult = oQueryTableResult.GetInsertDimensionMdx(oQueryTableResult.SelectedCube.GetParentHeirarchy(oQDDMember), CPRow, DescendantMemberBestString, "", TableAxisIndexEnum.cpRowOnCube, True, True)

                                                                Case TableAxisIndexEnum.cpColumnOnCube
                                                                    Dim CPColumn As New CPStrings

                                                                    'extract back the assignment of the columns sets for the current table
                                                                    oQueryTableResult.ExtractColumnDimensions(CPColumn, True)

                                                                    ' Column counterpart: CPColumn has just been filled
                                                                    ' with the current column sets that the insert call
                                                                    ' below relies on.
                                                                    DescendantMemberBestString = GetDescendantMemberBestString(oQueryTableResult.QueryAxisObjects(TableAxisIndexEnum.cpColumnOnCube), oQDDMember, oLevelToInsert.UniqueName, iMemberCount)

                                                                    MDXResult = oQueryTableResult.GetInsertDimensionMdx(oQueryTableResult.SelectedCube.GetParentHeirarchy(oQDDMember), CPColumn, DescendantMemberBestString, "", TableAxisIndexEnum.cpColumnOnCube, True, True)

                                                            End Select

                                                            'added on 11.06.2007
                                                            If Me.TestingMod_SumAndAverage = True AndAlso oQueryTableResult.TableOperationsList.Count > 0 Then

                                                                ' The new MDX is stored as the base before being
                                                                ' extended, so later rebuilds start from it without
                                                                ' the extra rows and columns.
                                                                DirectCast(Me, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle).SetValue("TableOperationsBaseMDX", MDXResult)
                                                                TableOperationsBaseMDX = MDXResult
                                                                ' If this call throws, the Catch below clears
                                                                ' MDXResult and shows the message, so nothing runs.
                                                                MDXResult = Me.AdditionalRowsAndColumnsCalculation(Nothing, Nothing, oQueryTableResult, MDXResult)

                                                            End If

                                                        Catch ex As Exception
                                                            ' Clearing here keeps the final guard from executing
                                                            ' anything after a failure.
                                                            MDXResult = ""
                                                            MessageBox.Show(ex.Message)
                                                        End Try

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Runs the query only when every check passed and no exception cleared the string.
            If MDXResult <> "" Then
                'execute the query only if MDXResult <> ""
                ExecuteInternalQuery(MDXResult, False) 'we are NOT adding to list
            End If

        End Sub
    End Class

End Namespace
