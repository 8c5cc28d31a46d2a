' Shows OLAP elements in a list view and turns set-function menu choices into notifications for a
' listener. Tree nodes whose Tag is a Member are added by DropItemOnListView. Each one goes
' through AddListItem, which adds a display-type subitem and stores the OLAP element in the item's
' Tag. Menu clicks and the external entry points are routed by DataType, Dimension or Measure, to
' different PropertyEnum codes, so the listener decides what to change. Sum and average operations
' are kept in the query designer's TableOperationsList, at most one entry per operation prefix.
' After each change that list is repacked into TableOperationsListPacked.
#Region " Imports "

Imports System.Collections.Generic

Imports GarroTix.Orion.Core.Linq
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.MiniGraph
Imports GarroTix.Orion.Linq
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Imports Microsoft.VisualBasic


#End Region 'Imports 

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.[MSOlap80].AdomdControlBase.BaseToolBarListView

#Region " Fields "

    ''' <summary>
    ''' Every notification in this partial class goes through this event, as a PropertyEnum code
    ''' plus an optional payload. Because it shadows the base event, handlers attached through the
    ''' base type's event are a separate list and do not get these.
    ''' </summary>
    Public Shadows Event PropertyChanged As PropertyChangeHandler
#End Region 'Fields

#Region " Properties "

#End Region 'Properties


#Region " Event Handlers "

#Region " Add Elements To TreeView "

    ''' <summary>
    ''' Only an item with exactly one subitem, its own text, gets the extra subitem, so passing the
    ''' same item again adds no second one. An element that is not an IBaseObject still gets the
    ''' subitem, but with no Tag. Whatever fails, the item is returned, even if it may already be in
    ''' the list.
    ''' </summary>
    Friend Shadows Function AddListItem(ByVal item As System.Windows.Forms.ListViewItem, ByVal olapElement As Object) As System.Windows.Forms.ListViewItem
        Try
            If item.SubItems.Count = 1 Then
                ' Without this, the list view would draw subitems in the item's style and ignore
                ' the white ForeColor set below.
                item.UseItemStyleForSubItems = False

                Dim newSubItem As New System.Windows.Forms.ListViewItem.ListViewSubItem()
                newSubItem.ForeColor = Color.White

                If TypeOf olapElement Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject Then
                    Dim meas As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseObject = olapElement
                    ' For a Measure with no DisplayType, the subitem tag falls back to the
                    ' FixedRange name as a string. Every other IBaseObject keeps its DisplayType,
                    ' even when that is Nothing.
                    If TypeOf olapElement Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure Then
                        If meas.DisplayType Is Nothing Then
                            newSubItem.Tag = MiniGraphType.FixedRange.ToString
                        Else
                            newSubItem.Tag = meas.DisplayType
                        End If
                    Else
                        newSubItem.Tag = meas.DisplayType
                    End If
                End If

                item.SubItems.Add(newSubItem)
            End If

            ' The OLAP element is put in Tag only after the item is in the list, so code reacting
            ' to the add itself sees the item's earlier Tag.
            Me.ListViewControl.Items.Add(item)
            item.Tag = olapElement

            ' DropItemOnListView turns MarkSelectedIndex off around each call, so bulk adds do not
            ' move the selection item by item.
            If MarkSelectedIndex Then Me.ListViewSelectItem()

            Return item

        Catch ex As Exception
            MessageBox.Show("Add Member to List - QueryDesignerDataSource 2387" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ""), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return item
    End Function

    Friend Sub SetItemNotification(ByVal item As System.Windows.Forms.ListViewItem)
    End Sub

#End Region 'Add Elements To TreeView

#Region " Clear "

    ''' <summary>
    ''' ItemsCleared is raised only when there were items to remove and MyFireEvents is True. The
    ''' Generate check is cleared and CPHeirarchies emptied whether or not the list had items. Any
    ''' exception is swallowed, so a failure leaves the rest of these steps undone.
    ''' </summary>
    Friend Sub ClearAllItems(Optional ByVal MyFireEvents As Boolean = True)
        Try
            If Me.ListViewControl.Items.Count > 0 Then
                Me.ListViewControl.Items.Clear()
                Me.ListViewControl.Refresh()

                If MenuUseGenerate IsNot Nothing Then MenuUseGenerate.Checked = False

                If MyFireEvents Then RaiseEvent PropertyChanged(Me, PropertyEnum.ItemsCleared, Nothing)
            Else
                If MenuUseGenerate IsNot Nothing Then MenuUseGenerate.Checked = False
            End If
            CPHeirarchies.Clear()
        Catch ex As Exception
        End Try
    End Sub

#End Region 'Clear

#Region " Set Functions "


    ''' <summary>
    ''' Gives back the axis set with a leading "NON EMPTY" and any trailing DIMENSION PROPERTIES
    ''' clause removed. Only when such a clause was found does the remaining set go through
    ''' OptimizeMdxCommand. Example: "NON EMPTY {[A].Members} DIMENSION PROPERTIES X" becomes
    ''' "{[A].Members} DIMENSION PROPERTIES X"; the clause is found at 15, so Left(…, 14) passes
    ''' "{[A].Members} " to OptimizeMdxCommand.
    ''' </summary>
    Private Function NoDimensionPropertiesString(ByVal MyAxisClause As String) As String

        Dim MyPropertiesClause As String = ""

        Dim TmpStrStart As Integer

        NoDimensionPropertiesString = ""

        MyPropertiesClause = ""

        ' InStr is 1-based and CompareMethod.Text ignores case, so a result of 0 means the clause
        ' is absent.
        TmpStrStart = InStr(1, MyAxisClause, "DIMENSION PROPERTIES", CompareMethod.Text)

        If TmpStrStart > 0 Then
            MyPropertiesClause = Mid$(MyAxisClause, TmpStrStart)
        Else
            MyPropertiesClause = ""
        End If

        If MyPropertiesClause = "" Then

            ' "NON EMPTY" is tested on the trimmed text but cut from the untrimmed text at its
            ' ninth character. "non empty {x}" gives "{x}"; with no clause found, the result is
            ' not optimized.
            If UCase(Microsoft.VisualBasic.Strings.Left(Trim(MyAxisClause), Len("NON EMPTY"))) = "NON EMPTY" Then
                NoDimensionPropertiesString = Trim(Mid$(MyAxisClause, Len("NON EMPTY") + 1))
            Else
                NoDimensionPropertiesString = MyAxisClause
            End If

        Else

            If UCase(Microsoft.VisualBasic.Strings.Left(Trim(MyAxisClause), Len("NON EMPTY"))) = "NON EMPTY" Then
                NoDimensionPropertiesString = Trim(Mid$(MyAxisClause, Len("NON EMPTY") + 1))

                ' The clause has to be found again because removing "NON EMPTY" shifted every
                ' offset in the string.
                TmpStrStart = InStr(1, NoDimensionPropertiesString, "DIMENSION PROPERTIES", CompareMethod.Text)
                MyPropertiesClause = Mid$(NoDimensionPropertiesString, TmpStrStart)
                NoDimensionPropertiesString = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(Microsoft.VisualBasic.Strings.Left(NoDimensionPropertiesString, TmpStrStart - 1))
            Else
                ' Without "NON EMPTY", the clause position is searched for in the untouched text
                ' and everything before it is optimized.
                NoDimensionPropertiesString = MyAxisClause

                TmpStrStart = InStr(1, NoDimensionPropertiesString, "DIMENSION PROPERTIES", CompareMethod.Text)
                MyPropertiesClause = Mid$(NoDimensionPropertiesString, TmpStrStart)
                NoDimensionPropertiesString = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(Microsoft.VisualBasic.Strings.Left(NoDimensionPropertiesString, TmpStrStart - 1))

            End If
        End If


    End Function

    ''' <summary>
    ''' Appends the Functions drop-down entries without clearing it first, so calling it again adds
    ''' a second set. Each item's Tag holds a fixed keyword and its Text a localized caption, and
    ''' all items share the OnMenuCreateSetFunction click handler. Any exception stops the build and
    ''' leaves the menu with whatever was already added.
    ''' </summary>
    Private Sub PrepareSetFunction(Optional ByVal TkoMeZove As String = "")

        Try
            Dim MyMenuItem As System.Windows.Forms.ToolStripMenuItem

            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT)
            MyMenuItem.Tag = "TopCount"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT)
            MyMenuItem.Tag = "TopPercent"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM)
            MyMenuItem.Tag = "TopSum"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)

            Me.ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator())

            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0007_FUNCTION_REMOVE)
            MyMenuItem.Tag = "Remove"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER)
            MyMenuItem.Tag = "Filter"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)

            Me.ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator())

            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER)
            MyMenuItem.Tag = "Order"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0007_FUNCTION_Hierarchize)
            MyMenuItem.Tag = "Hierarchize"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)

            Me.ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator())

            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD)
            MyMenuItem.Tag = "Head"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL)
            MyMenuItem.Tag = "Tail"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)


            Me.ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator())

            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT)
            MyMenuItem.Tag = "BottomCount"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT)
            MyMenuItem.Tag = "BottomPercent"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM)
            MyMenuItem.Tag = "BottomSum"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)

            ' The case-sensitive "Row" alone gets the extra Contribution entry. Any other value,
            ' including the default empty string, gets just the separator, so Generate always
            ' starts a new group.
            If TkoMeZove = "Row" Then
                Me.ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator())

                MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION)
                MyMenuItem.Tag = "Contribution"
                AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
                Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            Else
                Me.ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator())
            End If

            MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0011_FUNCTION_GENERATE)
            MyMenuItem.Tag = "Generate"
            AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
            Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)

            ' The NonEmpty entry is offered only when the cube's server type is not SSAS. A null
            ' Cube throws here and is swallowed, and the menu then ends after Generate.
            If Cube.ServerType <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.SSAS Then

                Me.ToolButtonFunctions.DropDownItems.Add(New ToolStripSeparator())

                MyMenuItem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0025_NONEMPTY)
                MyMenuItem.Tag = "NonEmpty"
                AddHandler MyMenuItem.Click, AddressOf OnMenuCreateSetFunction
                Me.ToolButtonFunctions.DropDownItems.Add(MyMenuItem)
            End If


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only an exact ToolStripMenuItem is accepted, not a subclass, and an item with empty text is
    ''' ignored. The clipboard check runs before any notification. The payload is "Tag - Text", for
    ''' example "TopCount - " followed by the localized caption. A DataType other than Dimension or
    ''' Measure raises nothing.
    ''' </summary>
    Private Sub OnMenuCreateSetFunction(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then Return
        If Not (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then Return
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If mnuItem.Text = "" Then Return

        Me.OnMenuCheckClipboard_External(Me, Nothing)
#Region " LV Conteol "
        Select Case Me.DataType
            Case DataTypeEnum.Dimension

                ' Contribution is recognized by its localized caption, not its Tag, and for
                ' dimensions it only shows a message.
                If mnuItem.Text = My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0031_CONTRIBUTION_NOT_IMPLEMENTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Else
                    RaiseEvent PropertyChanged(Me, PropertyEnum.SpecialFunctionAppliedToObject, mnuItem.Tag.ToString & " - " & mnuItem.Text)
                End If

            Case DataTypeEnum.Measure

                RaiseEvent PropertyChanged(Me, PropertyEnum.SpecialFunctionAppliedToObject_MEASURE, mnuItem.Tag.ToString & " - " & mnuItem.Text)
        End Select
#End Region 'LV Control

    End Sub
    ''' <summary>
    ''' Refuses the add and returns False when any existing entry starts with the operation prefix.
    ''' Example: with "Sum(a)" in the list, adding under "Sum" is rejected, so each prefix has at
    ''' most one entry.
    ''' </summary>
    Private Function TableOperationsList_Add(ByVal operation As String, ByVal addElement As String, ByRef qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner) As Boolean
        For Each element As String In qtr.TableOperationsList
            If element.StartsWith(operation) Then
                Return False
            End If
        Next
        qtr.TableOperationsList.Add(addElement)
        Return True
    End Function
    ''' <summary>
    ''' Removes every entry that starts with the prefix and always returns True. The list is cleared
    ''' and refilled rather than replaced, so the query designer keeps the same list object and the
    ''' remaining entries keep their order.
    ''' </summary>
    Private Function TableOperationsList_Remove(ByVal operation As String, ByRef qtr As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner) As Boolean
        Dim MyNewList As New List(Of String)
        For Each element As String In qtr.TableOperationsList
            If Not element.StartsWith(operation) Then
                MyNewList.Add(element)
            End If
        Next

        qtr.TableOperationsList.Clear()
        For Each element As String In MyNewList
            qtr.TableOperationsList.Add(element)
        Next

        Return True
    End Function

    ''' <summary>
    ''' A "€€" marker anywhere in the expression means remove: it is stripped from both arguments
    ''' and the entry for functiontype is dropped. Without the marker, the expression is added under
    ''' its prefix. Sum and Avg set their flags, and a removal leaves those flags as they are.
    ''' </summary>
    Public Sub OnMenuAddSumOrAverage_External(ByVal sender As Object, ByVal e As System.EventArgs, ByVal functiontype As String, ByVal functionexpression As String)
        If functiontype = "" Then Return

        Try
            Dim OmoguciDodavanje As Boolean = False
            If functionexpression.Contains("€€") Then
                OmoguciDodavanje = True
                functionexpression = functionexpression.Replace("€€", "")
                functiontype = functiontype.Replace("€€", "")
            End If
            If functionexpression.StartsWith("Sum") AndAlso OmoguciDodavanje = False Then
                mvarQueryDesigner.DoWeHaveSum = True
            ElseIf functionexpression.StartsWith("Avg") AndAlso OmoguciDodavanje = False Then
                mvarQueryDesigner.DoWeHaveAverage = True
            End If

            If OmoguciDodavanje Then
                TableOperationsList_Remove(functiontype, mvarQueryDesigner)
            Else
                TableOperationsList_Add(functiontype, functionexpression, mvarQueryDesigner)
            End If

            ' The non-empty entries are joined with the 10-character separator "||\\€€\\||" and
            ' the trailing one is cut off. Example: "Sum(a)" and "Avg(b)" give
            ' "Sum(a)||\\€€\\||Avg(b)". An empty list leaves "", because the length test fails.
            Dim CmdX As String = ""
            For Each Cmd8 As String In mvarQueryDesigner.TableOperationsList
                If Not String.IsNullOrEmpty(Cmd8) Then
                    CmdX &= Cmd8 & "||\\€€\\||"
                End If
            Next
            If CmdX.Length > 10 Then
                CmdX = CmdX.Substring(0, CmdX.Length - 10)
            End If
            mvarQueryDesigner.TableOperationsListPacked = CmdX
        Catch ex As Exception
        End Try

        ' SetChanged is raised even after a swallowed exception, with the expression after any
        ' marker was removed.
        RaiseEvent PropertyChanged(Me, PropertyEnum.SetChanged, functionexpression)
    End Sub
    ''' <summary>
    ''' For dimensions this always returns without an event, and a Contribution request only shows
    ''' the not-implemented message. Only measures raise PlainFunction, carrying the whole
    ''' expression. functiontype is compared with the localized caption, not a keyword.
    ''' </summary>
    Public Sub OnMenuCreateSetFunction_External(ByVal sender As Object, ByVal e As System.EventArgs, ByVal functiontype As String, ByVal functionexpression As String)
        If functiontype = "" Then Return

#Region " LV Control "
        Select Case Me.DataType
            Case DataTypeEnum.Dimension

                If functiontype = My.Resources.CubePlayerLocalization.Z0011_FUNCTION_CONTRIBUTION Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z0031_CONTRIBUTION_NOT_IMPLEMENTED, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                Else
                    Return
                End If

            Case DataTypeEnum.Measure
                RaiseEvent PropertyChanged(Me, PropertyEnum.SpecialFunctionAppliedToObject_PlainFunction, functionexpression)
        End Select
#End Region 'LV Control
    End Sub

    ''' <summary>
    ''' Acts only when the clicked item's Tag is exactly a ParserFunction, and that object itself is
    ''' the event payload. Removing Generate also unchecks the Generate menu, so it stays in step
    ''' with the list.
    ''' </summary>
    Private Sub OnMenuRemoveSetFunction(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then Return
        If Not (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then Return
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If mnuItem.Tag Is Nothing Then Return
        If Not (mnuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction)) Then Return

        Select Case Me.DataType
            Case DataTypeEnum.Dimension
                If DirectCast(mnuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction).FunctionName = "Generate" Then
                    MenuUseGenerate.Checked = False
                End If
                RaiseEvent PropertyChanged(Me, PropertyEnum.SpecialFunctionRemovedFromObject, mnuItem.Tag)
            Case DataTypeEnum.Measure

                If DirectCast(mnuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction).FunctionName = "Generate" Then
                    MenuUseGenerate.Checked = False
                End If
                RaiseEvent PropertyChanged(Me, PropertyEnum.SpecialFunctionRemovedFromObject_MEASURE, mnuItem.Tag)
        End Select

    End Sub

    ''' <summary>
    ''' Uses the same sender and Tag checks as removal. It only forwards the ParserFunction to the
    ''' listener under the edit code for the current DataType.
    ''' </summary>
    Private Sub OnMenuEditSetFunction(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then Return
        If Not (sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then Return
        Dim mnuItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If mnuItem.Tag Is Nothing Then Return
        If Not (mnuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction)) Then Return

        Select Case Me.DataType
            Case DataTypeEnum.Dimension
                RaiseEvent PropertyChanged(Me, PropertyEnum.SpecialFunctionEdit, mnuItem.Tag)

            Case DataTypeEnum.Measure
                RaiseEvent PropertyChanged(Me, PropertyEnum.SpecialFunctionEdit_MEASURE, mnuItem.Tag)

        End Select
    End Sub

    ''' <summary>
    ''' Entries that are not exactly TreeNode, and nodes whose Tag is not exactly a Member, are
    ''' skipped. Added items arrive checked, with MarkSelectedIndex off, so selection is handled
    ''' once at the end. A list that already has items is handled in two passes, members first and
    ''' items after. An empty list gets items straight from the loop.
    ''' </summary>
    Public Overloads Sub DropItemOnListView(ByVal MyArrayList As ArrayList, Optional ByVal MyFireEvent As Boolean = True)
        If MyArrayList Is Nothing Then Return
        If MyArrayList.Count <= 0 Then Return

        ' One enumerator serves the whole method; only one branch runs, so it is read a single
        ' time.
        Dim TmpEnum As IEnumerator = MyArrayList.GetEnumerator

        Dim ListViewItem As System.Windows.Forms.ListViewItem
        Dim xMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        Dim xNode As TreeNode
        Dim CurrentMembers As List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

        ' Drawing is suspended until EndUpdate at the end, so a large drop repaints once.
        Me.ListViewControl.BeginUpdate()

        If Me.ListViewControl.Items.Count > 0 Then
            Me.BlocCheckedChange = True

            CurrentMembers = New List(Of GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)

            'Check to see if items are of Type TreeNode
            While TmpEnum.MoveNext()
                Dim checked As Boolean = False
                If TmpEnum.Current.GetType Is GetType(TreeNode) Then
                    xNode = TmpEnum.Current
                    If xNode.Tag IsNot Nothing AndAlso xNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                        xMember = xNode.Tag

                        CurrentMembers.Add(xMember)
                    End If
                End If
            End While

            If CurrentMembers.Count > 0 Then
                For Each xMember In CurrentMembers
                    ListViewItem = New System.Windows.Forms.ListViewItem()

                    ' When the list already has items, non-time members always get icon 33, while
                    ' the empty-list branch below copies the tree node's own icon.
                    If xMember.Dimension.IsTimeDimension Then
                        ListViewItem.ImageIndex = 53
                    Else
                        ListViewItem.ImageIndex = 33
                    End If
                    ListViewItem.Text = xMember.MemberCaption
                    ListViewItem.Checked = True

                    Me.BlocCheckedChange = True
                    Me.MarkSelectedIndex = False

                    ListViewItem.Checked = True

                    AddListItem(ListViewItem, xMember)

                    Me.MarkSelectedIndex = True
                Next
            End If
        Else
            While TmpEnum.MoveNext()
                If TmpEnum.Current.GetType Is GetType(TreeNode) Then
                    xNode = TmpEnum.Current
                    If xNode.Tag IsNot Nothing AndAlso xNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                        xMember = xNode.Tag
                        ListViewItem = New System.Windows.Forms.ListViewItem()

                        If xMember.Dimension.IsTimeDimension Then
                            ListViewItem.ImageIndex = 53
                        Else
                            ListViewItem.ImageIndex = xNode.ImageIndex
                        End If
                        ListViewItem.Text = xMember.MemberCaption
                        ListViewItem.Checked = True

                        Me.BlocCheckedChange = True
                        Me.MarkSelectedIndex = False
                        AddListItem(ListViewItem, xMember)
                        Me.MarkSelectedIndex = True
                    End If
                End If
            End While
        End If

        ' Check-change handling is blocked for the whole batch and released only here, after the
        ' last item is added.
        Me.BlocCheckedChange = False


        ' With MyFireEvent False, neither SetChanged nor the final selection happens, so the
        ' caller must notify the listener itself.
        If MyFireEvent Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.SetChanged, Nothing)
            Me.ListViewSelectItem()
        End If

        ' Scrolling to the first selected item happens whether or not events were fired, before
        ' drawing resumes.
        If Me.ListViewControl.SelectedItems.Count > 0 AndAlso Me.ListViewControl.SelectedItems(0) IsNot Nothing Then
            Me.ListViewControl.EnsureVisible(Me.ListViewControl.SelectedItems(0).Index)
        End If

        Me.ListViewControl.EndUpdate()
    End Sub

#End Region 'Set Functions


#End Region 'Event Handlers

End Class

End Namespace
