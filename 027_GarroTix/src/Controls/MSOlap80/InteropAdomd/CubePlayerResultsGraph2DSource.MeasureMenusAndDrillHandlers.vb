' Builds the graph's measure drop-down menu from the members of
' QueryTableResult.QueryGraph2DAllMembers and forwards graph drill, filter and isolate actions to
' the table source. Each menu item carries its member in Tag, and a click on it goes to
' OnMenuStandardGraph. PrepareGraphMeasureMenus rebuilds the menu and then runs
' OnMenuStandardGraph for one item, preferring the one whose GraphName equals LastMeasureName.
' PrepareGraphMeasureMenus_NoExecute rebuilds the same menu without running it, and records the
' first pair measure as the selection instead. Every drill handler passes its sender and event
' arguments unchanged to CubePlayerResultsTableSource.ExecuteInternalQuery, together with one
' InternalDrillTypeEnum value.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerResultsGraph2DSource
        Inherits CubePlayerGraph2DSource

        ''' <summary>
        ''' Rebuilds the measure menu and then calls OnMenuStandardGraph exactly once whenever at
        ''' least one item was added, and not at all when the menu stays empty.
        ''' </summary>
        Public Sub PrepareGraphMeasureMenus()
            Dim bExecuted As Boolean = False
            ' Clearing first lets repeated calls replace the items rather than append duplicates,
            ' and resetting Tag drops any selection left from the previous result.
            menuSelectedMeasure.DropDownItems.Clear()
            menuSelectedMeasure.Tag = Nothing
            ' A missing result or an empty member list skips the build, so the selection step
            ' below finds no items and runs nothing.
            If Not QueryTableResult Is Nothing AndAlso 0 < QueryTableResult.QueryGraph2DAllMembers.Count Then
                Dim oQueryGraph2DAllMember As QueryGraph2DAllMember

                Dim oMenuItem As ToolStripMenuItem
                For Each oQueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                    ' Each member gets this source as its style provider before it is offered in
                    ' the menu.
                    oQueryGraph2DAllMember.IQueryGraph2DStyle = Me
                    ' An all-measure member is labelled with its GraphName only when CheckAllName
                    ' is true, otherwise with the literal "All". Both other branches use
                    ' GraphName. The later match reads GraphName from Tag, so an item labelled
                    ' "All" can still be matched.
                    If oQueryGraph2DAllMember.IsAllMeasure Then
                        If oQueryGraph2DAllMember.CheckAllName Then
                            oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                        Else
                            oMenuItem = New ToolStripMenuItem("All")
                        End If
                    Else
                        If oQueryGraph2DAllMember.IsPairMeasure Then
                            oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                        Else
                            oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                        End If
                    End If
                    ' Every item uses the image at index 101, so ImageList16 must hold at least
                    ' 102 images or the indexer throws.
                    oMenuItem.Image = ImageList16.Images.Item(101)
                    ' Storing the member in Tag lets the click handler and the rescan below
                    ' recover it from the menu item.
                    oMenuItem.Tag = oQueryGraph2DAllMember

                    AddHandler oMenuItem.Click, AddressOf OnMenuStandardGraph
                    menuSelectedMeasure.DropDownItems.Add(oMenuItem)
                    ' Records whether LastMeasureName names any member. Both branches run the same
                    ' test, so IsInternalExecution does not change the outcome here. An empty
                    ' LastMeasureName never matches. The comparison is ordinal and case-sensitive:
                    ' with members "Units" and "Sales" and LastMeasureName "Sales", the flag is
                    ' set on the second pass, but "sales" would not match.
                    If Not bExecuted Then
                        If QueryTableResult.IsInternalExecution Then
                            If QueryTableResult.LastMeasureName <> "" AndAlso QueryTableResult.LastMeasureName.Equals(oQueryGraph2DAllMember.GraphName) Then
                                bExecuted = True
                            End If
                        Else
                            If QueryTableResult.LastMeasureName <> "" AndAlso QueryTableResult.LastMeasureName.Equals(oQueryGraph2DAllMember.GraphName) Then
                                bExecuted = True
                            End If
                        End If
                    End If

                Next
            End If

            ' When there is no previous measure, or it is absent from the new result, the first
            ' item is shown.
            If Not bExecuted Then
                If menuSelectedMeasure.DropDownItems.Count > 0 Then
                    OnMenuStandardGraph(menuSelectedMeasure.DropDownItems(0), EventArgs.Empty)
                End If
            Else
                If menuSelectedMeasure.DropDownItems.Count > 0 Then
                    Dim oMenuItem As ToolStripMenuItem
                    For Each oMenuItem In menuSelectedMeasure.DropDownItems
                        ' Rescans the built items for the one whose member GraphName equals
                        ' LastMeasureName. In the example above, the "Sales" item is run and the
                        ' method returns before the fallback.
                        If Not oMenuItem.Tag Is Nothing AndAlso oMenuItem.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
                            If CType(oMenuItem.Tag, QueryGraph2DAllMember).GraphName.Equals(QueryTableResult.LastMeasureName) Then
                                If menuSelectedMeasure.DropDownItems.Count > 0 Then
                                    OnMenuStandardGraph(oMenuItem, EventArgs.Empty)
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                End If
                ' Reached only when the rescan runs without a match, so that one item is still
                ' shown.
                If menuSelectedMeasure.DropDownItems.Count > 0 Then
                    OnMenuStandardGraph(menuSelectedMeasure.DropDownItems(0), EventArgs.Empty)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the same menu as PrepareGraphMeasureMenus but runs no graph. It only records a
        ''' default selection.
        ''' </summary>
        Public Sub PrepareGraphMeasureMenus_NoExecute()

            Dim bExecuted As Boolean = False
            menuSelectedMeasure.DropDownItems.Clear()
            menuSelectedMeasure.Tag = Nothing
            If Not QueryTableResult Is Nothing AndAlso 0 < QueryTableResult.QueryGraph2DAllMembers.Count Then
                Dim oQueryGraph2DAllMember As QueryGraph2DAllMember

                Dim oMenuItem As ToolStripMenuItem
                For Each oQueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                    oQueryGraph2DAllMember.IQueryGraph2DStyle = Me
                    If oQueryGraph2DAllMember.IsAllMeasure Then
                        If oQueryGraph2DAllMember.CheckAllName Then
                            oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                        Else
                            oMenuItem = New ToolStripMenuItem("All")
                        End If
                    Else
                        If oQueryGraph2DAllMember.IsPairMeasure Then
                            oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                        Else
                            oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                        End If
                    End If
                    oMenuItem.Image = ImageList16.Images.Item(101)
                    oMenuItem.Tag = oQueryGraph2DAllMember

                    AddHandler oMenuItem.Click, AddressOf OnMenuStandardGraph
                    menuSelectedMeasure.DropDownItems.Add(oMenuItem)
                    If Not bExecuted Then
                        If QueryTableResult.IsInternalExecution Then
                            If QueryTableResult.LastMeasureName <> "" AndAlso QueryTableResult.LastMeasureName.Equals(oQueryGraph2DAllMember.GraphName) Then
                                bExecuted = True
                            End If
                        Else
                            If QueryTableResult.LastMeasureName <> "" AndAlso QueryTableResult.LastMeasureName.Equals(oQueryGraph2DAllMember.GraphName) Then
                                bExecuted = True
                            End If
                        End If
                    End If

                Next
            End If
            ' The first IsPairMeasure member becomes both menuSelectedMeasure.Tag and
            ' LastMeasureName. If no member is a pair measure, Tag stays Nothing from the reset
            ' above and LastMeasureName keeps its earlier value. The loop runs whenever
            ' QueryTableResult exists, and an empty member list simply gives no iterations.
            Dim oQueryGraph2DAllMember_Select As QueryGraph2DAllMember
            If Not QueryTableResult Is Nothing Then
                For Each oQueryGraph2DAllMember_Select In QueryTableResult.QueryGraph2DAllMembers
                    If oQueryGraph2DAllMember_Select.IsPairMeasure Then
                        menuSelectedMeasure.Tag = oQueryGraph2DAllMember_Select
                        QueryTableResult.LastMeasureName = oQueryGraph2DAllMember_Select.GraphName
                        Exit For
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Each handler from here on differs only in the InternalDrillTypeEnum value it passes. The
        ''' sender and event arguments reach ExecuteInternalQuery untouched, so the menu item that
        ''' raised the event is still available to that method.
        ''' </summary>
        Protected Overrides Sub DrillDownLevelMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillDownLevel, sender, e)
        End Sub

        ''' <summary>
        ''' The "MoreOptions" handlers pass the matching Options enum value rather than the plain
        ''' drill value.
        ''' </summary>
        Protected Overrides Sub DrillDownLevelMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillDownLevelOptions, sender, e)
        End Sub

        Protected Overrides Sub DrillDownMemberMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillDownMember, sender, e)
        End Sub

        Protected Overrides Sub DrillDownMemberMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillDownMemberOptions, sender, e)
        End Sub

        ''' <summary>
        ''' The cell-based drills use their own enum values, DrillDownOnCell and DrillUpOnCell,
        ''' which are separate from the member, level and set drills.
        ''' </summary>
        Protected Overrides Sub DrillDownOnCell(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillDownOnCell, sender, e)
        End Sub

        Protected Overrides Sub DrillDownSetMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillDownSet, sender, e)
        End Sub

        Protected Overrides Sub DrillDownSetMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillDownSetOptions, sender, e)
        End Sub

        Protected Overrides Sub DrillUpMemberMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillUpMember, sender, e)
        End Sub

        Protected Overrides Sub DrillUpMemberMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillUpMemberOptions, sender, e)
        End Sub

        Protected Overrides Sub DrillUpOnCell(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillUpOnCell, sender, e)
        End Sub

        Protected Overrides Sub DrillUpSetMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillUpSet, sender, e)
        End Sub

        Protected Overrides Sub DrillUpSetMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.DrillUpSetOptions, sender, e)
        End Sub

        ''' <summary>
        ''' Filter actions come in three kinds (plain, fast and options), each mapped to its own
        ''' enum value.
        ''' </summary>
        Protected Overrides Sub OnFilterMember(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.FilterMember, sender, e)
        End Sub

        ''' <summary>
        ''' Not marked Overrides, so this handler is a member of this class and is reached only
        ''' where it is wired up explicitly.
        ''' </summary>
        Protected Sub OnFilterFastMember(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.FilterMemberFast, sender, e)
        End Sub

        Public Overrides Sub OnFilterMemberMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.FilterMemberOptions, sender, e)
        End Sub


        ''' <summary>
        ''' Isolate actions mirror the filter ones: options, plain and fast each pass their own enum
        ''' value.
        ''' </summary>
        Public Overrides Sub OnIsolateMemberMoreOptions(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.IsolateMemberOptions, sender, e)
        End Sub

        Protected Overrides Sub OnIsolateMember(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.IsolateMember, sender, e)
        End Sub
        Protected Sub OnIsolateFastMember(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.IsolateFastMember, sender, e)
        End Sub

        ''' <summary>
        ''' Push-to-filter goes through the same ExecuteInternalQuery path, using the PushToFilter
        ''' value.
        ''' </summary>
        Public Overrides Sub OnMenuPushToFilter(ByVal sender As Object, ByVal e As System.EventArgs)
            CubePlayerResultsTableSource.ExecuteInternalQuery(InternalDrillTypeEnum.PushToFilter, sender, e)
        End Sub

        ''' <summary>
        ''' The Handles clause ties GraphControl.MouseDown to this override, and the body passes the
        ''' event straight to the base implementation.
        ''' </summary>
        Protected Overrides Sub OnGraphControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl.MouseDown
            MyBase.OnGraphControlMouseDown(sender, e)
        End Sub


    End Class
End Namespace
