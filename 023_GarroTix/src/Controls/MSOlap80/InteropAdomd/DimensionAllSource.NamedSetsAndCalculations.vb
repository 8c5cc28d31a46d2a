' Fills tree nodes with named set groups, named sets, local calculated members and local
' calculated sets, and runs the modal dialogs that create or edit measure groups, measures, named
' set groups, named sets and local calculated sets. Each Add routine reads the OLAP object stored
' in a node's Tag, checks its exact type, and appends child nodes whose Tag holds the child
' object, so later routines can work from those tags. AddNamedSetGroups calls AddNamedSets for
' each group node it builds. The dialog routines share one pattern: hand over the control's image
' lists, show the dialog modally, read the result only when DialogOk is set, then close and
' dispose it. The member selectors copy a set of private Last* search settings into the dialog
' before showing it and back out afterwards, so the next search opens where the last one ended.
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.Adomd
Imports GarroTix.Common.MSOlap80.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.VBA.Framework
Imports GarroTix.Common
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Common.GuidConverter
Imports GarroTix.Core
Imports GarroTix.Common.MSOlap80.FunctionLabels
Imports GarroTix.Common.MSOlap80.FunctionDefinitions
Imports GarroTix.Common.MSOlap80.ForeignConnectionString
Imports GarroTix.Common.Dimensionality
Imports GarroTix.BusinessObjects.MSOlap80
Imports GarroTix.Common.MSOlap80.SearchFunctions
Imports GarroTix.Common.ExcelMethods
Imports GarroTix.BusinessObjects.MSOlap80.CubePlayer

Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Class producing a custom treeview with expanders and dragdrop members
    ''' </summary>
    ''' <remarks>
    ''' Intended to display attributes of an Olap Cube
    ''' </remarks>
    Partial Public Class DimensionAllSource
        Inherits AdomdControlBase.DimensionSource
        Implements ILocalization

#Region " Properties "

#Region " Aliases for olap objects to make coding a bit less clunky "

#End Region

#End Region


#Region " Methods "

#Region " Creating pseudo folders under parent node "

        ''' <summary>
        ''' Adds SubParentNodes if any under the parent node - the subparentnodes must be in the same dimension as the parentnode
        ''' </summary>
        ''' <param name="ParentNode"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub AddNamedSetGroups(ByVal ParentNode As TreeNode)

            ' The cube's own named set groups and the user named set groups end up as siblings
            ' under ParentNode, cube groups first. Each group node uses image index 41 for both
            ' the normal and the selected state. It carries the group object in Tag so that
            ' AddNamedSets can find it.
            Try
                ' A node with no Tag, or with a Tag of any type other than exactly NamedSetGroups,
                ' is left untouched. The type test compares with Is, so a subclass of
                ' NamedSetGroups does not match.
                If ParentNode.Tag Is Nothing Then Exit Sub
                If Not ParentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroups) Then
                    Exit Sub
                End If

                Dim mvarNamedSetGroups As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroups
                ' The assignment from the Object-typed Tag relies on implicit conversion; the
                ' exact type test above makes it succeed.
                mvarNamedSetGroups = ParentNode.Tag

                Dim mvarNamedSetGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup
                Dim mvarNamedSetGroupNode As TreeNode

                'Get from the same cube the named set groups
                If mvarNamedSetGroups.Count > 0 Then
                    For Each mvarNamedSetGroup In mvarNamedSetGroups
                        mvarNamedSetGroupNode = New TreeNode(mvarNamedSetGroup.Name, 41, 41)
                        mvarNamedSetGroupNode.Tag = mvarNamedSetGroup
                        ' The group node is filled with its named sets before it is attached to
                        ' ParentNode, so the children are already present when the node appears in
                        ' the tree. AddNamedSets catches its own errors, so a failure there shows
                        ' its own message box and this loop goes on with the next group.
                        AddNamedSets(mvarNamedSetGroupNode)
                        ParentNode.Nodes.Add(mvarNamedSetGroupNode)
                    Next
                End If

                'Get from the cube the User Named Set Groups
                Try
                    ' Exit Sub here leaves the whole method, not just the inner Try; the cube
                    ' groups already added stay in place.
                    If mvarCube.UserNamedSetGroups Is Nothing Then Exit Sub
                    If mvarCube.UserNamedSetGroups.Count <= 0 Then Exit Sub

                    ' Errors in this loop are caught by the inner Try and shown in a message box. Any
                    ' groups added before the failure stay in the tree. Errors in the first loop
                    ' show a message box too.
                    For Each mvarNamedSetGroup In mvarCube.UserNamedSetGroups
                        ' Same node layout as the cube groups: same image, group in Tag, and
                        ' children filled by AddNamedSets, so user groups look identical in the
                        ' tree.
                        mvarNamedSetGroupNode = New TreeNode(mvarNamedSetGroup.Name, 41, 41)
                        mvarNamedSetGroupNode.Tag = mvarNamedSetGroup
                        AddNamedSets(mvarNamedSetGroupNode)
                        ParentNode.Nodes.Add(mvarNamedSetGroupNode)
                    Next
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("Add User NamedSet Groups - CubeView" & vbNewLine & vbNewLine & _
                                                       ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            Catch ex As Exception
                ' Only failures outside the inner Try arrive here, for example while reading the
                ' cube's own groups; nodes already added are not removed.
                System.Windows.Forms.MessageBox.Show("Add NamedSet Groups - CubeView" & vbNewLine & vbNewLine & _
                                                   ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Adds NamedSets if any under the parent node - the subparentnodes must be in the same dimension as the parentnode
        ''' </summary>
        ''' <param name="ParentNode"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub AddNamedSets(ByVal ParentNode As TreeNode)

            ' These guards run before the Try. The Tag must be exactly NamedSetGroup; any other
            ' Tag type ends the call without adding anything.
            If ParentNode.Tag Is Nothing Then Exit Sub
            If Not ParentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup) Then
                Exit Sub
            End If
            ' Everything after the guards runs inside the Try, so errors while reading the
            ' collection or creating nodes end in a message box rather than an exception.
            Try
                'Get the folder
                Dim mvarNamedSetFolder As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSets
                ' The Tag is cast explicitly here, and the group's NamedSets collection becomes
                ' the source of the child nodes.
                mvarNamedSetFolder = CType(ParentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup).NamedSets

                ' A group with no collection, or an empty one, adds nothing and shows no message.
                If mvarNamedSetFolder Is Nothing Then Exit Sub
                If mvarNamedSetFolder.Count <= 0 Then Exit Sub

                'There is no testing done that the folder is part of the same cube/dimension
                Dim mvarNamedSetFolderNode As TreeNode

                Dim mvarNamedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet
                'Get from the same cube the named sets
                For Each mvarNamedSet In mvarNamedSetFolder
                    ' Image index 42 marks a named set; local calculated sets reuse the same index
                    ' further down. The named set itself goes into Tag so that later handlers can
                    ' recover it from the node.
                    mvarNamedSetFolderNode = New TreeNode(mvarNamedSet.Name, 42, 42)
                    mvarNamedSetFolderNode.Tag = mvarNamedSet
                    ParentNode.Nodes.Add(mvarNamedSetFolderNode)
                Next

            Catch ex As Exception
                ' Errors are reported and swallowed here, so callers such as AddNamedSetGroups
                ' never see them; named sets added before the failure remain under the node.
                System.Windows.Forms.MessageBox.Show("Add NamedSets - CubeView" & vbNewLine & vbNewLine & _
                                                    ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

#End Region

#Region " Nodes & properties "

        ''' <summary>
        ''' Branches on the type of the object in the node's Tag. Select Case on True runs the first
        ''' Case whose expression evaluates to True, so at most one branch is entered.
        ''' </summary>
        Protected Overridable Sub ShowProperty(ByVal MyNode As TreeNode)
            If MyNode Is Nothing Then Exit Sub
            If MyNode.Tag Is Nothing Then Exit Sub

            Dim bandClass As Boolean = True
            Select Case bandClass
                ' Types are compared exactly with Is, so a subclass of Cube or of any other listed
                ' type matches none of the Cases.
                Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
                Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                Case MyNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
            End Select
        End Sub
#End Region

#Region " Run Designers - for MeasureGroup, NamedSetGroup only "

        ''' <summary>
        ''' Returns Nothing unless the control is in Measures display mode and a measure level is
        ''' set; only then is the measure group dialog opened on that level. Exit Function in a
        ''' function returning a reference yields Nothing, the same value returned on cancel, so a
        ''' caller cannot tell a refused call from a cancelled dialog.
        ''' </summary>
        Protected Overridable Function CreateNewMeasureGroup() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
            If Not (mvarDisplayMode = AdomdControlBase.DimensionSource.DisplayModeEnum.Measures) Then Exit Function
            If mvarMeasureLevel Is Nothing Then Exit Function
            Dim MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = Nothing

            Dim MyMeasureGroupDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogMeasureGroup(mvarMeasureLevel)
            ' The image lists are assigned first and SetButtonIcons is called afterwards; every
            ' dialog routine in this class uses that order.
            MyMeasureGroupDialog.ImageList16 = Me.ImageList16
            MyMeasureGroupDialog.ImageList16Olap = Me.ImageList16Olap
            MyMeasureGroupDialog.SetButtonIcons()
            ' ShowDialog blocks until the user closes the dialog. The form object still exists
            ' afterwards, so DialogOk and MeasureGroup can be read before it is disposed.
            MyMeasureGroupDialog.ShowDialog()

            If MyMeasureGroupDialog.DialogOk Then
                MyMeasureGroup = MyMeasureGroupDialog.MeasureGroup
            End If
            ' The result has already been taken out; after Close and Dispose only the returned
            ' reference remains.
            MyMeasureGroupDialog.Close()
            MyMeasureGroupDialog.Dispose()
            MyMeasureGroupDialog = Nothing
            Return MyMeasureGroup
        End Function

        ''' <summary>
        ''' Mirrors CreateNewMeasureGroup for named set groups. It requires NamedSets display mode
        ''' and a loaded cube, and otherwise returns Nothing.
        ''' </summary>
        Protected Overridable Function CreateNewNamedSetGroup() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup
            If Not (mvarDisplayMode = AdomdControlBase.DimensionSource.DisplayModeEnum.NamedSets) Then Exit Function

            If mvarCube Is Nothing Then Exit Function
            Dim MyNamedSetGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup = Nothing

            ' This dialog is built on the whole cube rather than on a level or hierarchy.
            Dim MyNamedSetGroupDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogNamedSetGroup(mvarCube)
            MyNamedSetGroupDialog.ImageList16 = Me.ImageList16
            MyNamedSetGroupDialog.ImageList16Olap = Me.ImageList16Olap
            MyNamedSetGroupDialog.SetButtonIcons()
            MyNamedSetGroupDialog.ShowDialog()
            If MyNamedSetGroupDialog.DialogOk Then
                MyNamedSetGroup = MyNamedSetGroupDialog.NamedSetGroup
            End If
            MyNamedSetGroupDialog.Close()
            MyNamedSetGroupDialog.Dispose()
            MyNamedSetGroupDialog = Nothing

            Return MyNamedSetGroup
        End Function

#End Region

#Region " Measures - Create, Delete, Edit DialogCalculatedMeasureEditor (WinDialog_DialogCalculatedMeasure.vb)"

        ''' <summary>
        ''' Creating a measure goes straight to the calculated measure editor; an override can
        ''' change this path.
        ''' </summary>
        Protected Overridable Function CreateNewMeasure(ByRef MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
            Return CreateCalculatedMeasure(MyMeasureGroup)
        End Function

        ''' <summary>
        ''' Always returns False here and does nothing to the group; an override decides whether a
        ''' deletion happens.
        ''' </summary>
        Protected Overridable Function DeleteMeasureGroup(ByRef MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Opens the calculated measure editor for a new measure in the given group. It returns the
        ''' measure built by the dialog, or Nothing when the user cancels. The group is passed
        ''' ByRef, but this method does not reassign it.
        ''' </summary>
        Protected Overridable Function CreateCalculatedMeasure(ByRef MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
            Dim MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing

            Dim MyMeasureDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMeasureEditor(MyMeasureGroup)
            MyMeasureDialog.ImageList16 = Me.ImageList16
            MyMeasureDialog.ImageList16Olap = Me.ImageList16Olap
            ' InitialiseControlState runs after the image lists are set. IsItDesignerCall is set
            ' after it but before ShowDialog, so the flag is in place when the dialog is shown.
            MyMeasureDialog.InitialiseControlState()
            MyMeasureDialog.IsItDesignerCall = True
            MyMeasureDialog.ShowDialog()

            If Not MyMeasureDialog Is Nothing Then
                If MyMeasureDialog.DialogOk Then
                    Dim temporary As String = MyMeasureDialog.Measure.WithMemberExpression

                    ' Only an OK close returns the measure; a cancelled dialog leaves MyMeasure as
                    ' Nothing.
                    MyMeasure = MyMeasureDialog.Measure
                End If
            End If
            MyMeasureDialog.Close()
            MyMeasureDialog.Dispose()
            MyMeasureDialog = Nothing
            Return MyMeasure
        End Function

#End Region

#Region " Named Sets - Create, Delete, Edit DialogCalculatedMeasureEditor (WinDialog_DialogNamedSetEditor.vb)"

        ''' <summary>
        ''' Counterpart of CreateCalculatedMeasure for named sets. The editor is opened on the
        ''' target group and flagged as a designer call, and its NamedSet is returned only on OK.
        ''' </summary>
        Protected Overridable Function CreateCalculatedNamedSet(ByRef MyNamedSetGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet
            Dim MyNamedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = Nothing

            Dim MyNamedSetDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogNamedSetEditor(MyNamedSetGroup)
            MyNamedSetDialog.ImageList16 = Me.ImageList16
            MyNamedSetDialog.ImageList16Olap = Me.ImageList16Olap
            MyNamedSetDialog.InitialiseControlState()
            MyNamedSetDialog.IsItDesignerCall = True
            MyNamedSetDialog.ShowDialog()
            If Not MyNamedSetDialog Is Nothing Then
                If MyNamedSetDialog.DialogOk Then
                    MyNamedSet = MyNamedSetDialog.NamedSet
                End If
            End If
            MyNamedSetDialog.Close()
            MyNamedSetDialog.Dispose()
            MyNamedSetDialog = Nothing
            Return MyNamedSet
        End Function

        ''' <summary>
        ''' The editor is opened on the existing named set rather than on a group. The Boolean only
        ''' reports whether the user confirmed with OK; any changes are whatever the dialog applied
        ''' to the object it was given.
        ''' </summary>
        Protected Overridable Function EditCalculatedNamedSet(ByRef MyNamedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet) As Boolean
            Dim MyDidSomething As Boolean = False

            Dim MyNamedSetDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogNamedSetEditor(MyNamedSet)
            MyNamedSetDialog.ImageList16 = Me.ImageList16
            MyNamedSetDialog.ImageList16Olap = Me.ImageList16Olap
            MyNamedSetDialog.InitialiseControlState()
            ' Both the create and the edit path for named sets set IsItDesignerCall, unlike
            ' EditCalculatedMeasure below.
            MyNamedSetDialog.IsItDesignerCall = True
            MyNamedSetDialog.ShowDialog()
            If Not MyNamedSetDialog Is Nothing Then
                If MyNamedSetDialog.DialogOk Then
                    MyDidSomething = True
                End If
            End If
            MyNamedSetDialog.Close()
            MyNamedSetDialog.Dispose()
            MyNamedSetDialog = Nothing
            Return MyDidSomething
        End Function

        ''' <summary>
        ''' A missing measure, or a measure with no MeasureGroup, returns False before any dialog
        ''' opens. True means the user confirmed the editor.
        ''' </summary>
        Protected Overridable Function EditCalculatedMeasure(ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Boolean

            If MyMeasure Is Nothing Then Return False
            If MyMeasure.MeasureGroup Is Nothing Then Return False
            Dim IsOk As Boolean = False

            Dim MyMeasureDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedMeasureEditor(MyMeasure)
            MyMeasureDialog.ImageList16 = Me.ImageList16
            MyMeasureDialog.ImageList16Olap = Me.ImageList16Olap
            ' IsItDesignerCall is not assigned on this path, so the dialog keeps its own default
            ' for it.
            MyMeasureDialog.InitialiseControlState()
            MyMeasureDialog.ShowDialog()
            If Not MyMeasureDialog Is Nothing Then
                If MyMeasureDialog.DialogOk Then
                    IsOk = True
                End If
            End If
            MyMeasureDialog.Close()
            MyMeasureDialog.Dispose()
            MyMeasureDialog = Nothing
            Return IsOk
        End Function

#End Region

#Region " Local Calculated Set - Create, Delete, Edit DialogCalculatedSetEditor (DialogCalculatedSetEditor.vb) "

        ''' <summary>
        ''' Opens the calculated set editor on a hierarchy and returns the new LocalCalculatedSet on
        ''' OK, or Nothing on cancel.
        ''' </summary>
        Protected Overridable Function CreateLocalCalculatedSet(ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet
            Dim MyLocalCalculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = Nothing

            Dim MyLocalCalculatedSetDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedSetEditor(MyHeirarchy)
            MyLocalCalculatedSetDialog.ImageList16 = Me.ImageList16
            MyLocalCalculatedSetDialog.ImageList16Olap = Me.ImageList16Olap
            MyLocalCalculatedSetDialog.InitialiseControlState()
            MyLocalCalculatedSetDialog.IsItDesignerCall = True
            MyLocalCalculatedSetDialog.ShowDialog()
            If Not MyLocalCalculatedSetDialog Is Nothing Then
                If MyLocalCalculatedSetDialog.DialogOk Then
                    ' Only on OK is the set taken from the dialog.
                    MyLocalCalculatedSet = MyLocalCalculatedSetDialog.LocalCalculatedSet
                End If
            End If
            MyLocalCalculatedSetDialog.Close()
            MyLocalCalculatedSetDialog.Dispose()
            MyLocalCalculatedSetDialog = Nothing
            Return MyLocalCalculatedSet
        End Function

        ''' <summary>
        ''' Needs both the set and its owning Heirarchy; if either is missing, the method returns
        ''' False without showing the editor.
        ''' </summary>
        Protected Overridable Function EditLocalCalculatedSet(ByRef MyLocalCalculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet) As Boolean
            If MyLocalCalculatedSet Is Nothing Then Return False
            If MyLocalCalculatedSet.Heirarchy Is Nothing Then Return False
            Dim IsOk As Boolean = False

            Dim MyLocalCalculatedSetDialog As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogCalculatedSetEditor(MyLocalCalculatedSet)
            MyLocalCalculatedSetDialog.ImageList16 = Me.ImageList16
            MyLocalCalculatedSetDialog.ImageList16Olap = Me.ImageList16Olap
            MyLocalCalculatedSetDialog.InitialiseControlState()
            MyLocalCalculatedSetDialog.ShowDialog()
            If Not MyLocalCalculatedSetDialog Is Nothing Then
                If MyLocalCalculatedSetDialog.DialogOk Then
                    IsOk = True
                End If
            End If
            MyLocalCalculatedSetDialog.Close()
            MyLocalCalculatedSetDialog.Dispose()
            MyLocalCalculatedSetDialog = Nothing
            Return IsOk
        End Function

        ''' <summary>
        ''' Fills a local calculated members folder node with one child per member. The folder in
        ''' Tag only supplies its Heirarchy; the list itself comes from calling
        ''' GetLocalCalculatedMembers on that hierarchy.
        ''' </summary>
        Protected Overrides Sub AddLocalCalculatedMembers(ByVal ParentNode As TreeNode)

            If ParentNode Is Nothing Then Exit Sub
            If ParentNode.Tag Is Nothing Then Exit Sub
            ' Exact type match only, as in the other Add routines.
            If Not ParentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers) Then
                Exit Sub
            End If
            Try
                'Get the folder
                Dim mvarLocalCalculatedMembersFolder As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers
                mvarLocalCalculatedMembersFolder = CType(ParentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers)
                Dim mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                mvarHeirarchy = mvarLocalCalculatedMembersFolder.Heirarchy
                ' A folder that has no hierarchy adds nothing.
                If mvarHeirarchy Is Nothing Then Exit Sub

                Dim mvarLocalCalculatedMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers
                ' The list is requested from the hierarchy at the time of this call.
                mvarLocalCalculatedMembers = mvarHeirarchy.GetLocalCalculatedMembers

                If mvarLocalCalculatedMembers Is Nothing Then Exit Sub
                If mvarLocalCalculatedMembers.Count <= 0 Then Exit Sub

                Dim mvarLocalCalculatedMemberNode As TreeNode
                Dim mvarLocalCalculatedMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember

                'Get from the same hierarchy all the local calculated members
                For Each mvarLocalCalculatedMember In mvarLocalCalculatedMembers
                    ' Any error while listing local calculated members is shown in a message box. The
                    ' node keeps whatever children were added before the failure.
                    mvarLocalCalculatedMemberNode = New TreeNode(mvarLocalCalculatedMember.Name, 34, 34)
                    ' Image index 34 marks a local calculated member; the member object is kept in
                    ' Tag.
                    mvarLocalCalculatedMemberNode.Tag = mvarLocalCalculatedMember
                    ParentNode.Nodes.Add(mvarLocalCalculatedMemberNode)
                Next

            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("Add Local Calculated Members - CubeView" & vbNewLine & vbNewLine & _
                                                    ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Same flow as AddLocalCalculatedMembers, for sets: the folder in Tag supplies its
        ''' Heirarchy, GetLocalCalculatedSets provides the list, and each set becomes a child node.
        ''' </summary>
        Protected Overrides Sub AddLocalCalculatedSets(ByVal ParentNode As TreeNode)

            If ParentNode Is Nothing Then Exit Sub
            If ParentNode.Tag Is Nothing Then Exit Sub
            If Not ParentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets) Then
                Exit Sub
            End If
            Try
                'Get the folder
                Dim mvarLocalCalculatedSetsFolder As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets
                mvarLocalCalculatedSetsFolder = CType(ParentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets)

                Dim mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                mvarHeirarchy = mvarLocalCalculatedSetsFolder.Heirarchy
                If mvarHeirarchy Is Nothing Then Exit Sub

                Dim mvarLocalCalculatedSets As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets
                ' As with members, the list comes from the hierarchy, not from enumerating the
                ' folder object in Tag.
                mvarLocalCalculatedSets = mvarHeirarchy.GetLocalCalculatedSets

                If mvarLocalCalculatedSets Is Nothing Then Exit Sub
                If mvarLocalCalculatedSets.Count <= 0 Then Exit Sub

                Dim mvarLocalCalculatedSetNode As TreeNode
                Dim mvarLocalCalculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet

                'Get from the same heirarchy all the local calculated sets
                For Each mvarLocalCalculatedSet In mvarLocalCalculatedSets
                    ' Local calculated sets share image index 42 with named sets, so the two look
                    ' alike in the tree; the type of the object in Tag tells them apart.
                    mvarLocalCalculatedSetNode = New TreeNode(mvarLocalCalculatedSet.Name, 42, 42)
                    mvarLocalCalculatedSetNode.Tag = mvarLocalCalculatedSet
                    ParentNode.Nodes.Add(mvarLocalCalculatedSetNode)
                Next

            Catch ex As Exception
                ' Errors are shown and swallowed; sets already added stay under the node.
                System.Windows.Forms.MessageBox.Show("Add Local Calculated Sets - CubeView" & vbNewLine & vbNewLine & _
                                                    ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

#End Region

#Region " Run Selectors - for Members only "


        ''' <summary>
        ''' Opens the member selector on a level and returns the chosen members, or Nothing on
        ''' cancel. An IsSearch value of "Search" opens the dialog in DesignerSearch mode; any other
        ''' value, including the default empty string, opens it in Designer mode. The settings from
        ''' the previous search are pushed into the dialog first and read back after it closes,
        ''' whether or not the user pressed OK.
        ''' </summary>
        Public Overridable Function SelectLevelMembers(ByRef StartLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level, Optional ByVal IsSearch As String = "") As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
            Dim MyMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing
            Dim MemberSelectorDialog As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning

            'Run the dialog
            If IsSearch = "Search" Then
                MemberSelectorDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(StartLevel, "DesignerSearch")
            Else
                MemberSelectorDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(StartLevel, "Designer")
            End If

            ' Restores the last search state, so the dialog reopens with the previous starts-with,
            ' contains and ends-with text, restriction, radio choice, result count, match-case
            ' setting, Excel source and selected text box.
            MemberSelectorDialog.LastEndsWith = LastEndsWith
            MemberSelectorDialog.LastStartsWith = LastStartsWith
            MemberSelectorDialog.LastContains = LastContains
            MemberSelectorDialog.LastRestriction = LastSearchString
            MemberSelectorDialog.LastRadioButton = LastRadioButton
            MemberSelectorDialog.LastReturnedMembersNumber = LastReturnedMemberNumber
            MemberSelectorDialog.LastChkMatchCase = LastChkMatchCase

            MemberSelectorDialog.LastExcelLoadFromExcel = LastExcelLoadFromExcelDialogFind
            MemberSelectorDialog.LastFileLoadFromExcel = LastFileLoadFromExcelDialogFind
            MemberSelectorDialog.LastFolderLoadFromExcel = LastFolderLoadFromExcelDialogFind
            MemberSelectorDialog.LastSelectedTextBox = LastSelectedTextBox

            ' In this method InitializeDialog runs after the Last* values are set and before the
            ' image lists are assigned. SelectHeirarchyMembers assigns the image lists first, but
            ' both set the saved state before InitializeDialog.
            MemberSelectorDialog.InitializeDialog()
            MemberSelectorDialog.ImageList16 = Me.ImageList16
            MemberSelectorDialog.ImageList16Olap = Me.ImageList16Olap
            MemberSelectorDialog.SetButtonIcons()
            ' The control is passed as the dialog's owner. Afterwards BringToFront puts the
            ' control back on top of its siblings.
            MemberSelectorDialog.ShowDialog(Me)
            Me.BringToFront()
            ' The state is copied back before DialogOk is checked, so even a cancelled search
            ' remembers what was entered.
            LastSearchString = MemberSelectorDialog.LastRestriction
            LastRadioButton = MemberSelectorDialog.LastRadioButton
            LastReturnedMemberNumber = MemberSelectorDialog.LastReturnedMembersNumber
            LastChkMatchCase = MemberSelectorDialog.LastChkMatchCase

            LastExcelLoadFromExcelDialogFind = MemberSelectorDialog.LastExcelLoadFromExcel
            LastFileLoadFromExcelDialogFind = MemberSelectorDialog.LastFileLoadFromExcel
            LastFolderLoadFromExcelDialogFind = MemberSelectorDialog.LastFolderLoadFromExcel

            'Store the dialog state
            LastStartsWith = MemberSelectorDialog.LastStartsWith
            LastContains = MemberSelectorDialog.LastContains
            LastEndsWith = MemberSelectorDialog.LastEndsWith

            LastSelectedTextBox = MemberSelectorDialog.LastSelectedTextBox

            ' MdxSearch is only updated on OK, so a cancel keeps the previous search expression.
            If MemberSelectorDialog.DialogOk Then
                MyMembers = MemberSelectorDialog.Members
                MdxSearch = MemberSelectorDialog.MdxSearch

                ' A result that is not Nothing but has no members shows the no-members message and
                ' sets StartNewSearch; the empty collection is still returned. A Nothing result
                ' skips the message.
                If Not MyMembers Is Nothing AndAlso MyMembers.Count <= 0 Then
                    System.Windows.Forms.MessageBox.Show(My.Resources.CubePlayerLocalization.Z00008_NO_MEMBERS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    StartNewSearch = True
                End If
            End If

            ' The dialog's Members reference is cleared before disposal. MyMembers still holds the
            ' collection, so the caller receives it.
            MemberSelectorDialog.Members = Nothing
            MemberSelectorDialog.Close()
            MemberSelectorDialog.Dispose()
            MemberSelectorDialog = Nothing

            Return MyMembers
        End Function

        ''' <summary>
        ''' Hierarchy version of SelectLevelMembers, with the same round trip of search state. It
        ''' does not pass or read LastSelectedTextBox, and an empty result shows the message without
        ''' setting StartNewSearch.
        ''' </summary>
        Protected Overridable Function SelectHeirarchyMembers(ByRef StartHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy, Optional ByVal IsSearch As String = "") As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
            Dim MyMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members = Nothing
            Dim MemberSelectorDialog As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning

            'Run the dialog
            If IsSearch = "Search" Then
                MemberSelectorDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(StartHeirarchy, "DesignerSearch")
            Else
                MemberSelectorDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(StartHeirarchy, "Designer")
            End If

            ' The image lists and button icons are set before the saved search state, the reverse
            ' of SelectLevelMembers. InitializeDialog still runs last, just before ShowDialog.
            MemberSelectorDialog.ImageList16 = Me.ImageList16
            MemberSelectorDialog.ImageList16Olap = Me.ImageList16Olap
            MemberSelectorDialog.SetButtonIcons()
            MemberSelectorDialog.LastEndsWith = LastEndsWith
            MemberSelectorDialog.LastStartsWith = LastStartsWith
            MemberSelectorDialog.LastContains = LastContains
            MemberSelectorDialog.LastRestriction = LastSearchString
            MemberSelectorDialog.LastRadioButton = LastRadioButton
            MemberSelectorDialog.LastReturnedMembersNumber = LastReturnedMemberNumber
            MemberSelectorDialog.LastChkMatchCase = LastChkMatchCase

            MemberSelectorDialog.LastExcelLoadFromExcel = LastExcelLoadFromExcelDialogFind
            MemberSelectorDialog.LastFileLoadFromExcel = LastFileLoadFromExcelDialogFind
            MemberSelectorDialog.LastFolderLoadFromExcel = LastFolderLoadFromExcelDialogFind

            MemberSelectorDialog.InitializeDialog()
            MemberSelectorDialog.ShowDialog(Me)
            Me.BringToFront()

            'Store the dialog state
            LastEndsWith = MemberSelectorDialog.LastEndsWith
            LastStartsWith = MemberSelectorDialog.LastStartsWith
            LastContains = MemberSelectorDialog.LastContains
            LastSearchString = MemberSelectorDialog.LastRestriction
            LastRadioButton = MemberSelectorDialog.LastRadioButton
            LastReturnedMemberNumber = MemberSelectorDialog.LastReturnedMembersNumber
            LastChkMatchCase = MemberSelectorDialog.LastChkMatchCase

            LastExcelLoadFromExcelDialogFind = MemberSelectorDialog.LastExcelLoadFromExcel
            LastFileLoadFromExcelDialogFind = MemberSelectorDialog.LastFileLoadFromExcel
            LastFolderLoadFromExcelDialogFind = MemberSelectorDialog.LastFolderLoadFromExcel
            If MemberSelectorDialog.DialogOk Then
                MyMembers = MemberSelectorDialog.Members
                MdxSearch = MemberSelectorDialog.MdxSearch

                If Not MyMembers Is Nothing AndAlso MyMembers.Count <= 0 Then MessageBox.Show(My.Resources.CubePlayerLocalization.Z00008_NO_MEMBERS, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            MemberSelectorDialog.Members = Nothing
            MemberSelectorDialog.Close()
            MemberSelectorDialog.Dispose()
            MemberSelectorDialog = Nothing

            Return MyMembers
        End Function


#End Region

#Region "Hide From Designer Only"
        ''' <summary>
        ''' Browsable(False) keeps Cube out of the designer property grid. Setting it stores the
        ''' cube and then calls InitialiseControlState, so every assignment re-runs the control's
        ''' initialisation, even of the same cube or Nothing.
        ''' </summary>
        <Browsable(False)> _
        Public Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
            Get
                Return mvarCube
            End Get
            Set(ByVal value As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube)
                mvarCube = value
                Me.InitialiseControlState()
            End Set
        End Property

        ''' <summary>
        ''' A plain flag in a backing field; setting it does not refresh the control. AllowDrag and
        ''' AllowExpand below work the same way.
        ''' </summary>
        Public Property AllowMouseDown() As Boolean
            Get
                Return mvarAllowMouseDown
            End Get
            Set(ByVal value As Boolean)
                mvarAllowMouseDown = value
            End Set
        End Property

        Public Property AllowDrag() As Boolean
            Get
                Return mvarAllowDrag
            End Get
            Set(ByVal value As Boolean)
                mvarAllowDrag = value
            End Set
        End Property

        Public Property AllowExpand() As Boolean
            Get
                Return mvarAllowExpand
            End Get
            Set(ByVal value As Boolean)
                mvarAllowExpand = value
            End Set
        End Property
#End Region

#Region "Exposed Dialog Variables"

        ''' <summary>
        ''' Holds the MDX expression from the last member selector closed with OK;
        ''' SelectLevelMembers and SelectHeirarchyMembers write it.
        ''' </summary>
        Public Property MdxSearch() As String
            Get
                Return mvarMDXsearch
            End Get
            Set(ByVal value As String)
                mvarMDXsearch = value
            End Set
        End Property

        ''' <summary>
        ''' The private Last* properties keep search settings between member selector calls on this
        ''' control instance, so each dialog reopens with the previous values. They wrap backing
        ''' fields without any checks.
        ''' </summary>
        Private Property LastSearchString() As String
            Get
                Return mvarLastSearchString
            End Get
            Set(ByVal value As String)
                mvarLastSearchString = value
            End Set
        End Property

        Private Property LastRadioButton() As String
            Get
                Return mvarLastRadioButton
            End Get
            Set(ByVal value As String)
                mvarLastRadioButton = value
            End Set
        End Property

        Private Property LastChkMatchCase() As Boolean
            Get
                Return mvarLastChkMatchCase
            End Get
            Set(ByVal value As Boolean)
                mvarLastChkMatchCase = value
            End Set
        End Property

        ''' <summary>
        ''' The returned member count is stored as a String, not as a number.
        ''' </summary>
        Private Property LastReturnedMemberNumber() As String
            Get
                Return mvarLastReturnedMemberNumber
            End Get
            Set(ByVal value As String)
                mvarLastReturnedMemberNumber = value
            End Set
        End Property

        Private Property LastStartsWith() As String
            Get
                Return mvarLastStartsWith
            End Get
            Set(ByVal value As String)
                mvarLastStartsWith = value
            End Set
        End Property

        Private Property LastContains() As String
            Get
                Return mvarLastContains
            End Get
            Set(ByVal value As String)
                mvarLastContains = value
            End Set
        End Property

        Private Property LastEndsWith() As String
            Get
                Return mvarLastEndsWith
            End Get
            Set(ByVal value As String)
                mvarLastEndsWith = value
            End Set
        End Property

#End Region

#End Region

    End Class

End Namespace
