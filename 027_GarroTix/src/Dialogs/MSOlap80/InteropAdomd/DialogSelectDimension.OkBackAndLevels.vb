' Finishes the dimension-selection dialog and drives its page navigation. OnButtonOkClick either
' collects checked Member and Measure nodes as ParserObject entries in mvarFilterParserObjects
' (filter mode) or builds a comma-and-pipe separated list of unique names in mvarMdxCommand. It
' then sets mvarDialogOk and hides the form so the caller can read those fields.
' OnButtonOkClick_External instead adds one member built from MojLevel and MojMember to the same
' filter collection. AddMeasure and AddFilter preselect a node in TreeViewDimensions, set the axis
' and mode radio buttons while mvarFirstPass is raised, and advance with OnButtonNext; ShowLevels
' fills TreeViewLevel with a hierarchy's levels and switches to page 2.
Option Explicit On
Option Strict On

#Region " Imports "

Imports System.Diagnostics.Debug
Imports System.Drawing
Imports System.Runtime.InteropServices

Imports C1.Win.C1FlexGrid

Imports GarroTix.Controls

Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.AlphaImageList

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

#End Region

Namespace Dialogs.MSOlap80.InteropAdomd

    Partial Public Class DialogSelectDimension
        Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region " Private Constants "

#End Region

#Region " Private Variables "

#End Region

#Region " Public Variables "

#End Region

#Region " Controls "

#End Region


#Region " On Button Ok "

        ''' <summary>
        ''' Every early Exit Sub in this handler leaves mvarDialogOk untouched and the form visible,
        ''' so the user stays in the dialog.
        ''' </summary>
        Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

            ' Cleared on every click so a second OK does not append to the previous command;
            ' mvarWithMemberExpression is not cleared here.
            mvarMdxCommand = ""

            Dim MySelectedNode As TreeNode
            Dim MyFilterSelectedNode As TreeNode
            Dim MyParserObject As ParserObject

            '*****************************************************************************************************************
            If RadioButtonFilter.Checked Then
                Try
                    ' The collection is created only when missing, so objects added by an earlier
                    ' click or by OnButtonOkClick_External stay in it and new ones are appended.
                    If mvarFilterParserObjects Is Nothing Then
                        mvarFilterParserObjects = New ParserObjects(True, True)
                    End If
                    ' With level mode also checked, the filter branch returns at once and the
                    ' dialog stays open.
                    If RadioButtonLevel.Checked = True Then
                        Exit Sub
                    End If

                    '-------------------------------------------------------------------------------------------------
                    If TreeViewControl.GetNodeCount(False) = 0 Then
                        ' An empty tree or a root with no children leaves nothing to collect, so
                        ' the dialog stays open.
                        Exit Sub
                    End If
                    MyFilterSelectedNode = TreeViewControl.Nodes(0) '---- Root 
                    If MyFilterSelectedNode.GetNodeCount(False) = 0 Then
                        Exit Sub
                    End If
                    ' Only direct children of the root are examined here; checked descendants are
                    ' collected by CheckFilterNodeSelected.
                    For Each MySelectedNode In MyFilterSelectedNode.Nodes
                        If MySelectedNode.Checked Then
                            If MySelectedNode.Tag IsNot Nothing Then
                                ' Select Case True runs the first case whose test is True; tags of
                                ' any other type are ignored, and because GetType Is compares
                                ' exact types, a subclass of Member or Measure would not match.
                                Select Case True
                                    Case MySelectedNode.Tag.GetType Is GetType(Member)
                                        MyParserObject = New ParserObject(MySelectedNode.Tag)
                                        ' A ParserObject that reports itself invalid is dropped
                                        ' without stopping the loop.
                                        If MyParserObject.IsValidObject Then
                                            mvarFilterParserObjects.Add(MyParserObject)
                                        End If
                                    Case MySelectedNode.Tag.GetType Is GetType(Measure)
                                        MyParserObject = New ParserObject(MySelectedNode.Tag)
                                        If MyParserObject.IsValidObject Then
                                            mvarFilterParserObjects.Add(MyParserObject)
                                        End If
                                End Select
                            End If
                        End If
                        If MySelectedNode.GetNodeCount(False) > 0 Then
                            ' A node whose only child carries DUMMY_NODE_CAPTION is treated as not
                            ' yet expanded, so its subtree is not walked.
                            If MySelectedNode.GetNodeCount(False) = 1 AndAlso MySelectedNode.Nodes.Item(0).Text = DUMMY_NODE_CAPTION Then
                                '------- not ready yet 
                            Else
                                CheckFilterNodeSelected(MySelectedNode.Nodes)
                            End If
                        End If
                    Next
                    If mvarFilterParserObjects Is Nothing Then Exit Sub
                    ' If no valid object was collected, the dialog stays open instead of
                    ' confirming with an empty filter.
                    If mvarFilterParserObjects.Count <= 0 Then Exit Sub

                Catch ex As Exception
                    ' Any exception abandons the click silently; objects already added stay in
                    ' mvarFilterParserObjects.
                    Exit Sub
                End Try

                '******************************************************************************************'
                mvarDialogOk = True
                ' Hide ends the dialog without disposing the form, so mvarDialogOk and the
                ' collected objects remain readable by the caller.
                Me.Hide()
                '******************************************************************************************************************
            Else
                ' Level mode is tested first; if neither RadioButtonLevel nor RadioButtonMember is
                ' checked, nothing is appended and the empty command still goes through the steps
                ' below.
                Select Case True
                    Case RadioButtonLevel.Checked
                        If TreeViewLevel.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        ' Only the level nodes directly under the hierarchy root built by
                        ' ShowLevels are read; each checked one contributes its whole member set.
                        MySelectedNode = TreeViewLevel.Nodes(0) '---- Root 
                        If MySelectedNode.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        For Each MyTreeNode As TreeNode In MySelectedNode.Nodes
                            If MyTreeNode.Checked Then
                                If MyTreeNode.Tag IsNot Nothing Then
                                    If MyTreeNode.Tag.GetType Is GetType(Level) Then
                                        Dim MyLevel As Level = DirectCast(MyTreeNode.Tag, Level)
                                        ' For a level whose unique name is [Time].[Year], this
                                        ' appends "[Time].[Year].AllMembers|"; every entry ends in
                                        ' a pipe, which is trimmed after the loop.
                                        mvarMdxCommand = mvarMdxCommand & MyLevel.UniqueName & ".AllMembers|"
                                    End If
                                End If
                            End If
                        Next
                    Case RadioButtonMember.Checked
                        If TreeViewControl.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        MySelectedNode = TreeViewControl.Nodes(0) '---- Root 
                        If MySelectedNode.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        ' Member mode walks the direct children of TreeViewControl's root and
                        ' hands loaded subtrees to CheckNodeSelected.
                        For Each MyTreeNode As TreeNode In MySelectedNode.Nodes
                            If MyTreeNode.Checked Then
                                If MyTreeNode.Tag IsNot Nothing Then
                                    Select Case True
                                        Case MyTreeNode.Tag.GetType Is GetType(Member)
                                            Dim MyMember As Member = DirectCast(MyTreeNode.Tag, Member)
                                            mvarMdxCommand = mvarMdxCommand & MyMember.UniqueName & "|"
                                        Case MyTreeNode.Tag.GetType Is GetType(Measure)
                                            Dim MyMeasure As Measure = DirectCast(MyTreeNode.Tag, Measure)
                                            mvarMdxCommand = mvarMdxCommand & MyMeasure.UniqueName & "|"
                                            ' A measure with a non-empty WithMemberExpression also
                                            ' records that expression in mvarWithMemberExpression,
                                            ' pipe-terminated; that string starts from empty when
                                            ' Nothing and, unlike mvarMdxCommand, keeps its
                                            ' trailing pipe.
                                            If Not MyMeasure.WithMemberExpression = String.Empty Then
                                                If mvarWithMemberExpression Is Nothing Then mvarWithMemberExpression = String.Empty
                                                mvarWithMemberExpression = mvarWithMemberExpression & MyMeasure.WithMemberExpression & "|"
                                            End If
                                    End Select
                                End If
                            End If
                            ' This is the same placeholder check as in filter mode: a lone
                            ' DUMMY_NODE_CAPTION child means CheckNodeSelected is skipped for this
                            ' node.
                            If MyTreeNode.GetNodeCount(False) > 0 Then
                                If MyTreeNode.GetNodeCount(False) = 1 AndAlso MyTreeNode.Nodes.Item(0).Text = DUMMY_NODE_CAPTION Then
                                    '------- not ready yet 
                                Else
                                    CheckNodeSelected(MyTreeNode.Nodes)
                                End If
                            End If
                        Next
                End Select
                ' Right returns an empty string for an empty command, so with nothing selected
                ' this block is skipped and the command stays empty.
                If Microsoft.VisualBasic.Strings.Right(mvarMdxCommand, 1).Equals("|") Then
                    ' Worked example: "[A].[x]|[A].[y]|" loses its last character to become
                    ' "[A].[x]|[A].[y]". The Replace below then turns it into "[A].[x],|[A].[y]",
                    ' so a comma precedes every remaining pipe.
                    mvarMdxCommand = Mid(mvarMdxCommand, 1, mvarMdxCommand.Length - 1)
                    mvarMdxCommand = Replace(mvarMdxCommand, "|", ",|")
                End If
                ' The result of CommonRoutines.OptimizeMdxCommand replaces the command before the
                ' dialog is confirmed.
                mvarMdxCommand = CommonRoutines.OptimizeMdxCommand(mvarMdxCommand)
                mvarDialogOk = True
                ' Reached even when the command is empty, so in level or member mode the dialog
                ' can be confirmed with no selection.
                Me.Hide()
            End If

        End Sub

        '====================================================================================================================

        Public Sub OnButtonOkClick_External(ByVal MySender As Object, ByVal e As System.EventArgs)

            ' The trees and radio buttons are bypassed here: at most one member is added, derived
            ' from MojLevel and MojMember, so both must be set before this is called; AddFilter is
            ' where MojLevel is set in this file.
            mvarMdxCommand = ""

            Dim MySelectedNode As TreeNode
            Dim MyFilterSelectedNode As TreeNode
            Dim MyParserObject As ParserObject

            '*****************************************************************************************************************
            If True Then
                Try
                    ' As in OnButtonOkClick, an existing collection is kept and the new member is
                    ' appended to it.
                    If mvarFilterParserObjects Is Nothing Then
                        mvarFilterParserObjects = New ParserObjects(True, True)
                    End If
                    Dim MojMojMember As Member
                    ' When ServerType is None, the member is built from the level alone; otherwise
                    ' the constructor also receives Me.MojMember.
                    If MojLevel.ServerType = OlapServerType.None Then
                        MojMojMember = New Member(MojLevel)
                        MojMojMember.UniqueName = Me.MojMember.UniqueName
                    Else
                        MojMojMember = New Member(MojLevel, Me.MojMember)
                    End If
                    ' In both branches, the unique name and caption are copied from Me.MojMember
                    ' onto the new member before it is wrapped.
                    MojMojMember.UniqueName = Me.MojMember.UniqueName
                    MojMojMember.Caption = Me.MojMember.Caption
                    MyParserObject = New ParserObject(MojMojMember)
                    If MyParserObject.IsValidObject Then
                        mvarFilterParserObjects.Add(MyParserObject)
                    End If
                    If mvarFilterParserObjects Is Nothing Then Exit Sub
                    ' Without a valid object, the dialog stays open.
                    If mvarFilterParserObjects.Count <= 0 Then Exit Sub

                Catch ex As Exception
                    ' If MojLevel or MojMember is Nothing, the accesses above throw and this catch
                    ' abandons the click with the dialog still open.
                    Exit Sub
                End Try

                '******************************************************************************************'
                mvarDialogOk = True
                Me.Hide()
                '******************************************************************************************************************
            Else
                Select Case True
                    Case RadioButtonLevel.Checked
                        If TreeViewLevel.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        MySelectedNode = TreeViewLevel.Nodes(0) '---- Root 
                        If MySelectedNode.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        For Each MyTreeNode As TreeNode In MySelectedNode.Nodes
                            If MyTreeNode.Checked Then
                                If MyTreeNode.Tag IsNot Nothing Then
                                    If MyTreeNode.Tag.GetType Is GetType(Level) Then
                                        Dim MyLevel As Level = DirectCast(MyTreeNode.Tag, Level)
                                        mvarMdxCommand = mvarMdxCommand & MyLevel.UniqueName & ".AllMembers|"
                                    End If
                                End If
                            End If
                        Next
                    Case RadioButtonMember.Checked
                        If TreeViewControl.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        MySelectedNode = TreeViewControl.Nodes(0) '---- Root 
                        If MySelectedNode.GetNodeCount(False) = 0 Then
                            Exit Sub
                        End If
                        For Each MyTreeNode As TreeNode In MySelectedNode.Nodes
                            If MyTreeNode.Checked Then
                                If MyTreeNode.Tag IsNot Nothing Then
                                    Select Case True
                                        Case MyTreeNode.Tag.GetType Is GetType(Member)
                                            Dim MyMember As Member = DirectCast(MyTreeNode.Tag, Member)
                                            mvarMdxCommand = mvarMdxCommand & MyMember.UniqueName & "|"
                                        Case MyTreeNode.Tag.GetType Is GetType(Measure)
                                            Dim MyMeasure As Measure = DirectCast(MyTreeNode.Tag, Measure)
                                            mvarMdxCommand = mvarMdxCommand & MyMeasure.UniqueName & "|"
                                            If Not MyMeasure.WithMemberExpression = String.Empty Then
                                                If mvarWithMemberExpression Is Nothing Then mvarWithMemberExpression = String.Empty
                                                mvarWithMemberExpression = mvarWithMemberExpression & MyMeasure.WithMemberExpression & "|"
                                            End If
                                    End Select
                                End If
                            End If
                            If MyTreeNode.GetNodeCount(False) > 0 Then
                                If MyTreeNode.GetNodeCount(False) = 1 AndAlso MyTreeNode.Nodes.Item(0).Text = DUMMY_NODE_CAPTION Then
                                    '------- not ready yet 
                                Else
                                    CheckNodeSelected(MyTreeNode.Nodes)
                                End If
                            End If
                        Next
                End Select
                If Microsoft.VisualBasic.Strings.Right(mvarMdxCommand, 1).Equals("|") Then
                    mvarMdxCommand = Mid(mvarMdxCommand, 1, mvarMdxCommand.Length - 1)
                    mvarMdxCommand = Replace(mvarMdxCommand, "|", ",|")
                End If
                mvarMdxCommand = CommonRoutines.OptimizeMdxCommand(mvarMdxCommand)
                mvarDialogOk = True
                Me.Hide()
            End If

        End Sub

#End Region

#Region " On Buttons "

        ''' <summary>
        ''' Returns to the first page of tabMain without clearing anything checked on later pages.
        ''' </summary>
        Private Sub ButtonBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBack.Click

            '***********************************************************************************
            tabMain.SelectedPageIndex = 0

        End Sub
        '===================================================================================
        Private Sub ShowLevels(ByRef MyHeirarchy As Heirarchy)

            ' Matching on both DimensionUniqueName and UniqueName detects that TreeViewLevel
            ' already shows this hierarchy, so returning to the levels page keeps existing nodes
            ' and their check marks instead of rebuilding the tree.
            Dim MyAlreadyDone As Boolean
            If TreeViewLevel.Tag IsNot Nothing AndAlso _
            TreeViewLevel.Tag.GetType Is GetType(Heirarchy) AndAlso DirectCast(TreeViewLevel.Tag, Heirarchy).DimensionUniqueName.Equals(MyHeirarchy.DimensionUniqueName) AndAlso _
            DirectCast(TreeViewLevel.Tag, Heirarchy).UniqueName.Equals(MyHeirarchy.UniqueName) Then
                MyAlreadyDone = True
            End If
            ' The tag is replaced in either case, so the next call compares against this
            ' hierarchy.
            TreeViewLevel.Tag = MyHeirarchy
            If Not MyAlreadyDone Then

                ' BeginUpdate and EndUpdate suppress repainting while the old nodes are cleared
                ' and the new ones are added.
                TreeViewLevel.BeginUpdate()
                TreeViewLevel.Nodes.Clear()
                Dim MyTreeNode As TreeNode
                ' When the hierarchy's unique name differs from its dimension's, the root caption
                ' is prefixed with the dimension name: dimension Time with selected node text
                ' Fiscal gives "Time.Fiscal". The root reuses mvarSelectedNode's text and image,
                ' so mvarSelectedNode must be set before this runs.
                If Not MyHeirarchy.DimensionUniqueName = MyHeirarchy.UniqueName Then
                    MyTreeNode = New TreeNode(MyHeirarchy.Dimension.Name & "." & mvarSelectedNode.Text, mvarSelectedNode.ImageIndex, mvarSelectedNode.ImageIndex)
                Else
                    MyTreeNode = New TreeNode(mvarSelectedNode.Text, mvarSelectedNode.ImageIndex, mvarSelectedNode.ImageIndex)
                End If
                ' The root is tagged with the hierarchy itself; OnButtonOkClick reads only the
                ' Level tags below it.
                MyTreeNode.Tag = MyHeirarchy
                MyTreeNode.Expand()
                TreeViewLevel.Nodes.Add(MyTreeNode)

                Dim MyIcon As OlapIcons16
                ' One child is added per level, in the order of MyHeirarchy.Levels, and each is
                ' tagged with its Level so level mode can read UniqueName.
                For Each MyLevel As Level In MyHeirarchy.Levels
                    ' Depth picks the icon: 0 gets Navajo3, 1 through 15 get the matching
                    ' U_MemberTree icon (depth 3 gives U_MemberTree3), and anything deeper shares
                    ' U_MemberTree16.
                    Select Case MyLevel.Depth
                        Case 0
                            MyIcon = OlapIcons16.Navajo3 '--- All cube
                        Case 1
                            MyIcon = OlapIcons16.U_MemberTree
                        Case 2
                            MyIcon = OlapIcons16.U_MemberTree2
                        Case 3
                            MyIcon = OlapIcons16.U_MemberTree3
                        Case 4
                            MyIcon = OlapIcons16.U_MemberTree4
                        Case 5
                            MyIcon = OlapIcons16.U_MemberTree5
                        Case 6
                            MyIcon = OlapIcons16.U_MemberTree6
                        Case 7
                            MyIcon = OlapIcons16.U_MemberTree7
                        Case 8
                            MyIcon = OlapIcons16.U_MemberTree8
                        Case 9
                            MyIcon = OlapIcons16.U_MemberTree9
                        Case 10
                            MyIcon = OlapIcons16.U_MemberTree10
                        Case 11
                            MyIcon = OlapIcons16.U_MemberTree11
                        Case 12
                            MyIcon = OlapIcons16.U_MemberTree12
                        Case 13
                            MyIcon = OlapIcons16.U_MemberTree13
                        Case 14
                            MyIcon = OlapIcons16.U_MemberTree14
                        Case 15
                            MyIcon = OlapIcons16.U_MemberTree15
                        Case Else
                            MyIcon = OlapIcons16.U_MemberTree16         '--- For now !
                    End Select
                    ' CInt turns the enum value into the image index used for both the normal and
                    ' the selected image.
                    Dim MyChildTreeNode As New TreeNode(MyLevel.Name, CInt(MyIcon), CInt(MyIcon))
                    MyChildTreeNode.Tag = MyLevel
                    MyTreeNode.Nodes.Add(MyChildTreeNode)
                Next
                TreeViewLevel.EndUpdate()

            End If
            ' The levels page is shown whether or not the tree was rebuilt.
            tabMain.SelectedPageIndex = 2
        End Sub
        '====================================================================================================================

        Friend Sub AddMeasure(ByRef MyMeasureDimension As Dimension, ByRef MyIndex As TableAxisIndexEnum)

            ' Preselects MyMeasureDimension in TreeViewDimensions, sets the axis radio button from
            ' MyIndex and advances as if Next were pressed. Every failure, including an exception,
            ' ends the call silently and leaves the dialog on its current page.
            Try
                ' The tree is checked for disposal first, because touching a disposed control
                ' would throw.
                If TreeViewDimensions.IsDisposed Then Exit Sub
                If TreeViewDimensions.GetNodeCount(False) <= 0 Then Exit Sub

                Dim MyRootSelectedNode As TreeNode = TreeViewDimensions.Nodes(0)
                If MyRootSelectedNode.GetNodeCount(False) = 0 Then Exit Sub

                Dim MyTreeNode As TreeNode
                ' With true hierarchies, only the first one, Heirarchies(0), is looked up. The
                ' node GetRequiredNode returns becomes the selection, and a Nothing result or an
                ' untagged node ends the call.
                If MyMeasureDimension.HasTrueHierarchies Then
                    '///////////////////////////////////////////////////////////////////////////////////////////////////////
                    '////   IF DIMENSION HAS HIERACHIES, ALWAYS DRILL INTO FIRST HIERACHY
                    '////////////////////////////////////////////////////////////////////////////////////////////////////////
                    MyTreeNode = GetRequiredNode(MyRootSelectedNode, MyMeasureDimension.Heirarchies(0))
                Else
                    MyTreeNode = GetRequiredNode(MyRootSelectedNode, MyMeasureDimension)
                End If
                If MyTreeNode Is Nothing Then Exit Sub
                If MyTreeNode.Tag Is Nothing Then Exit Sub
                MyTreeNode.EnsureVisible()
                ' mvarSelectedNode is shared with ShowLevels, which takes the levels root's
                ' caption and image from it.
                mvarSelectedNode = MyTreeNode
                TreeViewDimensions.SelectedNode = mvarSelectedNode

                ' A Cube node leaves ButtonNext as it was, a Dimension enables it only when it has
                ' no true hierarchies, and a Heirarchy always enables it.
                Select Case True
                    Case mvarSelectedNode.Tag.GetType Is GetType(Cube)
                        '---- do nothing
                    Case mvarSelectedNode.Tag.GetType Is GetType(Dimension)
                        Dim MyDimension As Dimension = DirectCast(MyTreeNode.Tag, Dimension)
                        ButtonNext.Enabled = Not MyDimension.HasTrueHierarchies
                    Case mvarSelectedNode.Tag.GetType Is GetType(Heirarchy)
                        ButtonNext.Enabled = True
                End Select
                ' ButtonNext.Enabled doubles as the go-ahead for the automatic advance below.
                If ButtonNext.Enabled Then
                    ' mvarFirstPass is True only while the radio buttons are set here; it is
                    ' lowered again before OnButtonNext runs.
                    mvarFirstPass = True
                    ' Column, row and filter map to their radio buttons; any other index leaves
                    ' the axis selection as it was.
                    Select Case MyIndex
                        Case TableAxisIndexEnum.ColumnIndex
                            RadioButtonColumn.Checked = True
                        Case TableAxisIndexEnum.RowIndex
                            RadioButtonRows.Checked = True
                        Case (TableAxisIndexEnum.FilterIndex)
                            RadioButtonFilter.Checked = True
                    End Select
                    ' Member mode is forced, so OnButtonOkClick later reads TreeViewControl rather
                    ' than TreeViewLevel.
                    RadioButtonMember.Checked = True
                    mvarFirstPass = False
                    ' The Next handler is called directly with no sender, as if the user had
                    ' pressed Next.
                    OnButtonNext(Nothing, System.EventArgs.Empty)
                End If
            Catch ex As Exception

            End Try

        End Sub
        '===================================================================================================================

        Friend Sub AddFilter(ByRef MyLevel As Level)

            ' Preselects the hierarchy or dimension that owns MyLevel and advances in filter mode;
            ' exceptions are swallowed.
            Try
                ' MojLevel is stored before any early exit, so it is set for
                ' OnButtonOkClick_External even when the tree lookup fails.
                MojLevel = MyLevel
                If TreeViewDimensions.IsDisposed Then Exit Sub
                If TreeViewDimensions.GetNodeCount(False) <= 0 Then Exit Sub

                Dim MyRootSelectedNode As TreeNode = TreeViewDimensions.Nodes(0)
                If MyRootSelectedNode.GetNodeCount(False) = 0 Then Exit Sub

                Dim MyTreeNode As TreeNode
                ' Unlike AddMeasure, the level's own hierarchy is used rather than the first one.
                If MyLevel.Dimension.HasTrueHierarchies Then
                    '///////////////////////////////////////////////////////////////////////////////////////////////////////
                    '////   IF DIMENSION HAS HIERACHIES, ALWAYS DRILL INTO THE LEVEL'S HIERACHY
                    '////////////////////////////////////////////////////////////////////////////////////////////////////////
                    MyTreeNode = GetRequiredNode(MyRootSelectedNode, MyLevel.Heirarchy)
                Else
                    MyTreeNode = GetRequiredNode(MyRootSelectedNode, MyLevel.Dimension)
                End If
                If MyTreeNode Is Nothing Then Exit Sub
                If MyTreeNode.Tag Is Nothing Then Exit Sub
                MyTreeNode.EnsureVisible()
                mvarSelectedNode = MyTreeNode
                TreeViewDimensions.SelectedNode = mvarSelectedNode

                Select Case True
                    Case mvarSelectedNode.Tag.GetType Is GetType(Cube)
                        '--- do nothing
                    Case mvarSelectedNode.Tag.GetType Is GetType(Dimension)
                        Dim MyDimension As Dimension = DirectCast(MyTreeNode.Tag, Dimension)
                        ButtonNext.Enabled = Not MyDimension.HasTrueHierarchies
                    Case mvarSelectedNode.Tag.GetType Is GetType(Heirarchy)
                        ButtonNext.Enabled = True
                End Select
                If ButtonNext.Enabled Then
                    mvarFirstPass = True
                    RadioButtonFilter.Checked = True
                    RadioButtonMember.Checked = True
                    ' Disabling level mode keeps RadioButtonLevel unchecked, which the filter
                    ' branch of OnButtonOkClick needs in order to collect anything.
                    RadioButtonLevel.Enabled = False
                    mvarFirstPass = False
                    ' The advance happens only when ButtonNext ended up enabled for the selected
                    ' node.
                    OnButtonNext(Nothing, System.EventArgs.Empty)
                End If
            Catch ex As Exception

            End Try

        End Sub

#End Region


    End Class

End Namespace
