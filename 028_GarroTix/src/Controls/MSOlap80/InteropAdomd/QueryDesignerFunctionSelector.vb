' Shows the set functions applied to one axis of a query designer as a list, one row per
' Parser.ParserFunction kept in the row's Tag. InitialiseControlState must be called after
' construction: it builds the popup menu items and loads either the column or the row functions
' from the designer, depending on the data type given to the constructor. A mouse-down records the
' clicked row and enables menu items to match it, and a right-button mouse-up fills and shows the
' popup. Delete and move change the list directly, while add and edit only raise PropertyChanged;
' AddSetFunction and EditSetFunction are the Friend entry points that write rows. ParserFunctions
' reads the rows back in display order.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Controls.MSOlap80.InteropAdomd
Public Class QueryDesignerFunctionSelector
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

#Region "Events"

    ''' <summary>
    ''' Values passed as MyProperty in PropertyChanged; the alias names below share the same numeric
    ''' values, so a handler cannot tell an alias from its original.
    ''' </summary>
    Public Enum PropertyEnum
        ItemAdded = 0
        ItemDeleted = 1
        ItemMoved = 2
        ItemSelected = 3
        ' The names the designer's handler uses for the events raised above.
        Add = ItemAdded
        Delete = ItemDeleted
        First = ItemMoved
        Edit = ItemSelected
    End Enum
    ''' <summary>
    ''' MyData carries the clicked row's Tag only for ItemSelected; every other raise in this class
    ''' passes Nothing.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As QueryDesignerFunctionSelector, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    Public Event PropertyChanged As PropertyChangeHandler
#End Region

#Region "Local Vars"
    ''' <summary>
    ''' Placeholder that stands in for the set argument in every template built by
    ''' GetFunctionTemplate.
    ''' </summary>
    Private Const TEMPLATE_EXPRESSION As String = "<<Set Expression>>"

#End Region

#Region "Constants"
    ''' <summary>
    ''' Default captions used when InitialiseControlState creates the menu items; ResetLocalization
    ''' later overwrites them from resources.
    ''' </summary>
    Private Const POPUP_MENU_ADD As String = "&New set function..."
    Private Const POPUP_MENU_DELETE As String = "&Delete"
    Private Const POPUP_MENU_PROPERTIES As String = "&Properties"
    Private Const POPUP_MENU_MOVE_UP As String = "Move up"
    Private Const POPUP_MENU_MOVE_DOWN As String = "Move down"
#End Region

#Region "Local Vars"
    ''' <summary>
    ''' Designer shared with the owner; it supplies the initial functions and the cube they are
    ''' prepared against.
    ''' </summary>
    Private mvarQueryDesigner As Solutions.QueryDesigner
    ''' <summary>
    ''' Row under the pointer at the last mouse-down, or Nothing when that click missed a function
    ''' row; the edit path works on this row, not on SelectedItems.
    ''' </summary>
    Private mvarSelectedListItem As System.Windows.Forms.ListViewItem
    ''' <summary>
    ''' Chooses between column and row functions in InitialiseControlState; any other value loads
    ''' nothing.
    ''' </summary>
    Private mvarDataType As QueryDesignerDataSource.DataTypeEnum
    Friend WithEvents MenuAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuMoveDown As System.Windows.Forms.ToolStripMenuItem
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Only stores its arguments; the list stays empty until InitialiseControlState runs.
    ''' </summary>
    Public Sub New(ByRef MyQueryDesigner As Solutions.QueryDesigner, ByVal MyDataType As QueryDesignerDataSource.DataTypeEnum)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mvarQueryDesigner = MyQueryDesigner
        mvarDataType = MyDataType

    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property QueryDesigner() As Solutions.QueryDesigner
        Get
            Return (mvarQueryDesigner)
        End Get
    End Property

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return (mvarShowHeaders)
        End Get
        Set(ByVal Value As Boolean)
            ' Recalculates only on a real change, so setting the same value twice does no layout
            ' work.
            If mvarShowHeaders <> Value Then
                mvarShowHeaders = Value
                Recalculate(True)
            End If
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return (mvarShowMenu)
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property

    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return (mvarShowTooltip)
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property

    Public Overridable Property Caption() As String
        Get
            Return (SHTitle.Text)
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing both for an empty list and for a list where no Tag is exactly a
    ''' ParserFunction (the type test excludes subclasses). Example: three rows, one with a Nothing
    ''' Tag, give a two-item collection in display order.
    ''' </summary>
    Public ReadOnly Property ParserFunctions() As Parser.ParserFunctions
        Get
            If (ListViewControl.Items.Count = 0) Then Return (Nothing)
            Dim ReturnVal As Parser.ParserFunctions, IsOK As Boolean
            ReturnVal = New Parser.ParserFunctions
            For Each LI As ListViewItem In ListViewControl.Items
                If Not LI.Tag Is Nothing Then
                    IsOK = (LI.Tag.GetType Is GetType(Parser.ParserFunction))
                    If IsOK Then
                        Dim MyFunctionItem As Parser.ParserFunction
                        MyFunctionItem = LI.Tag
                        ReturnVal.Add(MyFunctionItem)
                    End If
                End If
            Next
            If ReturnVal.Count > 0 Then
                Return (ReturnVal)
            Else
                Return (Nothing)
            End If
        End Get
    End Property

#End Region

#Region "Form event handlers"

    ''' <summary>
    ''' Exceptions are swallowed, so if this runs before InitialiseControlState has created the menu
    ''' items, the first assignment throws and no caption changes.
    ''' </summary>
    Public Sub ResetLocalization()
        Try
            MenuAdd.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_SET_FUNCTION
            MenuDelete.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
            MenuMoveUp.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_UP
            MenuMoveDown.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_DOWN
            MenuProperties.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_EDIT_SET_FUNCTION

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Does not clear the list first, so a second call appends the same functions again; the menu
    ''' items are recreated, and WithEvents rebinds their Click handlers.
    ''' </summary>
    Public Sub InitialiseControlState()
        Dim MyParserFunctions As Parser.ParserFunctions = Nothing
        MenuAdd = New ToolStripMenuItem(POPUP_MENU_ADD)
        MenuDelete = New ToolStripMenuItem(POPUP_MENU_DELETE)
        MenuMoveUp = New ToolStripMenuItem(POPUP_MENU_MOVE_UP)
        MenuMoveDown = New ToolStripMenuItem(POPUP_MENU_MOVE_DOWN)
        MenuProperties = New ToolStripMenuItem("Edit Set Function...")
        ListViewControl.SmallImageList = ImageList16
        ' Icons are picked by fixed index from ImageList16; index 161 is also the icon given to
        ' every function row.
        MenuAdd.Image = ImageList16.Images(161)
        MenuDelete.Image = ImageList16.Images(28)
        MenuMoveUp.Image = ImageList16.Images(34)
        MenuMoveDown.Image = ImageList16.Images(35)
        MenuProperties.Image = ImageList16.Images(30)
        Dim MyDataType As QueryDesignerDataSource.DataTypeEnum, MyCube As Server.Cube
        If Not ImageList16.Images(73) Is Nothing Then SHTitle.Image = ImageList16.Images(73)
        If Not (mvarQueryDesigner Is Nothing) Then
            ' No Case Else: any other data type leaves MyParserFunctions as Nothing and the method
            ' exits below.
            Select Case mvarDataType
                Case QueryDesignerDataSource.DataTypeEnum.Columns
                    MyParserFunctions = mvarQueryDesigner.GetColumnFunctions()
                Case QueryDesignerDataSource.DataTypeEnum.Rows
                    MyParserFunctions = mvarQueryDesigner.GetRowFunctions()
            End Select
            If (MyParserFunctions Is Nothing) Then Exit Sub
            If (MyParserFunctions.Count <= 0) Then Exit Sub
            For Each MyParserFunction As Parser.ParserFunction In MyParserFunctions
                ' Each function is prepared against the designer's cube before becoming a row;
                ' AddSetFunction then skips any function without parameters.
                MyParserFunction.PrepareWithMembers(mvarQueryDesigner.Cube)
                AddSetFunction(MyParserFunction)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The argument is ignored; the stored ShowHeaders value is passed on, then the first column is
    ''' stretched to the full list width.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
        If Not ListViewControl Is Nothing AndAlso ListViewControl.Columns.Count > 0 Then ListViewControl.Columns(0).Width = ListViewControl.Width
    End Sub

#End Region

#Region "ListView"

    ''' <summary>
    ''' Works only with exactly one selected row: the row is removed and a clone is inserted one
    ''' place up or down. Example: with four rows and index 2 moving down, removal leaves three rows
    ''' and the clone goes in at index 3, the last place. The range is only protected by the
    ''' enabling done at mouse-down.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        If ListViewControl.SelectedItems.Count <> 1 Then Exit Sub
        Dim myObject As Object, myIndex As Integer
        myObject = ListViewControl.SelectedItems(0).Clone
        myIndex = ListViewControl.SelectedItems(0).Index
        ListViewControl.Items.Remove(ListViewControl.SelectedItems(0))
        If MoveUp Then
            ListViewControl.Items.Insert(myIndex - 1, myObject)
        Else
            ListViewControl.Items.Insert(myIndex + 1, myObject)
        End If
        ' No index or item is passed, so the new order is only visible through ParserFunctions.
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemMoved, Nothing)
    End Sub


#End Region

#Region "ListView Event Handlers"

    ''' <summary>
    ''' Each press starts from a cleared popup and disabled items; they are re-enabled only when the
    ''' press lands on a row whose Tag is a ParserFunction. MenuAdd is never disabled here.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        mvarSelectedListItem = Nothing
        PopupMenu.Items.Clear()
        MenuDelete.Enabled = False
        MenuMoveDown.Enabled = False
        MenuMoveUp.Enabled = False
        MenuProperties.Enabled = False

        ' While the parent's query is busy, the row is not recorded and delete, move and edit stay
        ' disabled.
        If IsCPParentBusy Then Exit Sub

        'Get the node at the current mouse pointer location.
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub
        mvarSelectedListItem = NodeHitTest(e.X, e.Y)
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag.GetType IsNot GetType(Parser.ParserFunction) Then Exit Sub

        ' Always True at this point, because an empty list already exited above.
        MenuDelete.Enabled = ListViewControl.Items.Count > 0
        ' Example with three rows: pressing index 0 enables only Move down, index 2 only Move up,
        ' index 1 both.
        MenuMoveUp.Enabled = (mvarSelectedListItem.Index > 0)
        MenuMoveDown.Enabled = (mvarSelectedListItem.Index < ListViewControl.Items.Count - 1)
        MenuProperties.Enabled = True

    End Sub

    ''' <summary>
    ''' The popup is rebuilt on each right-button release because mouse-down cleared it; MenuAdd is
    ''' always shown and enabled, so a function can be added from an empty list or a blank area.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            PopupMenu.Items.Add(MenuAdd)
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuProperties)
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuDelete)
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuMoveDown)
            PopupMenu.Items.Add(MenuMoveUp)
            PopupMenu.Show(ListViewControl.PointToScreen(New Point(e.X, e.Y)))
        End If

    End Sub

    ''' <summary>
    ''' Nothing is added here; the handler of ItemAdded creates the function and can pass it to
    ''' AddSetFunction.
    ''' </summary>
    Private Sub OnAddSetFunction(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAdd.Click
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, Nothing)
    End Sub

    ''' <summary>
    ''' Passes the recorded row's Tag as MyData, and EditSetFunction later writes back into that
    ''' same row.
    ''' </summary>
    Private Sub OnEditSetFunction(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuProperties.Click
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, mvarSelectedListItem.Tag)
    End Sub

    ''' <summary>
    ''' Removes the selected rows rather than the recorded one, and raises ItemDeleted even when
    ''' nothing was selected.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        Dim EnumLVI As ListViewItem
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub
        If ListViewControl.SelectedItems.Count > 0 Then
            For Each EnumLVI In ListViewControl.SelectedItems
                ListViewControl.Items.Remove(EnumLVI)
            Next
        End If
        ListViewControl.Refresh()
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemDeleted, Nothing)
    End Sub

    Private Sub OnMenuMoveUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMoveUp.Click
        MoveUpDown(True)
    End Sub

    Private Sub OnMenuMoveDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuMoveDown.Click
        MoveUpDown(False)
    End Sub

    ''' <summary>
    ''' Matches on FunctionItemName and removes only the first matching row; any exception, such as
    ''' a Nothing name, is swallowed and leaves the list unchanged.
    ''' </summary>
    Friend Sub DeleteFunction(ByRef MyParserFunction As Parser.ParserFunction)
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub
        Try
            For Each myNode As ListViewItem In ListViewControl.Items
                If Not myNode.Tag Is Nothing AndAlso myNode.Tag.GetType Is GetType(Parser.ParserFunction) Then
                    If CType(myNode.Tag, Parser.ParserFunction).FunctionItemName.Equals(MyParserFunction.FunctionItemName) Then
                        ' We found the correct item - DELETE
                        ListViewControl.Items.Remove(myNode)
                        ListViewControl.Refresh()
                        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemDeleted, Nothing)
                        ' Leaving at once matters because the loop is enumerating the collection
                        ' that was just changed.
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Raises ItemDeleted only if there were rows and MyFireEvents is True; pass False to empty the
    ''' list without notifying.
    ''' </summary>
    Friend Sub ClearAllItems(Optional ByVal MyFireEvents As Boolean = True)
        Try
            If ListViewControl.Items.Count > 0 Then
                ListViewControl.Items.Clear()
                ListViewControl.Refresh()
                If MyFireEvents Then RaiseEvent PropertyChanged(Me, PropertyEnum.ItemDeleted, Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Updates the row recorded at the last mouse-down, replacing its caption and Tag; if that
    ''' press missed a function row, nothing changes.
    ''' </summary>
    Friend Sub EditSetFunction(ByRef MyParserFunction As Parser.ParserFunction)
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag.GetType IsNot GetType(Parser.ParserFunction) Then
            Exit Sub
        End If
        mvarSelectedListItem.Text = MyParserFunction.FunctionItemName & "  (" & GetFunctionTemplate(MyParserFunction) & ")"
        mvarSelectedListItem.Tag = MyParserFunction
        mvarSelectedListItem.ImageIndex = 161
    End Sub

    ''' <summary>
    ''' Appends at the end and skips a Nothing function or one with no parameters. Example: item
    ''' name "Top5" with FunctionName "Head" and numeric value 5 shows as "Top5  (Head(&lt;&lt;Set
    ''' Expression&gt;&gt;,5))".
    ''' </summary>
    Friend Sub AddSetFunction(ByRef MyParserFunction As Parser.ParserFunction)
        If MyParserFunction Is Nothing OrElse MyParserFunction.FunctionParameters.Count <= 0 Then Exit Sub

        Dim MyNewListViewItem As System.Windows.Forms.ListViewItem
        MyNewListViewItem = New System.Windows.Forms.ListViewItem
        MyNewListViewItem.Text = MyParserFunction.FunctionItemName & "  (" & GetFunctionTemplate(MyParserFunction) & ")"
        MyNewListViewItem.Tag = MyParserFunction
        MyNewListViewItem.ImageIndex = 161
        ListViewControl.Items.Add(MyNewListViewItem)
    End Sub

    ' Function to return the template of the set function
    Private Function GetFunctionTemplate(ByRef MyParserFunction As Parser.ParserFunction) As String
        ' Builds the display template from the first parameter only, except for Order; any
        ' unlisted function name gives just "Name(<<Set Expression>>)".
        Dim ReturnVal As String = ""
        ReturnVal &= MyParserFunction.FunctionName
        ReturnVal &= "("
        ReturnVal &= TEMPLATE_EXPRESSION
        Select Case MyParserFunction.FunctionName
            ' The count or value is taken from the expression when it is non-empty, otherwise from
            ' the numeric value, then the tuple follows. Example: TopCount with 10 and tuple
            ' "[Measures].[Sales]" gives "TopCount(<<Set Expression>>,10, [Measures].[Sales])".
            Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                If Not MyParserFunction.FunctionParameters Is Nothing Then
                    If MyParserFunction.FunctionParameters.Count > 0 Then
                        ReturnVal &= ","
                        If (MyParserFunction.FunctionParameters(0).ParameterValueExpression = "") Then
                            ' The numeric value is turned into text by & using the current
                            ' culture's formatting.
                            ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                        Else
                            ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                        End If
                        ReturnVal &= ", "
                        ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                    End If
                End If

            Case "NonEmpty"
                If Not MyParserFunction.FunctionParameters Is Nothing Then
                    If MyParserFunction.FunctionParameters.Count > 0 Then
                        ReturnVal &= ", "
                        ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression_NonEmpty
                    End If
                End If

            Case "Head", "Tail"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    ReturnVal &= ","
                    If (MyParserFunction.FunctionParameters(0).ParameterValueExpression = "") Then
                        ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If

            ' ", POST" is added only when the parameter expression is set and the value expression
            ' is exactly "DESC"; otherwise the template keeps the set argument alone.
            Case "Hierarchize"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If Not MyParserFunction.FunctionParameters(0).ParameterExpression Is Nothing Then
                        If Not MyParserFunction.FunctionParameters(0).ParameterValueExpression Is Nothing Then
                            If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                ReturnVal &= ", POST"
                            End If
                        End If
                    End If
                End If

            ' Adds nothing unless ParameterExpression is non-empty. With one parameter the value
            ' expression is followed by ", BDESC", e.g. "Order(<<Set Expression>>,
            ' [Measures].[Sales], BDESC)"; with two, parameter 0's expression and parameter 1's
            ' value are appended; with more, nothing further is added.
            Case "Order"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If (MyParserFunction.FunctionParameters(0).ParameterExpression <> "") Then
                        ReturnVal &= ", "
                        ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                        Select Case MyParserFunction.FunctionParameters.Count - 1
                            Case 0
                                ReturnVal &= ", BDESC"
                            Case 1
                                ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterExpression
                                ReturnVal &= ", " & MyParserFunction.FunctionParameters(1).ParameterValueExpression
                        End Select
                    End If
                End If

            Case "Filter"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    ReturnVal &= ", "
                    ' This branch replaces the whole result and returns early, so the text starts
                    ' with a line break and carries neither the function name nor the closing
                    ' parenthesis.
                    If MyParserFunction.FunctionParameters(0).ParameterOperator = Parser.ParserParameterOperator._IN Then
                        ' This one is special as it contains a list of elements
                        Dim MyParts As String()
                        Dim MyList As String, ParameterExpression As String
                        MyList = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        ParameterExpression = ""
                        ' Keeps the text after the first "CAPTIONS" marker (up to any second one);
                        ' without the marker the expression stays empty.
                        MyParts = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        If MyParts.Length > 1 Then ParameterExpression = MyParts(1)

                        ' Above this threshold the members expression is shown in parentheses;
                        ' otherwise the "|"-separated captions are joined with OR and negated,
                        ' e.g. "[A]|[B]" becomes "NOT ([A] OR [B])".
                        If MyParserFunction.FunctionParameters(0).ParameterValueNumeric > 77777770.0 Then
                            ParameterExpression = "(" & MyParserFunction.FunctionParameters(0).ParameterMembersExpression & ")"
                        Else
                            ParameterExpression = "NOT (" & Replace(ParameterExpression, "|", " OR ") & ")"
                        End If
                        ReturnVal = vbCrLf & ParameterExpression

                        Return (ReturnVal)
                    End If
                    ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                    ' An operator not listed adds nothing, so the tuple and the value follow each
                    ' other with no separator.
                    Select Case MyParserFunction.FunctionParameters(0).ParameterOperator
                        Case Parser.ParserParameterOperator.NOTEQUAL
                            ReturnVal &= " <> "
                        Case Parser.ParserParameterOperator.EQUAL
                            ReturnVal &= " = "
                        Case Parser.ParserParameterOperator.LESSTHAN
                            ReturnVal &= " < "
                        Case Parser.ParserParameterOperator.LESSTHANOREQUAL
                            ReturnVal &= " <= "
                        Case Parser.ParserParameterOperator.MORETHAN
                            ReturnVal &= " > "
                        Case Parser.ParserParameterOperator.MORETHANOREQUAL
                            ReturnVal &= " >= "
                        Case Parser.ParserParameterOperator.None
                            ReturnVal &= " none "
                        Case Else
                    End Select
                    ' Same preference as above: the expression wins when it is non-empty,
                    ' otherwise the numeric value is used.
                    If (MyParserFunction.FunctionParameters(0).ParameterValueExpression = "") Then
                        ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        ReturnVal &= MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            Case Else
        End Select
        ReturnVal &= ")"
        Return (ReturnVal)
    End Function

#End Region

#Region "Cube Player"

    ''' <summary>
    ''' Parent form; within this class it is only read to find out whether a query is running.
    ''' </summary>
    Private mvarCPParentForm As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource

    Public Property CPParentForm() As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
        Get
            Return (mvarCPParentForm)
        End Get
        Set(ByVal Value As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource)
            mvarCPParentForm = Value
        End Set
    End Property

    ''' <summary>
    ''' False when there is no parent, no results source, or any exception, for example when the
    ''' source is not a CubePlayerTableSource and CType throws; Exit Try falls through to that
    ''' Return False.
    ''' </summary>
    Public ReadOnly Property IsCPParentBusy() As Boolean
        Get
            Try
                If CPParentForm Is Nothing Then Exit Try
                If CPParentForm.CubePlayerResultsTableSource Is Nothing Then Exit Try
                If CType(CPParentForm.CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy Then Return True
            Catch ex As Exception
            End Try
            Return (False)
        End Get
    End Property

#End Region

End Class
End Namespace
