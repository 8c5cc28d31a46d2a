' Fills the designer's list view with OLAP levels and builds the dimension-function menus that let
' the user attach inner functions to each query hierarchy. PrepareDimFunctions walks CPHeirarchies
' and has CreateDimFunctions fill two parallel menus per hierarchy: a toolbar drop-down and a menu
' item. Every function entry stores its hierarchy in Tag and routes its click to
' OnMenuCreateDimFunction. That handler picks a measure through CheckForMeasureInFunctions and
' runs FormOlapInnerFunctionSelector modally. It then adds the accepted function to the
' hierarchy's CPInnerFunctions and raises PropertyChanged. Functions already stored on a hierarchy
' appear in Remove and Edit submenus whose items carry the function itself in Tag.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.DimensionSourceStatic
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionPicker2
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

#Region " LOCAL VARS "

#End Region

#Region " Designer Clipboard "

    ''' <summary>
    ''' Adds each level in MyArrayList to the list view unless it is already shown. Nothing or an
    ''' empty list returns before any repaint bracket or event. Items whose runtime type is not
    ''' exactly Server.Level are skipped silently.
    ''' </summary>
    Friend Sub DropDimensionLevelsOnListView(ByVal MyArrayList As ArrayList, Optional ByVal MyFireEvent As Boolean = True)
        If MyArrayList Is Nothing Then Exit Sub
        If MyArrayList.Count <= 0 Then Exit Sub
        Dim myEnum As IEnumerator = MyArrayList.GetEnumerator
        Dim myExistingIsPresent As Boolean
        Dim myLevel As Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim myLevel1 As Connectors.MSOlap80.AdomdInterop.Server.Level
        ' Batches all additions into one repaint; EndUpdate further down closes the bracket for
        ' both branches.
        Me.ListViewControl.BeginUpdate()
        ' The presence check only runs when the view already has items. When it starts empty,
        ' every Level in the input is added, so a level listed twice in MyArrayList appears twice.
        If Me.ListViewControl.Items.Count > 0 Then
            Do While myEnum.MoveNext
                myExistingIsPresent = False
                ' GetType Is GetType is an exact type match, so a subclass of Server.Level is
                ' ignored here.
                If myEnum.Current.GetType Is GetType(Server.Level) Then
                    myLevel = CType(myEnum.Current, Server.Level)
                    myExistingIsPresent = Me.IsItemPresent(myLevel)
                    If myExistingIsPresent = False Then
                        ' The caption comes from the BaseOlapElement view of the level, and the
                        ' icon index is chosen by IconHelper from the level's depth.
                        With CType(myLevel, AdomdInterop.Server.BaseOlapElement)
                            Dim myListViewItem As ListViewItem = Me.AddListItem(.Caption, myLevel, IconHelper.GetLevelIconIndex(myLevel.Depth))
                        End With
                    End If
                End If
            Loop
        Else
            ' Empty view: nothing can collide with existing rows, so levels are added without
            ' IsItemPresent.
            Do While myEnum.MoveNext
                If myEnum.Current.GetType Is GetType(Server.Level) Then
                    myLevel1 = CType(myEnum.Current, Server.Level)
                    With CType(myLevel1, AdomdInterop.Server.BaseOlapElement)
                        Dim myListViewItem As ListViewItem = Me.AddListItem(.Caption, myLevel1, IconHelper.GetLevelIconIndex(myLevel1.Depth))
                    End With
                End If
            Loop
        End If
        Me.ListViewControl.EndUpdate()
        ' This runs whenever the list was non-empty, even if every level was already present or
        ' none was a Level. Passing False lets a caller add levels without notifying
        ' PropertyChanged listeners.
        If MyFireEvent = True Then RaiseEvent PropertyChanged(Me, PropertyEnum.PropertyMeasureAdded, Nothing)
    End Sub

#End Region

#Region " OLAP Dimension functions "

    ''' <summary>
    ''' Rebuilds MyMenu's drop-down for one hierarchy. All function entries share
    ''' OnMenuCreateDimFunction, which tells them apart only by their Text, so an entry's caption is
    ''' also the function name handed to the selector dialog. Any exception is swallowed and can
    ''' leave the menu partly built.
    ''' </summary>
    Private Sub CreateDimFunctions(ByRef MyCPHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy, ByRef MyMenu As ToolStripMenuItem)
        If MyMenu Is Nothing = False Then
            Try
                Dim myToolStripMenuItem As ToolStripMenuItem
                Dim myToolStripMenuItem1 As ToolStripMenuItem
                Dim myToolStripMenuItemRemove As ToolStripMenuItem
                Dim myToolStripMenuItemEdit As ToolStripMenuItem
                ' Clearing first makes the method repeatable on the same menu without duplicating
                ' entries.
                If MyMenu.DropDownItems.Count > 0 Then MyMenu.DropDownItems.Clear()
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                MyMenu.DropDownItems.Add(New ToolStripSeparator())
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0032_ISOLATE, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                MyMenu.DropDownItems.Add(New ToolStripSeparator())
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0007_FUNCTION_ORDER_BY_ABC, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                MyMenu.DropDownItems.Add(New ToolStripSeparator())
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                ' The literal " - Item(n)" suffix becomes part of the Text that
                ' OnMenuCreateDimFunction passes on as the function name.
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0075_ITEM_N & " - Item(n)", Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                MyMenu.DropDownItems.Add(New ToolStripSeparator())
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                ' The NonEmpty entry and its separator are left out when the cube's server type is
                ' ASRelationOlap.
                If Me.Cube.ServerType <> Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.ASRelationOlap Then
                    MyMenu.DropDownItems.Add(New ToolStripSeparator())
                    myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0025_NONEMPTY, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                    myToolStripMenuItem.Tag = MyCPHeirarchy
                    MyMenu.DropDownItems.Add(myToolStripMenuItem)
                End If
                MyMenu.DropDownItems.Add(New ToolStripSeparator())
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0032_VISUALTOTALS, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)
                MyMenu.DropDownItems.Add(New ToolStripSeparator())
                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0033_PARALLEL_PERIODS, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)

                MyMenu.DropDownItems.Add(New ToolStripSeparator())

                myToolStripMenuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0026_DRILL_DOWN_LEVEL, Nothing, AddressOf OnMenuCreateDimFunction) 'create event
                myToolStripMenuItem.Tag = MyCPHeirarchy
                MyMenu.DropDownItems.Add(myToolStripMenuItem)

                ' The Remove and Edit submenus exist only while the hierarchy already holds at
                ' least one inner function.
                If MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                    myToolStripMenuItemRemove = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_REMOVE_FUNCTIONS)
                    myToolStripMenuItemRemove.Tag = MyCPHeirarchy
                    MyMenu.DropDownItems.Add(New ToolStripSeparator())
                    MyMenu.DropDownItems.Add(myToolStripMenuItemRemove)

                    myToolStripMenuItemEdit = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_EDIT)
                    myToolStripMenuItemEdit.Tag = MyCPHeirarchy
                    MyMenu.DropDownItems.Add(New ToolStripSeparator())

                    MyMenu.DropDownItems.Add(myToolStripMenuItemEdit)

                    Dim mySearchText As String
                    Dim myCaption As String
                    Dim myArraySplit() As String
                    For Each myFunction As Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction In MyCPHeirarchy.CPInnerFunctions
                        myCaption = myFunction.Caption(MyCPHeirarchy.Name)

                        ' Shortens the display name to the part after " -". For example, "Top -
                        ' TopCount" splits into "Top" and " TopCount", so the text used is "
                        ' TopCount", with its leading space. With more than one separator only the
                        ' second piece is used, and a name without " -" is used whole.
                        myArraySplit = Split(myFunction.FunctionItemName, " -")
                        If myArraySplit.Length > 1 Then
                            If myArraySplit(1) Is Nothing = False Then
                                mySearchText = myArraySplit(1)
                            Else
                                mySearchText = myFunction.FunctionItemName
                            End If
                        Else
                            mySearchText = myFunction.FunctionItemName
                        End If

                        ' Unlike the function entries above, these items carry the CPInnerFunction
                        ' in Tag, not the hierarchy, so the remove and edit handlers receive the
                        ' function directly. Each entry shows icon 161 of ImageList16.
                        myToolStripMenuItem1 = New ToolStripMenuItem(mySearchText & ", " & myCaption, ImageList16.Images.Item(161))
                        AddHandler myToolStripMenuItem1.Click, AddressOf OnMenuRemoveDimFunction
                        myToolStripMenuItem1.Tag = myFunction
                        myToolStripMenuItem1.Text = mySearchText & ", " & myCaption
                        myToolStripMenuItemRemove.DropDownItems.Add(myToolStripMenuItem1)

                        ' Functions named DDMember, DDSet, DUMember or DUSet can be removed but
                        ' get no Edit entry.
                        If myFunction.FunctionName <> "DDMember" AndAlso myFunction.FunctionName <> "DDSet" AndAlso myFunction.FunctionName <> "DUMember" AndAlso myFunction.FunctionName <> "DUSet" Then
                            myToolStripMenuItem1 = New ToolStripMenuItem(mySearchText & ", " & myCaption, ImageList16.Images.Item(161))
                            AddHandler myToolStripMenuItem1.Click, AddressOf OnMenuEditDimFunction
                            myToolStripMenuItem1.Tag = myFunction
                            myToolStripMenuItem1.Text = mySearchText & ", " & myCaption
                            myToolStripMenuItemEdit.DropDownItems.Add(myToolStripMenuItem1)
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds both dimension-function menus from scratch, one submenu per hierarchy. Two separate
    ''' ToolStripMenuItem trees are built because a WinForms tool strip item belongs to only one
    ''' owner collection at a time. Errors are swallowed, leaving whatever was added before the
    ''' failure.
    ''' </summary>
    Private Sub PrepareDimFunctions()
        Try
            Me.ToolButtonDimensionFunctions.DropDownItems.Clear()
            MenuItemDimFunctions.DropDownItems.Clear()

            ' With no hierarchies both menus stay empty after the clears above.
            If Not CPHeirarchies Is Nothing AndAlso CPHeirarchies.Count > 0 Then
                For Each CPHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy In CPHeirarchies
                    Dim myDimensionMenu As New ToolStripMenuItem()
                    Dim myDimensionMenu1 As New ToolStripMenuItem()

                    ' A hierarchy whose unique name differs from its dimension's is captioned
                    ' "Dimension.Hierarchy". When the two unique names match, only the dimension
                    ' name is shown.
                    If CPHeirarchy.Dimension.UniqueName <> CPHeirarchy.UniqueName Then
                        myDimensionMenu.Text = CPHeirarchy.Dimension.Name & "." & CPHeirarchy.Heirarchy.Name
                        myDimensionMenu1.Text = CPHeirarchy.Dimension.Name & "." & CPHeirarchy.Heirarchy.Name
                    Else
                        myDimensionMenu.Text = CPHeirarchy.Dimension.Name
                        myDimensionMenu1.Text = CPHeirarchy.Dimension.Name
                    End If

                    Me.CreateDimFunctions(CPHeirarchy, myDimensionMenu)
                    Me.CreateDimFunctions(CPHeirarchy, myDimensionMenu1)

                    Me.ToolButtonDimensionFunctions.DropDownItems.Add(myDimensionMenu)
                    MenuItemDimFunctions.DropDownItems.Add(myDimensionMenu1)

                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chooses the measure handed to the function selector, inspecting only the first
    ''' DataParserObjects entry. A Measure there is returned as is. A CPMeasureGroup yields its
    ''' first measure; an empty group falls back to the cube's default measure, or else the cube's
    ''' first measure. A group with Measures = Nothing, any other object type, or an empty
    ''' DataParserObjects list returns Nothing. A Nothing list uses the cube fallback. On an
    ''' exception a message box is shown and whatever was assigned so far is returned.
    ''' </summary>
    Public Function CheckForMeasureInFunctions(ByVal o As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner) As Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim myMeasure As Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing
        Try

            If Not o.DataParserObjects Is Nothing Then
                If o.DataParserObjects.Count > 0 Then
                    If o.DataParserObjects(0).ServerObject.GetType Is GetType(Server.Measure) Then
                        myMeasure = CType(o.DataParserObjects(0).ServerObject, Server.Measure)
                    ElseIf o.DataParserObjects(0).ServerObject.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) Then
                        Dim myCPMeasureGroup As Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = CType(o.DataParserObjects(0).ServerObject, Server.CPMeasureGroup)
                        Dim myName As String = ""
                        If Not myCPMeasureGroup.Measures Is Nothing Then
                            If myCPMeasureGroup.Measures.Count > 0 Then
                                myMeasure = myCPMeasureGroup.Measures(0)
                            Else
                                If Not Me.Cube.DefaultMeasure Is Nothing Then
                                    myMeasure = Me.Cube.DefaultMeasure
                                Else
                                    myMeasure = Me.Cube.Measures(0)
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                If Not Me.Cube.DefaultMeasure Is Nothing Then
                    myMeasure = Me.Cube.DefaultMeasure
                Else
                    myMeasure = Me.Cube.Measures(0)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Check measure for function.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return myMeasure
    End Function

    ''' <summary>
    ''' Shared click handler for every function entry built by CreateDimFunctions. It returns
    ''' silently unless the sender is exactly a ToolStripMenuItem whose Tag is exactly a
    ''' CPHeirarchy.
    ''' </summary>
    Private Sub OnMenuCreateDimFunction(ByVal MySender As Object, ByVal MyEvents As System.EventArgs)
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType Is GetType(ToolStripMenuItem) = False Then Exit Sub
        Dim myToolStripMenuItem As ToolStripMenuItem = CType(MySender, ToolStripMenuItem)
        If myToolStripMenuItem Is Nothing Then Exit Sub
        If myToolStripMenuItem.Tag Is Nothing Then Exit Sub
        If myToolStripMenuItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy) = False Then Exit Sub
        Dim myCPInnerFunction As Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction = Nothing
        ' The wait cursor is reset before the dialog opens and on the early tuple exit, so it is
        ' not left showing while the user interacts.
        Me.Cursor = Cursors.WaitCursor
        Dim myDH As Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy = Nothing
        Dim myIsTimeHeirarchy As Boolean = False
        Dim myCanShowDateRange As Boolean = False
        ' If reading IsTimeHierarchy throws, myIsTimeHeirarchy and myCanShowDateRange both stay
        ' False and the dialog is still built with those values.
        Try
            myDH = CType(myToolStripMenuItem.Tag, Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy)
            myIsTimeHeirarchy = myDH.Heirarchy.IsTimeHierarchy
            myCanShowDateRange = True
        Catch ex As Exception
        End Try

        Dim myMeasure As Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing
        myMeasure = Me.CheckForMeasureInFunctions(CPParentForm.QueryDesigner)

        ' When FunctionNameCheckTuple accepts the entry's text and DoWeHaveTuples called with True
        ' and 1 reports true, the command is abandoned without opening the dialog.
        If FunctionNameCheckTuple(myToolStripMenuItem.Text) AndAlso DoWeHaveTuples(Me.ListViewControl, True, 1) Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        Dim myDoWeHaveTuples As Boolean = False
        ' This second DoWeHaveTuples call, with False and 0, only records a flag that is passed
        ' into the selector form.
        myDoWeHaveTuples = DoWeHaveTuples(Me.ListViewControl, False, 0)
        ' The clipboard check runs before the form is constructed, and the form receives
        ' DesignerClipboard as an argument.
        OnMenuCheckClipboard_External(Me, Nothing)

        ' An empty item text falls back to "TopCount" as the function name, and the same fallback
        ' is written into txtName below. The hierarchy's unique name and the chosen measure seed
        ' the form.
        Dim myForm As FormOlapInnerFunctionSelector = New FormOlapInnerFunctionSelector(Me.mvarQueryDesigner.Cube, IIf(String.IsNullOrEmpty(myToolStripMenuItem.Text), "TopCount", myToolStripMenuItem.Text), "DESIGNER", myDH.Heirarchy.UniqueName, myMeasure, myIsTimeHeirarchy, myCanShowDateRange, myDoWeHaveTuples, DesignerClipboard)
        If Not Me.CPParentForm Is Nothing Then
            myForm.QTR = Me.CPParentForm.QueryTableResult
        End If
        myForm.ImageList16 = Me.ImageList16
        myForm.ImageList16Olap = Me.ImageList16Olap
        myForm.SetButtonIcons()
        myForm.txtName.Text = IIf(String.IsNullOrEmpty(myToolStripMenuItem.Text), "TopCount", myToolStripMenuItem.Text)
        Me.Cursor = Cursors.Default
        myForm.InitColors()

        ' Modal with CPParentForm as owner, so execution continues only after the user closes the
        ' selector.
        myForm.ShowDialog(Me.CPParentForm)

        myForm.SendToBack()
        Me.CPParentForm.BringToFront()

        ' Only a confirmed dialog yields a function; cancelling leaves myCPInnerFunction as
        ' Nothing and the method exits after disposal.
        If myForm.DialogOk = True Then
            myCPInnerFunction = myForm.CPInnerFunction
        End If

        ' The result is read before Close and Dispose, because the form is not used again after
        ' this point.
        myForm.Close()
        myForm.Dispose()
        myForm = Nothing

        If myCPInnerFunction Is Nothing Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        ' The function is stored on the hierarchy held in the clicked item's Tag. Listeners are
        ' notified only after that hierarchy has been updated.
        CType(myToolStripMenuItem.Tag, Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy).CPInnerFunctions.Add(myCPInnerFunction, True)
        RaiseEvent PropertyChanged(Me, PropertyEnum.PropertyDimensionFunctionsChanged, Nothing)

        Me.Cursor = Cursors.Default

    End Sub

#End Region

#Region " Toolbar buttons "

#End Region

End Class
End Namespace
