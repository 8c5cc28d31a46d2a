' Handles the dimension tree's context-menu actions: creating local calculated sets, editing
' calculated items and inner queries, and exporting items locally or to the master. Each handler
' starts from TreeViewControl.SelectedNode and returns quietly when there is no node or no Tag. It
' then uses Select Case True to pick a branch by the exact runtime type of the Tag object, so only
' the first matching branch runs. Creation and editing call the class's Create and Edit helpers
' and then update tree nodes in place. Edits and exports report to listeners only by raising
' PropertyChanged with a PropertyEnum value and the affected object.
#Region " Imports "

Imports System
Imports System.Windows.Forms

Imports GarroTix.Common.Tooltips

#End Region 'Imports

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDimensionSource
  Inherits DimensionAllSource

  'PROPERTY CHANGED.

  Private Sub OnMenuCreateCalculatedSet(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCreateCalculatedSet.Click

    'VALIDATE.
    If (TreeViewControl.SelectedNode Is Nothing) Then Exit Sub
    ' Every Case below calls Tag.GetType(), so both guards must run before the Select or a Nothing
    ' Tag would throw.
    If (TreeViewControl.SelectedNode.Tag Is Nothing) Then Exit Sub

    ' Each Case compares with Is against GetType, so it matches the exact type only; a subclass of
    ' LocalCalculatedSets or Heirarchy falls through every branch and nothing happens.
    Select Case True

      ' The selected node is the calculated-sets folder itself: the new set is built for the
      ' folder's owning Heirarchy and hung directly under this folder.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets))

        'GET ACTUAL..
        Dim heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets).Heirarchy
        If (heirarchy Is Nothing) Then Exit Sub

        'ADD.
        Dim createCalculatedSet As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CreateLocalCalculatedSet(heirarchy)
        ' A Nothing result from the helper ends the handler with the tree unchanged.
        If (createCalculatedSet Is Nothing) Then Exit Sub

        'CREATE NEW NODE.
        Dim dimensionNode As New TreeNode(CType(createCalculatedSet, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).Name, 42, 42)
        ' Storing the set object in Tag is what lets the Edit and Export handlers recognise this
        ' node later as a LocalCalculatedSet.
        dimensionNode.Tag = createCalculatedSet

        'ADD NODE.
        TreeViewControl.SelectedNode.Nodes.Add(dimensionNode)
        ' The child is added before SelectNode is handed the parent folder and the new name, so
        ' the named node already exists among the folder's children.
        SelectNode(TreeViewControl.SelectedNode, dimensionNode.Text)

      ' The selected node is a hierarchy: the new set goes under the hierarchy's calculated-sets
      ' child folder, not under the hierarchy node itself.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy))

        'GET SELECTED NODE.
        Dim selectedNode As TreeNode = TreeViewControl.SelectedNode
        If (selectedNode Is Nothing) Then Exit Sub
        If (selectedNode.Tag Is Nothing) Then Exit Sub
        If (Not selectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) Then Exit Sub
        ' A hierarchy node with no children cannot hold the calculated-sets folder, so the handler
        ' stops before searching.
        If (selectedNode.Nodes.Count <= 0) Then Exit Sub

        'GET ACTUAL..
        Dim heirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        If (heirarchy Is Nothing) Then Exit Sub

        'FIND DIMENSION SELECTED IN THE TREE.
        Dim calculatedSetsNode As TreeNode = Nothing
        ' Only the first child whose Tag is exactly LocalCalculatedSets is used; any later such
        ' child is ignored.
        For Each targetNode As TreeNode In selectedNode.Nodes
          If (Not targetNode.Tag Is Nothing) AndAlso (targetNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets)) Then
            calculatedSetsNode = targetNode
            Exit For
          End If
        Next
        ' The search comes before CreateLocalCalculatedSet, so when no folder exists the create
        ' helper is never called.
        If (calculatedSetsNode Is Nothing) Then Exit Sub

        'CREATE LOCAL CALCULATED SET.
        Dim setsLocalCalculated As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CreateLocalCalculatedSet(heirarchy)
        If (setsLocalCalculated Is Nothing) Then Exit Sub

        'CREATE NEW NODE.
        Dim dimensionNode As New TreeNode(CType(setsLocalCalculated, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).Name, 42, 42)
        dimensionNode.Tag = setsLocalCalculated

        'ADD NODE.
        calculatedSetsNode.Nodes.Add(dimensionNode)
        ' Expanding the folder and then calling EnsureVisible scrolls the new node into view.
        ' Unlike the folder branch, the selection stays on the hierarchy node.
        calculatedSetsNode.Expand()
        dimensionNode.EnsureVisible()

    End Select

  End Sub

  ''' <summary>
  ''' Opens the editor that matches the selected item's type. When the editor reports OK, the node
  ''' text is refreshed from the object and listeners are notified.
  ''' </summary>
  Private Sub OnMenuEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuEdit.Click

    'VALIDATE.
    If (TreeViewControl.SelectedNode Is Nothing) Then Exit Sub
    If (TreeViewControl.SelectedNode.Tag Is Nothing) Then Exit Sub

    Select Case True

      ' A server measure is edited through EditCalculatedMeasure and needs a non-Nothing
      ' MeasureGroup before the editor is opened.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))

        'FLAG.
        Dim wasDialogOk As Boolean = False

        'GET SELECTED.
        Dim selectedMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        Dim selectedMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = selectedMeasure.MeasureGroup
        If (selectedMeasure Is Nothing) Then Exit Sub
        If (selectedMeasureGroup Is Nothing) Then Exit Sub

        'EDIT.
        wasDialogOk = EditCalculatedMeasure(selectedMeasure)
        ' The editor may have renamed the object, so the node text is taken from its Name after
        ' the dialog rather than kept as it was.
        If (wasDialogOk) Then

          'CHANGE NAME.
          TreeViewControl.SelectedNode.Text = selectedMeasure.Name
          ' This stores the same object that was already the Tag; the edit changed that object
          ' itself.
          TreeViewControl.SelectedNode.Tag = selectedMeasure

          'CONTINUE..
          RaiseEvent PropertyChanged(Me, PropertyEnum.AlteredCalculatedMember, CObj(selectedMeasure))

        End If

      ' Local calculated members follow the same edit, rename and notify steps, and raise the same
      ' AlteredCalculatedMember value as measures.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember))

        'FLAG.
        Dim wasDialogOk As Boolean = False

        'GET SELECTED.
        Dim selectedMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        If (selectedMeasure Is Nothing) Then Exit Sub

        'EDIT.
        wasDialogOk = EditLocalCalculatedMember(selectedMeasure)
        If (wasDialogOk) Then

          'CHANGE NAME.
          TreeViewControl.SelectedNode.Text = selectedMeasure.Name
          TreeViewControl.SelectedNode.Tag = selectedMeasure

          'CONTINUE..
          RaiseEvent PropertyChanged(Me, PropertyEnum.AlteredCalculatedMember, CObj(selectedMeasure))

        End If

      ' Local calculated sets are edited with EditLocalCalculatedSet and still report
      ' AlteredCalculatedMember, so listeners cannot tell sets from members by the enum value
      ' alone.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet))

        'FLAG.
        Dim wasDialogOk As Boolean = False

        'GET SELECTED.
        Dim selectedMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        If (selectedMeasure Is Nothing) Then Exit Sub

        'EDIT.
        wasDialogOk = EditLocalCalculatedSet(selectedMeasure)
        If (wasDialogOk) Then

          'CHANGE NAME.
          TreeViewControl.SelectedNode.Text = selectedMeasure.Name
          TreeViewControl.SelectedNode.Tag = selectedMeasure

          'CONTINUE..
          RaiseEvent PropertyChanged(Me, PropertyEnum.AlteredCalculatedMember, CObj(selectedMeasure))

        End If

      ' Named sets go through EditCalculatedNamedSet and follow the same rename and notify
      ' pattern.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet))

        'FLAG.
        Dim wasDialogOk As Boolean = False

        'GET SELECTED.
        Dim selectedMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        If (selectedMeasure Is Nothing) Then Exit Sub

        'EDIT.
        wasDialogOk = EditCalculatedNamedSet(selectedMeasure)
        If (wasDialogOk) Then

          'CHANGE NAME.
          TreeViewControl.SelectedNode.Text = selectedMeasure.Name
          TreeViewControl.SelectedNode.Tag = selectedMeasure

          'CONTINUE..
          RaiseEvent PropertyChanged(Me, PropertyEnum.AlteredCalculatedMember, CObj(selectedMeasure))

        End If

      ' Inner queries are edited in a dialog opened here rather than through a helper. The node
      ' text is never changed, and success raises QueryDesignerEditorInnerQuery.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery))

        'FLAG.
        Dim wasDialogOk As Boolean = False

        'GET SELECTED.
        Dim querySelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery)
        If (querySelected Is Nothing) Then Exit Sub

        Dim isDialogOk As Boolean = False
        ' The image lists are assigned before InitialiseControlState, so they are in place before
        ' the dialog sets up its controls.
        Dim popupDialogCalculatedMember As New Dialogs.MSOlap80.InteropAdomd.DialogInnerQueryEditor(querySelected)
        popupDialogCalculatedMember.ImageList16 = ImageList16
        popupDialogCalculatedMember.ImageList16Olap = ImageList16Olap
        popupDialogCalculatedMember.InitialiseControlState()
        ' ShowDialog is modal, so DialogOk is read only after the user has closed the dialog.
        popupDialogCalculatedMember.ShowDialog()
        ' Brings this control back to the front once the modal dialog has returned.
        Me.BringToFront()

        'ASSIGNMENT.
        If (Not popupDialogCalculatedMember Is Nothing) AndAlso (popupDialogCalculatedMember.DialogOk) Then isDialogOk = popupDialogCalculatedMember.DialogOk

        'TEAR DOWN POPUP.
        popupDialogCalculatedMember.Close()
        ' DialogOk has already been copied into isDialogOk, so the dialog can be closed and
        ' disposed whether it was accepted or cancelled.
        popupDialogCalculatedMember.Dispose()
        popupDialogCalculatedMember = Nothing

        'WAS OK?
        If (isDialogOk) Then

          'CONTINUE..
          RaiseEvent PropertyChanged(Me, PropertyEnum.QueryDesignerEditorInnerQuery, CObj(querySelected))

        End If

    End Select

  End Sub

  Private Sub CreateNameSet()

  End Sub

  ''' <summary>
  ''' Asks listeners, through PropertyChanged with GlobalMeasureToLocal and the Tag object, to
  ''' export the selected item locally. Only some types and scopes qualify.
  ''' </summary>
  Private Sub OnMenuExportLocal(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExportLocal.Click

    'VALIDATE.
    If (TreeViewControl.SelectedNode Is Nothing) Then Exit Sub
    If (TreeViewControl.SelectedNode.Tag Is Nothing) Then Exit Sub

    Select Case True

      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))

        'CAST.
        Dim measureSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        ' The test below reads Not (scope <> Global), which is plain equality. For
        ' MeasureScopeGlobal the inner test is False and Not makes it True, so the event fires.
        ' Any other scope raises nothing.
        If (measureSelected Is Nothing) Then Exit Sub

        'SCOPE MUST BE GLOBAL.
        If (Not measureSelected.MeasureScope <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.MeasureScopeGlobal) Then

          'ASSIGNMENT.
          RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToLocal, TreeViewControl.SelectedNode.Tag)
        End If

      ' Local calculated members are passed on with no scope check.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember))

        'CAST.
        Dim memberSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        If (memberSelected Is Nothing) Then Exit Sub

        'CONTINUE..
        RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToLocal, TreeViewControl.SelectedNode.Tag)

      ' Local calculated sets are likewise passed on with no scope check.
      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet))

        'CAST.
        Dim setSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        If (setSelected Is Nothing) Then Exit Sub

        'CONTINUE..
        RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToLocal, TreeViewControl.SelectedNode.Tag)

      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet))

        'CAST.
        Dim setSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        ' A named set is passed on only when its SetScope is NamedSetSharedScope; any other scope
        ' raises nothing.
        If (setSelected Is Nothing) Then Exit Sub

        'SCOPE MUST BE GLOBAL.
        If (setSelected.SetScope = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetScopeType.NamedSetSharedScope) Then

          'ASSIGNMENT.
          RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToLocal, TreeViewControl.SelectedNode.Tag)
        End If

    End Select

  End Sub

  ''' <summary>
  ''' Same types and scope rules as the local export. The only difference is that the event carries
  ''' GlobalMeasureToMaster.
  ''' </summary>
  Private Sub OnMenuExportMaster(ByVal sender As Object, ByVal e As EventArgs) Handles MenuExportMaster.Click

    'VALIDATE.
    If (TreeViewControl.SelectedNode Is Nothing) Then Exit Sub
    If (TreeViewControl.SelectedNode.Tag Is Nothing) Then Exit Sub

    Select Case True

      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure))

        'CAST.
        Dim measureSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        ' As in the local export, the double-negative test below lets only MeasureScopeGlobal
        ' measures raise the event.
        If (measureSelected Is Nothing) Then Exit Sub

        'SCOPE MUST BE GLOBAL.
        If (Not measureSelected.MeasureScope <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.MeasureScopeGlobal) Then

          'ASSIGNMENT.
          RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToMaster, TreeViewControl.SelectedNode.Tag)
        End If

      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember))

        'CAST.
        Dim memberSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        ' Local calculated members reach the master export with no scope filter.
        If (memberSelected Is Nothing) Then Exit Sub

        'CONTINUE..
        RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToMaster, TreeViewControl.SelectedNode.Tag)

      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet))

        'CAST.
        Dim setSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        ' Local calculated sets reach the master export with no scope filter.
        If (setSelected Is Nothing) Then Exit Sub

        'CONTINUE..
        RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToMaster, TreeViewControl.SelectedNode.Tag)

      Case (TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet))

        'CAST.
        Dim setSelected As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = CType(TreeViewControl.SelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        ' Only named sets with NamedSetSharedScope raise GlobalMeasureToMaster; any other scope
        ' does nothing.
        If (setSelected Is Nothing) Then Exit Sub

        'SCOPE MUST BE GLOBAL.
        If (setSelected.SetScope = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetScopeType.NamedSetSharedScope) Then

          'ASSIGNMENT.
          RaiseEvent PropertyChanged(Me, PropertyEnum.GlobalMeasureToMaster, TreeViewControl.SelectedNode.Tag)
        End If

    End Select

  End Sub

End Class

End Namespace
