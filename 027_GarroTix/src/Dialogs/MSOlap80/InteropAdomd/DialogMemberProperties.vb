' Shows a cube member's properties in a checkable list and turns the checked ones into measures.
' The file also holds a tree-node comparer that orders measure-group nodes. ShowProperty lists the
' properties already attached to a query item. ShowMemberProperties, or the Show All button,
' fetches the member again from its level and lists its custom properties. Both store the item in
' mvarCPTableMemberProperty, which the Show All path needs. On OK, each checked item's Tag is
' converted to a measure and added to SelectedMembers, and the outcome is recorded before the form
' hides, so the caller reads the results afterwards.
Imports GarroTix.Controls.MSOlap80
Imports C1.Win.C1Ribbon
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Orders TreeNodes for a sort. When both Tags are CPMeasureGroup, measure groups come before
''' dimension groups. Within the same kind, or when either Tag is another type, nodes with children
''' come before leaves, and ties are broken by Text.
''' </summary>
Public Class TreeViewNodeSorter
    Implements IComparer

    Private mvarSort As Boolean = False

    Public Property Sort() As Boolean
        Get
            Return mvarSort
        End Get
        Set(ByVal value As Boolean)
            mvarSort = value
        End Set
    End Property

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim rValue As Integer
        Dim tmpNode1 As TreeNode
        Dim tmpNode2 As TreeNode
        tmpNode1 = CType(x, TreeNode)
        tmpNode2 = CType(y, TreeNode)
        ' If either Tag is Nothing, rValue keeps its default of 0 and the two nodes count as
        ' equal.
        If Not (tmpNode1.Tag Is Nothing Or tmpNode2.Tag Is Nothing) Then
            If tmpNode1.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) _
            AndAlso tmpNode2.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) Then
                Dim t1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = tmpNode1.Tag
                Dim t2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = tmpNode2.Tag
                If (t1.MeasureGroupType = Server.MeasureGroupEnum.Dimension _
                        AndAlso t2.MeasureGroupType = Server.MeasureGroupEnum.Dimension) _
                        Or (t1.MeasureGroupType = Server.MeasureGroupEnum.Measure _
                        AndAlso t2.MeasureGroupType = Server.MeasureGroupEnum.Measure) Then
                    ' Example: node A has two children and B has none, so the result is -1 and A
                    ' sorts first. If both have children, or both have none, the result falls back
                    ' to the Text comparison.
                    If tmpNode1.Nodes.Count > 0 Then
                        If tmpNode2.Nodes.Count > 0 Then
                            ' Both arguments are typed TreeNode here, so this resolves to the
                            ' TreeNode overload below, a plain text comparison, and does not call
                            ' this method again.
                            rValue = Compare(tmpNode1, tmpNode2)
                        Else
                            rValue = -1
                        End If
                    Else
                        If tmpNode2.Nodes.Count > 0 Then
                            rValue = 1
                        Else
                            rValue = Compare(tmpNode1, tmpNode2)
                        End If
                    End If
                Else
                    ' A Measure group against a Dimension group gives -1, so measures sort first;
                    ' the reverse pairing gives 1.
                    If t1.MeasureGroupType = Server.MeasureGroupEnum.Measure _
                    AndAlso t2.MeasureGroupType = Server.MeasureGroupEnum.Dimension Then
                        rValue = -1
                    ElseIf t1.MeasureGroupType = Server.MeasureGroupEnum.Dimension _
                        AndAlso t2.MeasureGroupType = Server.MeasureGroupEnum.Measure Then
                        rValue = 1
                    Else
                        ' Any other mixed pairing of group types also returns -1.
                        rValue = -1
                    End If
                End If
            Else
                If tmpNode1.Nodes.Count > 0 Then
                    If tmpNode2.Nodes.Count > 0 Then
                        rValue = Compare(tmpNode1, tmpNode2)
                    Else
                        rValue = -1
                    End If
                Else
                    If tmpNode2.Nodes.Count > 0 Then
                        rValue = 1
                    Else
                        rValue = Compare(tmpNode1, tmpNode2)
                    End If
                End If
            End If
        End If
        Return rValue
    End Function

    ''' <summary>
    ''' Uses String.CompareTo, a culture-sensitive comparison. For example, "Age" against "Sales"
    ''' gives a negative value, so "Age" sorts first.
    ''' </summary>
    Public Function Compare(ByVal x As TreeNode, ByVal y As TreeNode) As Integer
        Return x.Text.CompareTo(y.Text)
    End Function


End Class

Partial Public Class DialogMemberProperties
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.KeyPreview = True
        ' If a localized resource lookup throws, the exception is swallowed and the designer's
        ' captions stay in place.
        Try
            Me.Text = "Member Properties"
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception

        End Try

        InitColors()


    End Sub

    ''' <summary>
    ''' Picks the ribbon VisualStyle by matching the exact runtime type of the application-wide
    ''' ToolStripManager.Renderer. A renderer subclassed from one of these types does not match and
    ''' falls to Case Else.
    ''' </summary>
    Public Sub InitColors()
        Try
            ' Select Case True tests each case in order, and the first comparison that is True
            ' wins.
            Select Case True
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    ' The Dark and Light branches tint only the top and bottom panels with grey
                    ' shades.
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)

                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)


                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Color.White
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select
            ' Runs after whichever branch matched, so the form background always ends up white,
            ' even in the Dark and Light styles.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Created on first access. Nothing in this class clears it, so measures from repeated OK
    ''' clicks on the same instance accumulate here.
    ''' </summary>
    Public ReadOnly Property SelectedMembers() As ArrayList
        Get
            If mvarSelectedMembers Is Nothing Then
                mvarSelectedMembers = New ArrayList
            End If
            Return mvarSelectedMembers
        End Get
    End Property

    ''' <summary>
    ''' The first loop forces ChkCreateMeasure on whenever any item that has a Tag is checked. Items
    ''' added without a Tag are ignored.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

        Dim LVitem As ListViewItem

        For Each LVitem In ListViewControl.Items
            If Not LVitem.Tag Is Nothing AndAlso LVitem.Checked Then
                ChkCreateMeasure.Checked = True
                Exit For
            End If
        Next

        ' Besides being checked, the box must also be enabled. Only ShowProperty and
        ' OnButtonShowAll enable it, and only when the list has items.
        If ChkCreateMeasure.Enabled AndAlso ChkCreateMeasure.Checked Then
            If ListViewControl.Items.Count > 0 Then

                For Each LVitem In ListViewControl.Items
                    If Not LVitem.Tag Is Nothing AndAlso LVitem.Checked Then
                        Dim mvarMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing
                        ' Matches the Tag's exact type. A Tag of any other type leaves mvarMeasure
                        ' as Nothing, so that item is skipped.
                        Select Case True
                            Case LVitem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMemberProperty)
                                mvarMeasure = DirectCast(LVitem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMemberProperty).GetMeasure
                            Case LVitem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberProperty)
                                mvarMeasure = DirectCast(LVitem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberProperty).GetMeasure
                        End Select
                        If Not mvarMeasure Is Nothing Then
                            SelectedMembers.Add(mvarMeasure)
                        End If
                    End If
                Next
            End If
        End If

        ' The form is hidden rather than closed, so the instance and SelectedMembers stay readable
        ' by the caller.
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Records a cancelled result; SelectedMembers is left unchanged.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Lists the QueryMemberProperties already held by MyItem, showing name and value columns, icon
    ''' 30, and the QueryMemberProperty as the Tag. If MyItem is Nothing or has no properties, the
    ''' list is only cleared, and the heading and the ChkCreateMeasure enabled state keep their
    ''' previous values.
    ''' </summary>
    Friend Sub ShowProperty(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPTableMemberProperty)

        mvarCPTableMemberProperty = MyItem

        ListViewControl.SmallImageList = ImageList16
        ListViewControl.Items.Clear()

        If MyItem Is Nothing Then

        Else
            If MyItem.QueryMemberProperties Is Nothing Then
            Else
                If MyItem.QueryMemberProperties.Count > 0 Then

                    PanelTop.PanelText = MyItem.Member.Caption

                    ListViewControl.BeginUpdate()

                    For Each X As QueryContext.QueryMemberProperty In MyItem.QueryMemberProperties
                        Dim LVitemTmp As ListViewItem = New ListViewItem(X.Name)

                        Dim LVitem As ListViewItem
                        LVitem = ListViewControl.Items.Add(LVitemTmp)
                        LVitem.SubItems.Add(X.Value)
                        LVitem.ImageIndex = 30
                        LVitem.Tag = X
                    Next
                    ListViewControl.EndUpdate()

                    ChkCreateMeasure.Enabled = ListViewControl.Items.Count > 0
                End If
            End If
        End If
    End Sub

    Private Sub OnItemCheckChanged()

    End Sub

    ''' <summary>
    ''' Reads MyItem.Member directly before any null check, so MyItem and its Member must not be
    ''' Nothing. The actual listing is delegated to OnButtonShowAll, which relies on the
    ''' mvarCPTableMemberProperty stored here.
    ''' </summary>
    Friend Sub ShowMemberProperties(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPTableMemberProperty)

        mvarCPTableMemberProperty = MyItem

        ListViewControl.SmallImageList = ImageList16

        ListViewControl.Items.Clear()
        PanelTop.PanelText = MyItem.Member.Caption

        OnButtonShowAll(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Fetches the member again without a level-property list and lists its custom properties.
    ''' Unlike OnButtonShowAll, it sets no Tag on the items, so OK would not turn them into
    ''' measures.
    ''' </summary>
    Private Sub ExtractAllMemberProperties()
        Try
            If mvarCPTableMemberProperty Is Nothing Then
                Return
            Else
                If mvarCPTableMemberProperty.Member Is Nothing Then
                    Return
                End If
                If mvarCPTableMemberProperty.Level Is Nothing Then
                    Return
                End If
            End If
            mvarMember = Nothing
            ' The member is looked up again by unique name from its level, rather than reusing the
            ' Member object held by mvarCPTableMemberProperty.
            mvarMember = mvarCPTableMemberProperty.Level.MemberFromUniqueName(mvarCPTableMemberProperty.Member.UniqueName, False, Nothing)

            If mvarMember Is Nothing Then
                Return
            Else
                If mvarMember.CustomMemberProperties Is Nothing Then

                    Return
                Else
                    If mvarMember.CustomMemberProperties.Count <= 0 Then

                        Return
                    End If
                End If
            End If
            ListViewControl.Items.Clear()
            ListViewControl.BeginUpdate()
            For Each LProperty As Server.MemberProperty In mvarMember.CustomMemberProperties
                Dim LVitem As ListViewItem
                LVitem = ListViewControl.Items.Add(LProperty.Name)
                LVitem.SubItems.Add(LProperty.Value.ToString)
                LVitem.ImageIndex = 30
            Next

            ListViewControl.EndUpdate()

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Loads the OK, Cancel and Help button images and the window icon from ImageList16. Any
    ''' failure is swallowed, leaving the buttons without images.
    ''' </summary>
    Public Sub SetButtonIcons()

        Try
            ' Import Icons
            Me.ButtonHelp.Image = ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = ImageList16.Images(ImageIndex.IconCancel)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception

        End Try

    End Sub
#End Region

    ''' <summary>
    ''' The item currently shown. ShowProperty and ShowMemberProperties set it, and the Show All
    ''' path reads it.
    ''' </summary>
    Private mvarCPTableMemberProperty As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CPTableMemberProperty

    Private mvarSelectedMembers As ArrayList

    ''' <summary>
    ''' The member most recently fetched again from the level. Its CustomMemberProperties feed the
    ''' list.
    ''' </summary>
    Private mvarMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member

    ''' <summary>
    ''' Reaches the form before its child controls because KeyPreview is set in the constructor.
    ''' Enter acts as OK only while ButtonOk is enabled, and Escape acts as Cancel.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        With e

            Select Case .KeyCode

                Case Keys.Enter

                    If Not Me.ButtonOk.Enabled Then Exit Sub

                    OnButtonOkClick(Nothing, EventArgs.Empty)

                Case Keys.Escape

                    OnButtonCancelClick(Nothing, EventArgs.Empty)


            End Select

        End With

    End Sub

    ''' <summary>
    ''' Collects the unique names of every LevelProperty on the item's level and fetches the member
    ''' again with them. It then lists the member's CustomMemberProperties, using each
    ''' MemberProperty as the item's Tag so that OK can build measures from it.
    ''' </summary>
    Private Sub OnButtonShowAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonShowAll.Click
        Me.Cursor = Cursors.WaitCursor
        ' Exit Try and the empty Catch both fall through to the cursor reset below, so the wait
        ' cursor never stays on.
        Try
            If mvarCPTableMemberProperty Is Nothing Then
                Exit Try
            Else
                If mvarCPTableMemberProperty.Member Is Nothing Then
                    Exit Try
                End If
                If mvarCPTableMemberProperty.Level Is Nothing Then
                    Exit Try
                End If
            End If


            Dim TmpListLevels As New List(Of String)
            For Each LVL As Server.LevelProperty In mvarCPTableMemberProperty.Level.LevelProperties
                TmpListLevels.Add(LVL.UniqueName)
            Next

            mvarMember = Nothing
            mvarMember = mvarCPTableMemberProperty.Level.MemberFromUniqueName(mvarCPTableMemberProperty.Member.UniqueName, False, TmpListLevels)


            If mvarMember Is Nothing Then
                Exit Try
            Else
                If mvarMember.CustomMemberProperties Is Nothing Then
                    Exit Try
                Else
                    If mvarMember.CustomMemberProperties.Count <= 0 Then
                        Exit Try
                    End If
                End If
            End If

            ' The list is cleared only after a member with properties has been found. If the
            ' lookup fails when this runs from the button, the earlier entries stay visible.
            ListViewControl.Items.Clear()
            ListViewControl.BeginUpdate()
            For Each LProperty As Server.MemberProperty In mvarMember.CustomMemberProperties
                Dim LVitem As ListViewItem
                LVitem = ListViewControl.Items.Add(LProperty.Name)
                LVitem.SubItems.Add(LProperty.Value.ToString)
                LVitem.ImageIndex = 30
                LVitem.Tag = LProperty
            Next

            ListViewControl.EndUpdate()

        Catch ex As Exception

        End Try

        Me.Cursor = Cursors.Default
        ' Enables measure creation based on whatever the list holds now, which may be entries left
        ' over from an earlier fill.
        ChkCreateMeasure.Enabled = ListViewControl.Items.Count > 0
    End Sub

End Class
End Namespace
