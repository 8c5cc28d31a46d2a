' Handles the table grid's menu events: switching the grid to full display mode and building
' drill-down submenus that list the levels below a chosen member. The display-mode handler updates
' the mode in two places, then rebuilds the cellset, sizes the grid and shows it, in that order.
' Each submenu builder starts at the level directly below the member and follows NextLevel until
' it reaches Nothing, adding one item per level tagged with that Level and one leading item tagged
' with the member itself. The "Internal" builders put these items under three group entries marked
' "(-)", "(+)" and "(H)", while the flat builders add them straight to the given menu. Overloads
' taking an ADOMD Member look the level up in mvarCurrentCube by LevelName, and the overloads
' taking a parser member read its Level directly. Exceptions in the builders are swallowed, so a
' failure partway through leaves a partly built menu.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1Chart
Imports GarroTix.WinForms
Imports GarroTix.WinForms.Dialogs
Imports GarroTix.WinForms.Controls
Imports GarroTix.Common.Expressions
Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryDimensionsView
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QuerySolution
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.ControlsLocalization
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region " -------------------- INTERFACE IMPLEMENTATIONS -------------------- "

#End Region

#Region " -------------------- MENU EVENTS -------------------- "

#Region " --- DISPLAY MODE --- "
    ''' <summary>
    ''' Only acts when the mode is not already Full, so a repeated click just flips the cursor.
    ''' Otherwise the steps run in order: reset the hierarchy counters, rebuild the cellset,
    ''' autosize rows and columns, apply fixed column widths, then redraw. Autosizing before the
    ''' cellset is rebuilt would measure stale content.
    ''' </summary>
    Public Overridable Sub OnMenuTableDisplayFull(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        If mvarDisplayMode <> DisplayModeEnum.Full Then
            'Asign
            mvarDisplayMode = DisplayModeEnum.Full
            ' The query context's display mode is set to the same value as the local field so the
            ' two stay in agreement.
            mvarIQueryDisplayMode.QueryDisplayMode = DisplayModeEnum.Full

            ' For columns in hierarchy
            Me.QueryTableResult.ChangeDisplayTypeResetCounters()
            ' Build cellset
            DisplayCellsetFull(False, False)
            ' The wait cursor is set again before autosizing. The cursor is only returned to
            ' Default at the end of the method.
            Me.Cursor = Cursors.WaitCursor
            'Autosize
            Me.QueryTableResult.AutoSizeRandC(Me.GridQueryControl)
            'Adjust column size
            SetTableExtendedTableProperties_SetFixColumnWidth(False)

            'Put on the screen
            Me.GridQueryControl.Redraw = True
            ' Redraw and visibility are turned on only after every layout step, so the grid is
            ' first shown in its final sized state.
            Me.GridQueryControl.Visible = True
        End If
        ' Runs on both paths, including when the mode was already Full.
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region " --- PREPARE DESCENDANT MEMBERS --- "
    ''' <summary>
    ''' Builds three group entries under MyMenu, "(-)" remove parent, "(+)" preserve parent and
    ''' "(H)" hierarchical, each holding the same items with a matching caption prefix. Nothing is
    ''' added if the member has no level, no children, or sits on the last level. Example: a member
    ''' on Year, with Quarter and Month below, gives each group four entries (member, separator,
    ''' Quarter, Month). MyMenu then receives five entries: group, separator, group, separator,
    ''' group.
    ''' </summary>
    Friend Sub PrepareInternalDescendantLevels(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember, ByRef MyMenu As ToolStripMenuItem)
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyItem, MyItemRemoveAll, MyItemKeepAll, MyItemHier As ToolStripMenuItem

        ' Any exception ends the build silently. Groups already added to MyMenu stay in place.
        Try
            If MyMember.Level Is Nothing Then GoTo eFinally
            If MyMember.ChildCount <= 0 Then GoTo eFinally
            If MyMember.Level.NextLevel Is Nothing Then GoTo eFinally
            ' Image 33 is used for group headers and member items. Level items take their icon
            ' from IconHelper based on level depth.
            MyItemRemoveAll = New ToolStripMenuItem("(-) " & My.Resources.CubePlayerLocalization.Z0070_REMOVE_PARENT, ImageList16Olap.Images(33))
            MyItemRemoveAll.Tag = "(-)"
            MyLevel = MyMember.Level.NextLevel
            ' The member item comes first and carries the member in its Tag, while level items
            ' carry a Level. The two kinds are wired to different click handlers.
            MyItem = New ToolStripMenuItem("(-) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyItemRemoveAll.DropDownItems.Add(MyItem)
            MyItemRemoveAll.DropDownItems.Add(New ToolStripSeparator)
            ' The walk begins one level below the member, so the member's own level is never
            ' listed. The If/Else amounts to stepping to NextLevel, and it ends after the deepest
            ' level.
            Do Until (MyLevel Is Nothing)
                MyItem = New ToolStripMenuItem("(-) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemRemoveAll.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemRemoveAll)

            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            MyItemKeepAll = New ToolStripMenuItem("(+) " & My.Resources.CubePlayerLocalization.Z0070_PRESERVE_PARENT, ImageList16Olap.Images(33))
            MyItemKeepAll.Tag = "(+)"
            ' MyLevel is Nothing after the previous loop, so it is reset to the level below the
            ' member before this group is built.
            MyLevel = MyMember.Level.NextLevel
            MyItem = New ToolStripMenuItem("(+) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyItemKeepAll.DropDownItems.Add(MyItem)
            MyItemKeepAll.DropDownItems.Add(New ToolStripSeparator())
            Do Until MyLevel Is Nothing
                MyItem = New ToolStripMenuItem("(+) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemKeepAll.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemKeepAll)
            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            MyItemHier = New ToolStripMenuItem("(H) " & My.Resources.CubePlayerLocalization.Z0070_HIERARCHICAL, ImageList16Olap.Images(33))
            MyItemHier.Tag = "(H)"
            ' Reset again for the hierarchical group, for the same reason.
            MyLevel = MyMember.Level.NextLevel
            MyItem = New ToolStripMenuItem("(H) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyItemHier.DropDownItems.Add(MyItem)
            MyItemHier.DropDownItems.Add(New ToolStripSeparator())
            Do Until MyLevel Is Nothing
                MyItem = New ToolStripMenuItem("(H) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemHier.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemHier)
        Catch MyException As Exception
        End Try
' Target of the guard jumps. Unlike the flat builders, no handler or visibility cleanup is done
' here.
eFinally:
    End Sub

    ''' <summary>
    ''' Same three-group layout as the parser-member overload. Here the level is found through
    ''' mvarCurrentCube.LevelFromUniqueName using the member's LevelName, and that lookup is
    ''' repeated for each group. The "(-)" header is created before the guards run but is only added
    ''' to MyMenu once they pass.
    ''' </summary>
    Friend Sub PrepareInternalDescendantLevels(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyMenu As ToolStripMenuItem)
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyItem, MyItemRemoveAll, MyItemKeepAll, MyItemHier As ToolStripMenuItem

        Try
            MyItemRemoveAll = New ToolStripMenuItem("(-) " & My.Resources.CubePlayerLocalization.Z0070_REMOVE_PARENT, ImageList16Olap.Images(33))
            MyItemRemoveAll.Tag = "(-)"
            MyLevel = Nothing
            ' A member with zero (or a negative) child count gets no entries at all.
            If MyMember.ChildCount <= 0 Then GoTo eFinally
            MyLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
            ' If the cube has no level for this LevelName, or that level is the last one, the
            ' method exits before anything is added.
            If MyLevel Is Nothing Then GoTo eFinally
            If MyLevel.NextLevel Is Nothing Then GoTo eFinally
            MyLevel = MyLevel.NextLevel
            MyItem = New ToolStripMenuItem("(-) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyItemRemoveAll.DropDownItems.Add(MyItem)
            MyItemRemoveAll.DropDownItems.Add(New ToolStripSeparator)
            Do Until (MyLevel Is Nothing)
                MyItem = New ToolStripMenuItem("(-) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemRemoveAll.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemRemoveAll)

            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            MyItemKeepAll = New ToolStripMenuItem("(+) " & My.Resources.CubePlayerLocalization.Z0070_PRESERVE_PARENT, ImageList16Olap.Images(33))
            MyItemKeepAll.Tag = "(+)"
            ' The level is looked up again, since the previous loop left MyLevel at Nothing. If
            ' this lookup fails, MyMenu keeps only the "(-)" group and its separator.
            MyLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
            If MyLevel Is Nothing Then GoTo eFinally
            If MyLevel.NextLevel Is Nothing Then GoTo eFinally
            MyLevel = MyLevel.NextLevel
            MyItem = New ToolStripMenuItem("(+) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyItemKeepAll.DropDownItems.Add(MyItem)
            MyItemKeepAll.DropDownItems.Add(New ToolStripSeparator())
            Do Until MyLevel Is Nothing
                MyItem = New ToolStripMenuItem("(+) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemKeepAll.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemKeepAll)
            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            MyItemHier = New ToolStripMenuItem("(H) " & My.Resources.CubePlayerLocalization.Z0070_HIERARCHICAL, ImageList16Olap.Images(33))
            MyItemHier.Tag = "(H)"
            ' The third lookup follows the same rule: a failure here leaves the first two groups
            ' in place.
            MyLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
            If MyLevel Is Nothing Then GoTo eFinally
            If MyLevel.NextLevel Is Nothing Then GoTo eFinally
            MyLevel = MyLevel.NextLevel
            MyItem = New ToolStripMenuItem("(H) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyItemHier.DropDownItems.Add(MyItem)
            MyItemHier.DropDownItems.Add(New ToolStripSeparator())
            Do Until MyLevel Is Nothing
                MyItem = New ToolStripMenuItem("(H) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemHier.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemHier)
        Catch MyException As Exception
        End Try
eFinally:
    End Sub

    ''' <summary>
    ''' Flat version for a parser member. It adds a "(-)" block and then a "(+)" block straight to
    ''' MyMenu, with no hierarchical block. Example: a member on Year, with Quarter and Month below,
    ''' yields nine entries: (-) member, separator, (-) Quarter, (-) Month, separator, (+) member,
    ''' separator, (+) Quarter, (+) Month.
    ''' </summary>
    Friend Sub PrepareDescendantLevels(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember, ByRef MyMenu As ToolStripMenuItem)
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyItem As ToolStripMenuItem

        Try
            If MyMember.Level Is Nothing Then GoTo eFinally
            If MyMember.ChildCount <= 0 Then GoTo eFinally
            If MyMember.Level.NextLevel Is Nothing Then GoTo eFinally
            MyLevel = MyMember.Level.NextLevel
            MyItem = New ToolStripMenuItem("(-) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)
            MyMenu.DropDownItems.Add(New ToolStripSeparator)
            Do Until (MyLevel Is Nothing)
                ' Level items are wired to DrillDownMemberDescendantLevel. The member item above
                ' uses DrillDownMemberMenuClicked.
                MyItem = New ToolStripMenuItem("(-) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyMenu.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop

            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            ' These guards repeat the ones at the top. Since the same member is checked, they pass
            ' whenever the first block was built.
            If MyMember.Level Is Nothing Then GoTo eFinally
            If MyMember.ChildCount <= 0 Then GoTo eFinally
            If MyMember.Level.NextLevel Is Nothing Then GoTo eFinally
            MyLevel = MyMember.Level.NextLevel
            MyItem = New ToolStripMenuItem("(+) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)
            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            Do Until MyLevel Is Nothing
                MyItem = New ToolStripMenuItem("(+) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyMenu.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
        Catch MyException As Exception
        End Try
' Reached on every path: after a guard exit, after normal completion, and after a swallowed
' exception. When MyMenu now holds items, its own Click handler is detached, so clicking the
' parent only opens the submenu instead of drilling. An empty MyMenu keeps its handler and acts
' directly.
eFinally:
        'Add/remove events for event sink
        If MyMenu.DropDownItems.Count > 0 Then RemoveHandler MyMenu.Click, AddressOf Me.DrillDownMemberMenuClicked
        ' The owner item is made visible even when no drill-down entries were added.
        If MyMenu.OwnerItem IsNot Nothing Then MyMenu.OwnerItem.Visible = True
    End Sub
    ''' <summary>
    ''' Flat version for an ADOMD member. It builds one block, with captions that carry no "(-)" or
    ''' "(+)" prefix. A child count of zero goes to eFinally, where handler and owner cleanup still
    ''' run. A failed level lookup, or a member on the last level, jumps to no_items and skips that
    ''' cleanup, so the handler and the owner's visibility are left as they were.
    ''' </summary>
    Friend Sub PrepareDescendantLevels(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyMenu As ToolStripMenuItem)
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyItem As ToolStripMenuItem

        Try
            MyLevel = Nothing
            If MyMember.ChildCount <= 0 Then GoTo eFinally
            ' The level comes from the current cube through the member's LevelName.
            MyLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
            If MyLevel Is Nothing Then GoTo no_items
            If MyLevel.NextLevel Is Nothing Then GoTo no_items
            MyLevel = MyLevel.NextLevel
            ' The member item's caption is the bare member caption, unlike the prefixed captions
            ' used by the other builders.
            MyItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownMemberMenuClicked)
            MyItem.Tag = MyMember
            MyMenu.DropDownItems.Add(MyItem)
            MyMenu.DropDownItems.Add(New ToolStripSeparator)
            Do Until (MyLevel Is Nothing)
                MyItem = New ToolStripMenuItem(MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownMemberDescendantLevel)
                MyItem.Tag = MyLevel
                MyMenu.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
        Catch MyException As Exception
        End Try
eFinally:
        'Add/remove events for event sink
        If MyMenu.DropDownItems.Count > 0 Then RemoveHandler MyMenu.Click, AddressOf Me.DrillDownMemberMenuClicked
        If MyMenu.OwnerItem IsNot Nothing Then MyMenu.OwnerItem.Visible = True
' Target for the level-lookup failures, placed after the cleanup so that cleanup is skipped.
no_items:
    End Sub

    ''' <summary>
    ''' Same three-group structure as PrepareInternalDescendantLevels, but the items are wired to
    ''' the set handlers: DrillDownSetMenuClicked for the member and DrillDownSetDescendantLevel for
    ''' each level. The guards are the same: no level, no children, or last level means nothing is
    ''' added.
    ''' </summary>
    Friend Sub PrepareInternalSetDescendantLevels(ByRef MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember, ByRef MyMenu As ToolStripMenuItem)
        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyItem, MyItemRemoveAll, MyItemKeepAll, MyItemHier As ToolStripMenuItem

        Try
            If MyMember.Level Is Nothing Then GoTo eFinally
            If MyMember.ChildCount <= 0 Then GoTo eFinally
            If MyMember.Level.NextLevel Is Nothing Then GoTo eFinally
            MyLevel = MyMember.Level.NextLevel
            MyItemRemoveAll = New ToolStripMenuItem("(-) " & My.Resources.CubePlayerLocalization.Z0070_REMOVE_PARENT, ImageList16Olap.Images(33))
            MyItemRemoveAll.Tag = "(-)"
            MyItem = New ToolStripMenuItem("(-) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownSetMenuClicked)
            MyItem.Tag = MyMember
            MyItemRemoveAll.DropDownItems.Add(MyItem)
            MyItemRemoveAll.DropDownItems.Add(New ToolStripSeparator)
            Do Until (MyLevel Is Nothing)
                MyItem = New ToolStripMenuItem("(-) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownSetDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemRemoveAll.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemRemoveAll)

            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            ' Reset to the level below the member, because the "(-)" loop ended with MyLevel at
            ' Nothing.
            MyLevel = MyMember.Level.NextLevel
            MyItemKeepAll = New ToolStripMenuItem("(+) " & My.Resources.CubePlayerLocalization.Z0070_PRESERVE_PARENT, ImageList16Olap.Images(33))
            MyItemKeepAll.Tag = "(+)"
            MyItem = New ToolStripMenuItem("(+) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownSetMenuClicked)
            MyItem.Tag = MyMember
            MyItemKeepAll.DropDownItems.Add(MyItem)
            MyItemKeepAll.DropDownItems.Add(New ToolStripSeparator())
            Do Until MyLevel Is Nothing
                MyItem = New ToolStripMenuItem("(+) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownSetDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemKeepAll.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemKeepAll)
            MyMenu.DropDownItems.Add(New ToolStripSeparator())
            ' Reset once more before building the hierarchical group.
            MyLevel = MyMember.Level.NextLevel
            MyItemHier = New ToolStripMenuItem("(H) " & My.Resources.CubePlayerLocalization.Z0070_HIERARCHICAL, ImageList16Olap.Images(33))
            MyItemHier.Tag = "(H)"
            MyItem = New ToolStripMenuItem("(H) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf Me.DrillDownSetMenuClicked)
            MyItem.Tag = MyMember
            MyItemHier.DropDownItems.Add(MyItem)
            MyItemHier.DropDownItems.Add(New ToolStripSeparator())
            Do Until MyLevel Is Nothing
                MyItem = New ToolStripMenuItem("(H) - " & MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf Me.DrillDownSetDescendantLevel)
                MyItem.Tag = MyLevel
                MyItemHier.DropDownItems.Add(MyItem)
                If Not MyLevel.NextLevel Is Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If
            Loop
            MyMenu.DropDownItems.Add(MyItemHier)
        Catch MyException As Exception
        End Try
' The guard target does no cleanup, matching the other Internal builders.
eFinally:
    End Sub

#End Region

#End Region

End Class
End Namespace
