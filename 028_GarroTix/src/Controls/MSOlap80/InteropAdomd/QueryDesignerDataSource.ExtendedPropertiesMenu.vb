' Builds the drop-down contents of two context menus: one of navigation and drill options for a
' single member, and a fixed list of set functions. Each member item stores its target in Tag,
' either the member or a level, so the shared click handlers know what to act on.
' PrepareExtendedPropertiesMenu first clears the menu, then picks groups of items from the
' member's level, its option value and the server type. It enables and shows the menu only when at
' least one item was added. PrepareInnerSetFunction appends items that all go to one handler.
#Region " Imports "
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports System.IO.Path
Imports System.Diagnostics.Debug
Imports System.Drawing
Imports System.Drawing.Graphics
Imports System.Windows.Forms
Imports System.Windows.Forms.Form
Imports System.Windows.Forms.DockStyle
Imports System.Windows.Forms.AnchorStyles
Imports System.Windows.Forms.BorderStyle
Imports System.Windows.Forms.DialogResult
Imports System.Windows.Forms.MessageBox
Imports System.Windows.Forms.FlatStyle
Imports System.Windows.Forms.MouseButtons
Imports System.Windows.Forms.DrawMode
Imports System.Windows.Forms.DateTimePickerFormat
Imports System.Windows.Forms.ComboBoxStyle
Imports System.Windows.Forms.TabAlignment
Imports System.Windows.Forms.VisualStyles.VisualStyleRenderer
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid.SourceTypeEnum
Imports C1.Win.C1FlexGrid.ScopeTypeEnum

Imports GarroTix.Common.Tooltips.ToolTipManager

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports C1.Win.C1Ribbon

Imports GarroTix.Controls.Base

Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Controls.MSOlap80.InteropAdomd.Internal

Imports GarroTix.Controls.MSOlap80.InteropAdomd.MDX
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Solution
Imports GarroTix.Controls.MSOlap80.InteropAdomd.DimensionSource
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextSource
#End Region
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " Methods "
    ''' <summary>
    ''' Appends a pair of range items for myMember, then a separator. Both items share the image and
    ''' the Tag, and only the arrow placement in the caption differs. Errors are swallowed, so a
    ''' failure after the first Add leaves a lone item with no separator.
    ''' </summary>
    Private Sub createMenuFromStartUpToEnd( _
        ByVal myMember As Object, _
        ByRef mymenu As ToolStripMenuItem, _
        ByVal Cap As String, ByVal img As Image)

        Try

            ' For Cap "Year" the captions are ">>> : Year" and then "Year: <<<".
            Dim m As New ToolStripMenuItem(">>> : " & Cap, img, _
                New EventHandler(AddressOf FromStartMenuClicked))
            m.Tag = myMember
            mymenu.DropDownItems.Add(m)
            m = New ToolStripMenuItem(Cap & ": <<<", img, _
                New EventHandler(AddressOf UpToEndMenuClicked))
            m.Tag = myMember
            mymenu.DropDownItems.Add(m)
            mymenu.DropDownItems.Add(New ToolStripSeparator)

        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region " Methods: Functions Menus Events "
    Private Sub PrepareExtendedPropertiesMenu( _
        ByRef MyMember As CPMember, ByRef MyMenu As ToolStripMenuItem)

        Try

            ' Clearing first keeps items left over from the previously shown member from piling up
            ' on each call.
            MyMenu.DropDownItems.Clear()

            ' The level comes from the member itself, or failing that from its parent's level.
            ' With neither, the jump skips all item groups and the menu stays empty.
            Dim ParentLevel As Level = MyMember.ParentCPMemberLevel
            If IsNothing(ParentLevel) = True Then
                If IsNothing(MyMember.Parent.Level) = False Then
                    ParentLevel = MyMember.Parent.Level
                Else
                    ' Jumping to the label outside the Try skips every group. The menu keeps its
                    ' current Enabled and Visible state because nothing was added.
                    GoTo CreateMenuItems
                End If
            End If

            ' Previous, next, parallel and range items are only offered when the level reports a
            ' positive cardinality.
            If ParentLevel.Cardinality > 0 Then

                ' Option values 0 to 2 and HideAndDrill get no sibling navigation.
                If MyMember.CPMemberOption > 2 AndAlso _
                    MyMember.CPMemberOption <> CPMember.CPOption.HideAndDrill Then

                    Dim m As New ToolStripMenuItem( _
                        My.Resources.CubePlayerLocalization.Z0075_PrevMember, _
                        ImageList16Olap.Images(33), New EventHandler(AddressOf PrevMemberMenuClicked))
                    m.Tag = MyMember
                    MyMenu.DropDownItems.Add(m)

                    m = New ToolStripMenuItem( _
                        My.Resources.CubePlayerLocalization.Z0075_NextMember, _
                        ImageList16Olap.Images(33), New EventHandler(AddressOf NextMemberMenuClicked))
                    m.Tag = MyMember
                    MyMenu.DropDownItems.Add(m)
                    MyMenu.DropDownItems.Add(New ToolStripSeparator)

                    ' The parallel item is added only for time hierarchies and brings its own
                    ' separator.
                    If MyMember.Heirarchy.IsTimeHierarchy Then
                        m = New ToolStripMenuItem( _
                            My.Resources.CubePlayerLocalization.Z0075_ParallelMember, _
                            ImageList16Olap.Images(49), New EventHandler(AddressOf ParallelMenuClicked))
                        m.Tag = MyMember
                        MyMenu.DropDownItems.Add(m)
                        MyMenu.DropDownItems.Add(New ToolStripSeparator)
                    End If

                    ' The range items are skipped for Essbase. This test reads Server.ServerType,
                    ' while the set-function menu below reads Cube.ServerType.
                    If Server.ServerType <> OlapServerType.Essbase Then
                        FromStart_Or_ToEnd_Menu(MyMember, MyMenu)
                    End If

                End If

            End If

            If IsNothing(ParentLevel) Then GoTo CreateMenuItems

            ' Without a next level there is nothing to drill into. Only Ascendants is offered, and
            ' the child and level items are skipped.
            If IsNothing(ParentLevel.NextLevel) Then
                Dim m As New ToolStripMenuItem( _
                    My.Resources.CubePlayerLocalization.Z0075_Ascendants, _
                    ImageList16Olap.Images(33), New EventHandler(AddressOf AscendansMenuClicked))
                m.Tag = MyMember
                MyMenu.DropDownItems.Add(m)

                GoTo CreateMenuItems
            End If

            ' This test excludes IncludeChild rather than HideAndDrill. A member can therefore get
            ' first/last child items without previous/next, or the reverse.
            If MyMember.CPMemberOption > 2 AndAlso _
                MyMember.CPMemberOption <> CPMember.CPOption.IncludeChild Then

                Dim m As New ToolStripMenuItem( _
                    My.Resources.CubePlayerLocalization.Z0075_FirstChild, _
                    ImageList16Olap.Images(33), New EventHandler(AddressOf FirstChildMenuClicked))
                m.Tag = MyMember
                MyMenu.DropDownItems.Add(m)

                m = New ToolStripMenuItem( _
                    My.Resources.CubePlayerLocalization.Z0075_LastChild, _
                    ImageList16Olap.Images(33), New EventHandler(AddressOf LasttChildMenuClicked))
                m.Tag = MyMember
                MyMenu.DropDownItems.Add(m)

                m = New ToolStripMenuItem( _
                    My.Resources.CubePlayerLocalization.Z0075_Ascendants, _
                    ImageList16Olap.Images(33), New EventHandler(AddressOf AscendansMenuClicked))
                m.Tag = MyMember
                MyMenu.DropDownItems.Add(m)

            End If

            ' Drilling starts at the level right after ParentLevel. It is never Nothing here,
            ' because that case jumped away above.
            Dim subLevel As Level = ParentLevel.NextLevel

            ' The Children item is tagged with the member. The per-level items below are tagged
            ' with a Level, so their handler receives a different Tag type.
            Dim myItem As New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0075_Children & " - CHILDREN", _
                ImageList16Olap.Images(33), New EventHandler(AddressOf ChildrenMenuClicked))
            myItem.Tag = MyMember
            MyMenu.DropDownItems.Add(myItem)
            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            ' Walks the NextLevel chain to its end and adds one item per level. The icon is picked
            ' from the level depth. For example, with ParentLevel Year followed by Quarter and
            ' Month, the loop adds Quarter, then Month, then stops when Month.NextLevel is
            ' Nothing.
            While Not (subLevel Is Nothing)
                myItem = New ToolStripMenuItem(subLevel.Caption, _
                    ImageList16Olap.Images(IconHelper.GetLevelIconIndex(subLevel.Depth)), _
                    New EventHandler(AddressOf DrillDownMemberDescendantLevel))
                myItem.Tag = subLevel
                MyMenu.DropDownItems.Add(myItem)
                ' This branch is equivalent to advancing to NextLevel, which becomes Nothing at
                ' the last level and ends the loop.
                If IsNothing(subLevel.NextLevel) = False Then
                    subLevel = subLevel.NextLevel
                Else
                    subLevel = Nothing
                End If

            End While

        Catch ex As Exception
        End Try

' Both normal completion and any swallowed exception arrive here. Items added before a failure are
' still shown.
CreateMenuItems:

        ' The menu is only turned on, never turned off. An empty result leaves any earlier Enabled
        ' and Visible state untouched. The member is stored on the parent menu as well as on each
        ' item.
        If MyMenu.DropDownItems.Count > 0 Then
            MyMenu.Enabled = True
            MyMenu.Visible = True
            MyMenu.Tag = MyMember
            MenuMemberFunction_Sep.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Appends the set-function items to MyMenu without clearing it, so a second call on the same
    ''' menu duplicates them. None of the items gets a Tag, so inside OnMenuCreateInnerSetFunction
    ''' the clicked item itself is the only clue to which function was picked. Any exception stops
    ''' the list where it failed.
    ''' </summary>
    Private Sub PrepareInnerSetFunction(ByRef MyMenu As ToolStripMenuItem)

        Try
            Dim myMenuItem As New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            ' Separators split the list into top functions, remove/isolate/filter, ordering, and
            ' positional picks.
            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0032_ISOLATE)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            ' The localized caption gets " - Item(n)" appended. Any handler that compares captions
            ' must match the combined text.
            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0075_Item_n & " - Item(n)")
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)


            ' The bottom functions mirror the three top functions added at the start.
            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

            ' NONEMPTY and its separator are left out for Essbase cubes.
            If Cube.ServerType <> OlapServerType.Essbase Then
                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                myMenuItem = New ToolStripMenuItem( _
                    My.Resources.CubePlayerLocalization.Z0025_NONEMPTY)
                AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
                MyMenu.DropDownItems.Add(myMenuItem)
            End If

            ' Drill-down level is always the last item, after its own separator.
            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            myMenuItem = New ToolStripMenuItem( _
                My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL)
            AddHandler myMenuItem.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(myMenuItem)

        Catch ex As Exception
        End Try

    End Sub
#End Region

End Class
End Namespace
