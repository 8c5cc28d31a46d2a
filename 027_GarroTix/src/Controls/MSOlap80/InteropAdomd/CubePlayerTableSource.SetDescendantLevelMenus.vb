' Builds drill-down menus that let the user pick a deeper level of a member's hierarchy in the
' cube player grid. Each builder starts from the member's level and follows the NextLevel chain to
' the bottom of the hierarchy. It adds one menu item per deeper level, wired to
' DrillDownSetDescendantLevel and holding that Level in its Tag. The two
' PrepareSetDescendantLevels overloads differ only in how they find the starting level: directly
' from a parsed grid member, or by looking up an ADOMD member's level name in the current cube.
' PrepareInternalSetDescendantLevels builds the same level list three times, under remove-parent,
' preserve-parent and hierarchical submenus. Exceptions are swallowed, so whatever items were
' added before a failure stay in the menu.
Imports GarroTix.Common
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.ExceptionHelper

Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase.MDXHelper

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        'DrillDown Related Operations
        Friend Sub PrepareSetDescendantLevels(ByRef MyMember As QueryTableParserMember, ByRef MyMenu As ToolStripMenuItem)
            ' Nothing is added unless the member has a level, at least one child, and a level
            ' below its own. Exit Try jumps past End Try, so the handler and visibility steps
            ' after the block still run on these early exits.
            Try
                Dim MenuItem As ToolStripMenuItem
                Dim NextLevel As Level
                If MyMember.Level Is Nothing Then Exit Try
                If MyMember.ChildCount <= 0 Then Exit Try
                If MyMember.Level.NextLevel Is Nothing Then Exit Try
                NextLevel = MyMember.Level.NextLevel
                ' This first item stands for the member itself. It keeps DrillDownSetMenuClicked
                ' and carries the member in its Tag, unlike the level items below, whose Tag is a
                ' Level.
                MenuItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownSetMenuClicked)
                MenuItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MenuItem)
                MyMenu.DropDownItems.Add(New ToolStripSeparator)
                ' Walks from the level just below the member's down to the last level. Example:
                ' with levels A > B > C > D and a member at B, the menu becomes member, separator,
                ' C, D.
                While Not NextLevel Is Nothing
                    MenuItem = New ToolStripMenuItem(NextLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(NextLevel.Depth)), AddressOf DrillDownSetDescendantLevel)
                    MenuItem.Tag = NextLevel
                    MyMenu.DropDownItems.Add(MenuItem)
                    If Not NextLevel.NextLevel Is Nothing Then
                        NextLevel = NextLevel.NextLevel
                    Else
                        NextLevel = Nothing
                    End If
                End While
            Catch ex As Exception
            End Try
            ' Once the menu holds subitems it opens a submenu, so its own DrillDownSetMenuClicked
            ' handler is detached and a click on the parent no longer fires a drill-down. The
            ' count includes any items that were there before this call.
            If MyMenu.DropDownItems.Count > 0 Then RemoveHandler MyMenu.Click, AddressOf DrillDownSetMenuClicked
            ' The owner is shown even when nothing was added, for example for a member with no
            ' children.
            If Not MyMenu.OwnerItem Is Nothing Then
                MyMenu.OwnerItem.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' Builds the same menu as the overload above, but an ADOMD member gives only its level's
        ''' unique name. The starting level is therefore resolved through
        ''' mvarCurrentCube.LevelFromUniqueName, and a name the cube cannot resolve adds nothing.
        ''' </summary>
        Friend Sub PrepareSetDescendantLevels(ByRef MyMember As AdomdClient.Member, ByRef MyMenu As ToolStripMenuItem)
            Try

                Dim MenuItem As ToolStripMenuItem
                Dim NextLevel As Level = Nothing
                If MyMember.ChildCount <= 0 Then Exit Try
                NextLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                If NextLevel Is Nothing Then Exit Try
                If NextLevel.NextLevel Is Nothing Then Exit Try
                NextLevel = NextLevel.NextLevel
                MenuItem = New ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownSetMenuClicked)
                MenuItem.Tag = MyMember
                MyMenu.DropDownItems.Add(MenuItem)
                MyMenu.DropDownItems.Add(New ToolStripSeparator)
                While Not NextLevel Is Nothing
                    MenuItem = New ToolStripMenuItem(NextLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(NextLevel.Depth)), AddressOf DrillDownSetDescendantLevel)
                    MenuItem.Tag = NextLevel
                    MyMenu.DropDownItems.Add(MenuItem)
                    If Not NextLevel.NextLevel Is Nothing Then
                        NextLevel = NextLevel.NextLevel
                    Else
                        NextLevel = Nothing
                    End If
                End While
            Catch ex As Exception
            End Try
            If MyMenu.DropDownItems.Count > 0 Then RemoveHandler MyMenu.Click, AddressOf DrillDownSetMenuClicked
            If Not MyMenu.OwnerItem Is Nothing Then
                MyMenu.OwnerItem.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' Builds three sibling submenus, each listing the member and its deeper levels. The group
        ''' is marked by the Tag string on its submenu and by the prefix on every caption. Unlike
        ''' the other builders, this one detaches no click handler and leaves the owner's visibility
        ''' untouched.
        ''' </summary>
        Friend Sub PrepareInternalSetDescendantLevels(ByRef MyMember As AdomdClient.Member, ByRef MyMenu As ToolStripMenuItem)
            Dim ChildCount As Integer = 0
            Try

                Dim MenuItem As ToolStripMenuItem
                Dim HierarchicalMenu As ToolStripMenuItem
                Dim RemoveParentMenu As ToolStripMenuItem
                Dim PreserveParentMenu As ToolStripMenuItem
                Dim NextLevel As Level
                ' Created before the checks but attached to MyMenu only after it is filled, so an
                ' early exit or exception leaves this group out entirely.
                RemoveParentMenu = New ToolStripMenuItem("(-) " & My.Resources.CubePlayerLocalization.Z0070_REMOVE_PARENT, ImageList16Olap.Images(33))
                RemoveParentMenu.Tag = "(-)"
                NextLevel = Nothing
                If MyMember.ChildCount <= 0 Then Exit Try
                NextLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                If NextLevel Is Nothing Then Exit Try
                If NextLevel.NextLevel Is Nothing Then Exit Try
                NextLevel = NextLevel.NextLevel

                ' Here the member's own item is wired to DrillDownSetDescendantLevel and tagged
                ' with the level directly below the member. That is the same Level as the first
                ' level item that follows.
                MenuItem = New ToolStripMenuItem("(-) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownSetDescendantLevel)
                MenuItem.Tag = NextLevel
                RemoveParentMenu.DropDownItems.Add(MenuItem)
                RemoveParentMenu.DropDownItems.Add(New ToolStripSeparator)
                While Not NextLevel Is Nothing
                    MenuItem = New ToolStripMenuItem("(-) - " & NextLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(NextLevel.Depth)), AddressOf DrillDownSetDescendantLevel)
                    MenuItem.Tag = NextLevel
                    RemoveParentMenu.DropDownItems.Add(MenuItem)

                    If Not NextLevel.NextLevel Is Nothing Then
                        NextLevel = NextLevel.NextLevel
                    Else
                        NextLevel = Nothing
                    End If
                End While
                ' From this point an early exit keeps the groups already attached. For example, a
                ' failing level lookup for the preserve-parent group leaves only the remove-parent
                ' group and its separator.
                MyMenu.DropDownItems.Add(RemoveParentMenu)
                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                PreserveParentMenu = New ToolStripMenuItem("(+) " & My.Resources.CubePlayerLocalization.Z0070_PRESERVE_PARENT, ImageList16Olap.Images(33))
                PreserveParentMenu.Tag = "(+)"
                ' The starting level is looked up again because the previous loop walked NextLevel
                ' down to Nothing.
                NextLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                If NextLevel Is Nothing Then Exit Try
                If NextLevel.NextLevel Is Nothing Then Exit Try
                NextLevel = NextLevel.NextLevel

                MenuItem = New ToolStripMenuItem("(+) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownSetDescendantLevel)
                MenuItem.Tag = NextLevel
                PreserveParentMenu.DropDownItems.Add(MenuItem)
                PreserveParentMenu.DropDownItems.Add(New ToolStripSeparator)
                While Not NextLevel Is Nothing
                    MenuItem = New ToolStripMenuItem("(+) - " & NextLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(NextLevel.Depth)), AddressOf DrillDownSetDescendantLevel)
                    MenuItem.Tag = NextLevel
                    PreserveParentMenu.DropDownItems.Add(MenuItem)

                    If Not NextLevel.NextLevel Is Nothing Then
                        NextLevel = NextLevel.NextLevel
                    Else
                        NextLevel = Nothing
                    End If
                End While
                MyMenu.DropDownItems.Add(PreserveParentMenu)
                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                ' The hierarchical group is added last, and no trailing separator follows it.
                HierarchicalMenu = New ToolStripMenuItem("(H) " & My.Resources.CubePlayerLocalization.Z0070_HIERARCHICAL, ImageList16Olap.Images(33))
                HierarchicalMenu.Tag = "(H)"
                NextLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                If NextLevel Is Nothing Then Exit Try
                If NextLevel.NextLevel Is Nothing Then Exit Try
                NextLevel = NextLevel.NextLevel

                MenuItem = New ToolStripMenuItem("(H) - " & MyMember.Caption, ImageList16Olap.Images(33), AddressOf DrillDownSetDescendantLevel)
                MenuItem.Tag = NextLevel
                HierarchicalMenu.DropDownItems.Add(MenuItem)
                HierarchicalMenu.DropDownItems.Add(New ToolStripSeparator)
                While Not NextLevel Is Nothing
                    MenuItem = New ToolStripMenuItem("(H) - " & NextLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(NextLevel.Depth)), AddressOf DrillDownSetDescendantLevel)
                    MenuItem.Tag = NextLevel
                    HierarchicalMenu.DropDownItems.Add(MenuItem)

                    If Not NextLevel.NextLevel Is Nothing Then
                        NextLevel = NextLevel.NextLevel
                    Else
                        NextLevel = Nothing
                    End If
                End While
                MyMenu.DropDownItems.Add(HierarchicalMenu)
            Catch ex As Exception
            End Try

        End Sub

    End Class
End Namespace
