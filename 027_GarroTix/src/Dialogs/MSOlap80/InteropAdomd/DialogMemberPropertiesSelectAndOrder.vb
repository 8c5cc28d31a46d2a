' Lets the user pick member properties, put them in order and save them as a hierarchy's list.
' ShowMemberProperties stores the item before the base dialog fills the list. OnShown then checks
' the saved names and moves them to the top, and the Up and Down buttons reorder single rows. On
' OK the checked rows are read in display order and turned into unique names by GetUniqueName.
' Clear ends the dialog with the clear marker instead.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' DialogMemberProperties for choosing which member properties a hierarchy shows, and in which
''' order. The checked rows, top to bottom, become MPstring26 (property unique names joined by
''' "||", the form of the axis DIMENSION PROPERTIES) and MPstring (the same list kept as the
''' hierarchy's tooltip, or "||CLEAR||" to drop it). MPStringSelected carries the saved lists as
''' "hierarchy|€|name||name" entries joined by "||||"; the entry of ToolTips starts checked.
''' </summary>
Public Class DialogMemberPropertiesSelectAndOrder
    Inherits DialogMemberProperties

    ''' <summary>
    ''' Set only through ShowMemberProperties; while it is Nothing, GetUniqueName falls back to the
    ''' row text.
    ''' </summary>
    Private mvarItem As CPTableMemberProperty
    Private mvarMPstring As String = ""
    Private mvarMPstring26 As String = ""
    Private mvarIsToolTipDefined As Boolean
    Friend WithEvents ButtonMoveUp As New Button
    Friend WithEvents ButtonMoveDown As New Button
    Friend WithEvents ButtonClearToolTip As New Button
    Public CPVersion As String = ""
    Public IsItToolTipMod As Boolean
    Public ToolTips As String = ""
    Public MPStringSelected As String = ""

    Public Sub New()
        MyBase.New()
        ButtonMoveUp.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_UP
        ButtonMoveDown.Text = My.Resources.CubePlayerLocalization.MENU_MOVE_DOWN
        ButtonClearToolTip.Text = "Clear"
        ' Starts disabled; callers switch it on through IsClearToolTipEnabled.
        ButtonClearToolTip.Enabled = False
        ' The order buttons stand in a strip to the right of the list.
        Dim myPanel As New Panel
        myPanel.Dock = DockStyle.Right
        myPanel.Width = 90
        Dim myTop As Integer = 8
        ' Stacked at tops 8, 40 and 72.
        For Each myButton As Button In New Button() {ButtonMoveUp, ButtonMoveDown, ButtonClearToolTip}
            myButton.SetBounds(6, myTop, 78, 26)
            myPanel.Controls.Add(myButton)
            myTop += 32
        Next
        Controls.Add(myPanel)
        ' Docking runs in reverse z-order, so sending the panel to the back docks it first and it
        ' keeps its right strip before other docked controls fill the rest.
        myPanel.SendToBack()
    End Sub

    Public Property IsItShowAllEnabled() As Boolean
        Get
            Return ButtonShowAll.Enabled
        End Get
        Set(ByVal value As Boolean)
            ButtonShowAll.Enabled = value
        End Set
    End Property
    Public Property IsClearToolTipEnabled() As Boolean
        Get
            Return ButtonClearToolTip.Enabled
        End Get
        Set(ByVal value As Boolean)
            ButtonClearToolTip.Enabled = value
        End Set
    End Property
    Public ReadOnly Property MPstring() As String
        Get
            Return mvarMPstring
        End Get
    End Property
    Public ReadOnly Property MPstring26() As String
        Get
            Return mvarMPstring26
        End Get
    End Property
    Public ReadOnly Property IsToolTipDefined() As Boolean
        Get
            Return mvarIsToolTipDefined
        End Get
    End Property

    ''' <summary>
    ''' Shadows rather than Overrides, so a call through a base-typed reference skips this method
    ''' and leaves mvarItem unset.
    ''' </summary>
    Friend Shadows Sub ShowMemberProperties(ByRef MyItem As CPTableMemberProperty)
        mvarItem = MyItem
        MyBase.ShowMemberProperties(MyItem)
    End Sub

    ' The saved list of this hierarchy is checked and moved to the top in its order.
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If String.IsNullOrEmpty(MPStringSelected) Then Return
        For Each myEntry As String In Split(MPStringSelected, "||||")
            Dim myParts As String() = Split(myEntry, "|€|")
            ' Only entries whose hierarchy part equals ToolTips are used; if several match, they
            ' are applied in turn.
            If myParts.Length < 2 OrElse myParts(0) <> ToolTips Then Continue For
            Dim myNames As String() = Split(myParts(1), "||")
            ' Walking the names from last to first and inserting each at index 0 leaves them on
            ' top in saved order. For "a||b||c", c is inserted, then b before it, then a, giving
            ' a, b, c. Names not found in the list are skipped.
            For i As Integer = myNames.Length - 1 To 0 Step -1
                For Each myListItem As ListViewItem In ListViewControl.Items
                    If GetUniqueName(myListItem) = myNames(i) Then
                        myListItem.Checked = True
                        myListItem.Remove()
                        ListViewControl.Items.Insert(0, myListItem)
                        ' The list was just changed, so the enumeration over it must stop here.
                        Exit For
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Tries, in order: a QueryMemberProperty tag; the bare text when there is no level; a level
    ''' property with that name; otherwise the level's unique name plus the bracketed text, so level
    ''' "[P].[L]" and text "Color" give "[P].[L].[Color]".
    ''' </summary>
    Private Function GetUniqueName(ByVal MyListItem As ListViewItem) As String
        If TypeOf MyListItem.Tag Is QueryMemberProperty Then Return CType(MyListItem.Tag, QueryMemberProperty).UniqueName
        If mvarItem Is Nothing OrElse mvarItem.Level Is Nothing Then Return MyListItem.Text
        For Each myLevelProperty As Connectors.MSOlap80.AdomdInterop.Server.LevelProperty In mvarItem.Level.LevelProperties
            If myLevelProperty.Name = MyListItem.Text Then Return myLevelProperty.UniqueName
        Next
        Return mvarItem.Level.UniqueName & ".[" & MyListItem.Text & "]"
    End Function

    Private Sub MoveSelected(ByVal MyStep As Integer)
        ' Works only on a single selection. A move past either end is ignored.
        If ListViewControl.SelectedItems.Count <> 1 Then Return
        Dim myListItem As ListViewItem = ListViewControl.SelectedItems(0)
        Dim myIndex As Integer = myListItem.Index + MyStep
        If myIndex < 0 OrElse myIndex >= ListViewControl.Items.Count Then Return
        myListItem.Remove()
        ListViewControl.Items.Insert(myIndex, myListItem)
        ' Reselecting keeps the same row active, so repeated clicks keep moving it.
        myListItem.Selected = True
    End Sub
    Private Sub OnButtonMoveUp(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonMoveUp.Click
        MoveSelected(-1)
    End Sub
    Private Sub OnButtonMoveDown(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonMoveDown.Click
        MoveSelected(1)
    End Sub
    Private Sub OnButtonClearToolTip(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClearToolTip.Click
        ' Ends the dialog as accepted, with the clear marker and no property list.
        mvarMPstring = "||CLEAR||"
        mvarMPstring26 = ""
        mvarIsToolTipDefined = False
        mvarDialogOk = True
        Hide()
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        ' Read in display order, so the Up and Down moves decide the order of the joined names.
        Dim myNames As New List(Of String)
        For Each myListItem As ListViewItem In ListViewControl.Items
            If myListItem.Checked Then myNames.Add(GetUniqueName(myListItem))
        Next
        ' No checked rows gives an empty string. Three rows give "x||y||z".
        mvarMPstring26 = String.Join("||", myNames.ToArray)
        mvarMPstring = mvarMPstring26
        ' In tooltip mode the list is kept as the hierarchy's tooltip.
        mvarIsToolTipDefined = IsItToolTipMod AndAlso myNames.Count > 0
        MyBase.OnButtonOkClick(MySender, e)
    End Sub
End Class
End Namespace
