' Shows the members on a query's filter axis in a dockable list, split into members the user chose
' and members left at the server's defaults, and lets the user add, remove or replace a filter
' from a right-click menu. InitialiseControlState turns each filter-axis member into a
' CPFilterMember, stores it in the shared CPFilterMembers collection, and then calls
' ShowFilterMembers. ShowFilterMembers rebuilds the list view from that collection. Which members
' it shows and how it groups them depends on which toolbar toggle is checked. MouseDown records
' the clicked item and builds the popup, MouseUp shows the popup only if MouseDown put items in
' it, and the menu handlers pass the recorded member's level and unique name to the main form's
' results table source.
Imports GarroTix.CubePlayer
Imports GarroTix.DockingManager
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Orion
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic
Imports System.Windows.Forms.VisualStyles
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common
Imports System.ComponentModel

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Dock panel whose state is only the member collection, the stored WITH clause, the tooltip and
''' the last clicked list item; all filter changes are sent to the main form rather than applied
''' here.
''' </summary>
Public Class FormQueryFilterSource
	Inherits DockContent

    ''' <summary>
    ''' Filled by InitialiseControlState and read by ShowFilterMembers and the CPFilterMembers
    ''' property; each of them recreates it if it is found Nothing, so it is never handed out as
    ''' Nothing.
    ''' </summary>
    Private mvarCPFilterMembers As CPFilterMembers
    ''' <summary>
    ''' Tooltip tied to the list view's window; OnListViewMouseMove changes its text as the cursor
    ''' moves over items.
    ''' </summary>
    Private mvarTooltip As Tooltips
    ''' <summary>
    ''' Set on each InitialiseControlState call and exposed through WithClause; in the Cognos path,
    ''' a non-empty value also decides whether a member's caption is used as its key when the key
    ''' lookup fails.
    ''' </summary>
    Private mvarWithClause As String


    Public Sub New()

        'Instantiate this class
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarCPFilterMembers = New CPFilterMembers
        mvarWithClause = ""

        ' Reading ListViewControl.Handle makes WinForms create the list view's window if it does
        ' not exist yet, so the tooltip always gets a real handle.
        mvarTooltip = New Tooltips(ListViewControl.Handle.ToInt32, "", False)

        'Set the popup menu item events
        Try
            ' The Click handlers below use Handles clauses, so these fields are WithEvents, and
            ' assigning new items here attaches OnMenuDelete, OnMenuAdd and OnMenuReplace to them;
            ' any failure is ignored and the fields keep whatever they held before.
            MenuDelete = New System.Windows.Forms.ToolStripMenuItem("Remove Filter")
            MenuAdd = New System.Windows.Forms.ToolStripMenuItem("Add Filter...")
            MenuReplace = New System.Windows.Forms.ToolStripMenuItem("Replace Filter...")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Call this each time a new result arrives. It empties the list and the collection first, so
    ''' an early exit on a missing cube, a missing axis or an axis with no positions leaves an empty
    ''' panel, and ShowFilterMembers is not called in those cases. MyWhereClause is read only on the
    ''' Cognos path, and MyFilterAxis is never reassigned despite being ByRef.
    ''' </summary>
    Friend Sub InitialiseControlState(ByRef MyFilterAxis As Microsoft.AnalysisServices.AdomdClient.Axis, ByVal MyCube As Cube, Optional ByVal MyWithClause As String = "", Optional ByVal MyWhereClause As String = "")

        ListViewControl.SuspendLayout()

        ListViewControl.Items.Clear()

        ListViewControl.ResumeLayout()

        ' The icons are indexes into the main form's shared 16-pixel image list; the refresh
        ' button takes image 29, and ShowFilterMembers uses 145 and 143.
        ListViewControl.SmallImageList = FormMain.MainForm.ImageList16

        ToolBandControl.ImageList = FormMain.MainForm.ImageList16
        TSButtonRefresh.Image = FormMain.MainForm.ImageList16.Images(29)

        If (mvarCPFilterMembers Is Nothing) Then
            mvarCPFilterMembers = New CPFilterMembers
        End If

        ' Cleared before the early exits so that members from an earlier query never survive into
        ' the panel for a new one.
        mvarCPFilterMembers.Clear()

        mvarWithClause = MyWithClause

        If MyCube Is Nothing Then
            Exit Sub
        End If

        If MyFilterAxis Is Nothing Then
            Exit Sub
        End If

        If MyFilterAxis.Positions Is Nothing Then
            Exit Sub
        End If

        If MyFilterAxis.Positions.Count = 0 Then
            Exit Sub
        End If

        Dim mvarFilterMember As CPFilterMember
        Dim mvarDefaultMember As String = ""

        Try
            ' Only the Yukon and Cognos server types add members; any other type matches neither
            ' Case and leaves the collection empty. Any exception is swallowed here, so members
            ' collected before a failure are kept and are still shown by the ShowFilterMembers
            ' call below.
            Select Case MyCube.ServerType

                Case OlapServerType.Yukon

                    Dim MCPos As Microsoft.AnalysisServices.AdomdClient.Position
                    Dim MCMember As Microsoft.AnalysisServices.AdomdClient.Member
                    Dim MDLev As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

                    ' A position can hold several members, one per hierarchy placed on the filter
                    ' axis, and each resolvable member becomes its own filter entry.
                    For Each MCPos In MyFilterAxis.Positions

                        For Each MCMember In MCPos.Members

                            MDLev = Nothing
                            ' Members whose level name the cube cannot resolve are skipped without
                            ' error.
                            MDLev = MyCube.LevelFromUniqueName(MCMember.LevelName)

                            If Not (MDLev Is Nothing) Then

                                'Create a filter object...
                                mvarFilterMember = New CPFilterMember(MCMember.UniqueName, MCMember.Caption, MDLev)

                                'Test if the member is userdefined...
                                mvarDefaultMember = ""
                                ' A member counts as user-defined only when its hierarchy has a
                                ' non-empty default member and the member's unique name differs
                                ' from it. For example, a default of [Date].[Year].[All] with the
                                ' member [Date].[Year].[2004] gives True. A hierarchy with no
                                ' default member never marks its members as user-defined.
                                mvarDefaultMember = MDLev.Heirarchy.DefaultMember
                                If Not (mvarDefaultMember = "") Then
                                    If Not (MCMember.UniqueName.Equals(mvarDefaultMember)) Then
                                        mvarFilterMember.IsUserDefined = True
                                    End If
                                End If

                                If (mvarCPFilterMembers Is Nothing) Then
                                    mvarCPFilterMembers = New CPFilterMembers
                                End If

                                mvarCPFilterMembers.Add(mvarFilterMember, True)

                            End If

                        Next

                    Next

                ' Same walk as the Yukon case, with three differences: it looks up MEMBER_KEY for
                ' user-defined members, it keeps the user-defined flag only when the WHERE clause
                ' names the member, and it adds members with AddbyMemberKey.
                Case OlapServerType.Cognos

                    Dim MCPos As Microsoft.AnalysisServices.AdomdClient.Position
                    Dim MCMember As Microsoft.AnalysisServices.AdomdClient.Member
                    Dim MDLev As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

                    For Each MCPos In MyFilterAxis.Positions

                        For Each MCMember In MCPos.Members

                            MDLev = Nothing
                            MDLev = MyCube.LevelFromUniqueName(MCMember.LevelName)

                            If Not (MDLev Is Nothing) Then

                                'Create a filter object...
                                mvarFilterMember = New CPFilterMember(MCMember.UniqueName, MCMember.Caption, MDLev)

                                'Test if the member is userdefined...
                                mvarDefaultMember = ""
                                mvarDefaultMember = MDLev.Heirarchy.DefaultMember
                                If Not (mvarDefaultMember = "") Then
                                    If Not (MCMember.UniqueName.Equals(mvarDefaultMember)) Then
                                        mvarFilterMember.IsUserDefined = True

                                        ' Fetch the filter member's key from its MEMBER_KEY property.
                                        Dim aqObjCubePlayerResulsTableSource As CPAsynQuery = Nothing
                                        Try
                                            If (FormMain.MainForm.QueryResult IsNot Nothing) Then
                                                aqObjCubePlayerResulsTableSource = DirectCast(FormMain.MainForm.QueryResult, QueryResult).CPAsynQuery
                                            End If

                                            If (aqObjCubePlayerResulsTableSource IsNot Nothing) Then
                                                If (aqObjCubePlayerResulsTableSource.Connection IsNot Nothing) AndAlso (aqObjCubePlayerResulsTableSource.Connection.State = ConnectionState.Closed OrElse aqObjCubePlayerResulsTableSource.Connection.State = ConnectionState.Broken) Then
                                                    aqObjCubePlayerResulsTableSource.Connection.Open()
                                                End If
                                            Else
                                                If (MyCube.QueryConnection IsNot Nothing) AndAlso (MyCube.QueryConnection.State = ConnectionState.Closed OrElse MyCube.QueryConnection.State = ConnectionState.Broken) Then
                                                    MyCube.QueryConnection.Open()
                                                End If
                                            End If

                                            ' Only the first property named exactly MEMBER_KEY is
                                            ' read. A Nothing, DBNull or empty-string value leaves
                                            ' MemberKey as the constructor set it.
                                            MCMember.FetchAllProperties()
                                            If MCMember.Properties.Count > 0 Then
                                                For Each MemberProperty As Microsoft.AnalysisServices.AdomdClient.Property In MCMember.Properties
                                                    If (MemberProperty.Name.Equals("MEMBER_KEY")) Then
                                                        If (MemberProperty.Value IsNot Nothing AndAlso Not IsDBNull(MemberProperty.Value)) Then
                                                            If (CType(MemberProperty.Value, String) <> "") Then
                                                                mvarFilterMember.MemberKey = CType(MemberProperty.Value, String)
                                                            End If
                                                        End If
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                            'Close the Connection
                                            If (aqObjCubePlayerResulsTableSource IsNot Nothing) Then
                                                If (aqObjCubePlayerResulsTableSource.Connection IsNot Nothing) Then
                                                    aqObjCubePlayerResulsTableSource.Connection.Close()
                                                End If
                                            Else
                                                If (MyCube.QueryConnection IsNot Nothing) Then
                                                    MyCube.QueryConnection.Close()
                                                End If
                                            End If
                                        Catch ex As Exception
                                            'Close the Connection
                                            Try
                                                If (aqObjCubePlayerResulsTableSource IsNot Nothing) Then
                                                    If (aqObjCubePlayerResulsTableSource.Connection IsNot Nothing) Then
                                                        aqObjCubePlayerResulsTableSource.Connection.Close()
                                                    End If
                                                Else
                                                    If (MyCube.QueryConnection IsNot Nothing) Then
                                                        MyCube.QueryConnection.Close()
                                                    End If
                                                End If
                                            Finally
                                            End Try
                                            ' Fallback key: when a WITH clause was supplied and
                                            ' the MEMBER_KEY lookup failed, the member's caption
                                            ' stands in as its key.
                                            If Not (mvarWithClause = "") Then
                                                mvarFilterMember.MemberKey = MCMember.Caption
                                            End If
                                        End Try
                                    End If
                                End If

                                If (mvarCPFilterMembers Is Nothing) Then
                                    mvarCPFilterMembers = New CPFilterMembers
                                End If
                                ' If the filter is set using a CTE expression, set no property, on client or server.
                                If (mvarFilterMember.IsUserDefined = True AndAlso MyWhereClause.Contains(mvarFilterMember.UniqueName)) Then
                                    mvarCPFilterMembers.AddbyMemberKey(mvarFilterMember)
                                Else
                                    ' Reset the property.
                                    mvarFilterMember.IsUserDefined = False
                                    mvarCPFilterMembers.AddbyMemberKey(mvarFilterMember)
                                End If
                            End If

                        Next

                    Next

            End Select
        Catch ex As Exception
        End Try

        ' Runs even when the Try above swallowed an exception, so the panel always reflects
        ' whatever made it into the collection.
        Call ShowFilterMembers()

    End Sub

    ''' <summary>
    ''' The WITH clause passed to the most recent InitialiseControlState call.
    ''' </summary>
    Friend ReadOnly Property WithClause() As String
        Get
            Return mvarWithClause
        End Get
    End Property

    ''' <summary>
    ''' Never returns Nothing; when the field is empty, an empty collection is created and kept.
    ''' </summary>
    Friend ReadOnly Property CPFilterMembers() As GarroTix.CubePlayer.Viewer.CPFilterMembers
        Get
            If (mvarCPFilterMembers Is Nothing) Then
                mvarCPFilterMembers = New CPFilterMembers
            End If

            Return mvarCPFilterMembers
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the list view from scratch. Select Case True takes the first checked toggle in the
    ''' order User, Server, All; with none checked, Case Else lists every member. Afterwards a
    ''' shared pass makes group names unique, orders the groups by name and sorts the items inside
    ''' each group.
    ''' </summary>
    Private Sub ShowFilterMembers()

        ListViewControl.SuspendLayout()

        ListViewControl.Items.Clear()
        ' Groups are cleared along with the items because every branch below adds groups again by
        ' dimension caption.
        ListViewControl.Groups.Clear()
        ListViewControl.ResumeLayout()

        If mvarCPFilterMembers Is Nothing Then
            Exit Sub
        End If

        If mvarCPFilterMembers.Count <= 0 Then
            Exit Sub
        End If

        Select Case True

            ' User view: only user-defined members, grouped by dimension caption, each shown as
            ' "(hierarchy caption) - member caption", e.g. "(Year) - 2004".
            Case TSButtonUser.Checked

                Dim mvarFilterMember As CPFilterMember
                For Each mvarFilterMember In mvarCPFilterMembers
                    If mvarFilterMember.IsUserDefined Then

                        Dim LVI As New System.Windows.Forms.ListViewItem(mvarFilterMember.Caption)
                        LVI.ImageIndex = 145

                        ' Members of the measures level get their own icon; every other member
                        ' keeps icon 145.
                        If mvarFilterMember.Level.UniqueName = "[Measures].[MeasuresLevel]" Then
                            LVI.ImageIndex = 143
                        End If

                        LVI.Tag = mvarFilterMember
                        LVI.Text = "(" & mvarFilterMember.Heirarchy.Caption & ") - " & LVI.Text


                        ' A group is added for every member, so a dimension with several members
                        ' gets several groups of the same name. The lookup by name attaches the
                        ' item to the first of them, and the pass after the Select renames the
                        ' extra groups.
                        ListViewControl.Groups.Add(mvarFilterMember.Dimension.Caption, mvarFilterMember.Dimension.Caption)
                        LVI.Group = ListViewControl.Groups(mvarFilterMember.Dimension.Caption)

                        ListViewControl.Items.Add(LVI)

                    End If

                Next

                ListViewControl.Sorting = SortOrder.Ascending

            ' Server view: only members that are not user-defined. A member equal to its
            ' hierarchy's All member goes under "Server - dimension"; any other member is drawn in
            ' red under "N Server - dimension".
            Case TSButtonServer.Checked

                Dim mvarFilterMember As CPFilterMember
                For Each mvarFilterMember In mvarCPFilterMembers
                    If Not (mvarFilterMember.IsUserDefined) Then

                        Dim LVI As New ListViewItem(mvarFilterMember.Caption)

                        LVI.ImageIndex = 145

                        If mvarFilterMember.Level.UniqueName = "[Measures].[MeasuresLevel]" Then
                            LVI.ImageIndex = 143
                        End If

                        LVI.Tag = mvarFilterMember

                        If mvarFilterMember.Heirarchy.AllMember = mvarFilterMember.UniqueName Then

                            LVI.Text = "(" & mvarFilterMember.Heirarchy.Caption & ") - " & LVI.Text
                            ListViewControl.Groups.Add("Server - " & mvarFilterMember.Dimension.Caption, "Server - " & mvarFilterMember.Dimension.Caption)
                            LVI.Group = ListViewControl.Groups("Server - " & mvarFilterMember.Dimension.Caption)

                        Else

                            LVI.Text = "(" & mvarFilterMember.Heirarchy.Caption & ") - " & LVI.Text
                            LVI.ForeColor = Color.Red
                            ListViewControl.Groups.Add("N Server - " & mvarFilterMember.Dimension.Caption, "N Server - " & mvarFilterMember.Dimension.Caption)
                            LVI.Group = ListViewControl.Groups("N Server - " & mvarFilterMember.Dimension.Caption)

                        End If

                        If Not ListViewControl.Items.Contains(LVI) Then
                            ListViewControl.Items.Add(LVI)
                        End If

                    End If
                Next

                ListViewControl.Sorting = SortOrder.Ascending

            ' All view uses two loops over the collection: user-defined members first, on a light
            ' yellow background under "Active - dimension", then the server members. Each group is
            ' created only once, because looking up a missing group name returns Nothing, which
            ' Contains does not find.
            Case TSButtonAll.Checked

                Dim mvarFilterMember As CPFilterMember

                For Each mvarFilterMember In mvarCPFilterMembers

                    Dim LVI As New ListViewItem(mvarFilterMember.Caption)

                    LVI.ImageIndex = 145

                    If mvarFilterMember.Level.UniqueName = "[Measures].[MeasuresLevel]" Then
                        LVI.ImageIndex = 143
                    End If

                    LVI.Tag = mvarFilterMember

                    ' Members that are not user-defined are skipped here; the second loop below
                    ' adds them.
                    If Not (mvarFilterMember.IsUserDefined) Then
                        Continue For
                    End If

                    LVI.Text = "(" & mvarFilterMember.Heirarchy.Caption & ") - " & LVI.Text
                    LVI.BackColor = Color.LightYellow

                    If Not ListViewControl.Groups.Contains(ListViewControl.Groups("Active - " & mvarFilterMember.Dimension.Caption)) Then
                        ListViewControl.Groups.Add("Active - " & mvarFilterMember.Dimension.Caption, "Active - " & mvarFilterMember.Dimension.Caption)
                    End If
                    LVI.Group = ListViewControl.Groups("Active - " & mvarFilterMember.Dimension.Caption)


                    If Not ListViewControl.Items.Contains(LVI) Then
                        ListViewControl.Items.Add(LVI)
                    End If

                Next

                ' Second loop: the server members, split by the same All-member test as the Server
                ' view, with the non-All members in red.
                For Each mvarFilterMember In mvarCPFilterMembers
                    Dim LVI As New ListViewItem(mvarFilterMember.Caption)

                    LVI.ImageIndex = 145

                    If mvarFilterMember.Level.UniqueName = "[Measures].[MeasuresLevel]" Then
                        LVI.ImageIndex = 143
                    End If

                    LVI.Tag = mvarFilterMember

                    If Not (mvarFilterMember.IsUserDefined) Then

                        If mvarFilterMember.Heirarchy.AllMember = mvarFilterMember.UniqueName Then

                            LVI.Text = "(" & mvarFilterMember.Heirarchy.Caption & ") - " & LVI.Text

                            If Not ListViewControl.Groups.Contains(ListViewControl.Groups("Server - " & mvarFilterMember.Dimension.Caption)) Then
                                ListViewControl.Groups.Add("Server - " & mvarFilterMember.Dimension.Caption, "Server - " & mvarFilterMember.Dimension.Caption)
                            End If
                            LVI.Group = ListViewControl.Groups("Server - " & mvarFilterMember.Dimension.Caption)

                            If Not ListViewControl.Items.Contains(LVI) Then
                                ListViewControl.Items.Add(LVI)
                            End If

                        Else
                            LVI.Text = "(" & mvarFilterMember.Heirarchy.Caption & ") - " & LVI.Text
                            LVI.ForeColor = Color.Red
                            If Not ListViewControl.Groups.Contains(ListViewControl.Groups("N Server - " & mvarFilterMember.Dimension.Caption)) Then
                                ListViewControl.Groups.Add("N Server - " & mvarFilterMember.Dimension.Caption, "N Server - " & mvarFilterMember.Dimension.Caption)
                            End If
                            LVI.Group = ListViewControl.Groups("N Server - " & mvarFilterMember.Dimension.Caption)
                            If Not ListViewControl.Items.Contains(LVI) Then
                                ListViewControl.Items.Add(LVI)
                            End If
                        End If
                    End If
                Next

            ' No toggle checked: every member is listed under its dimension's group, and the
            ' caption also carries the dimension, as "(dimension - hierarchy) - member".
            Case Else

                Dim mvarFilterMember As CPFilterMember
                For Each mvarFilterMember In mvarCPFilterMembers

                    Dim LVI As New ListViewItem(mvarFilterMember.Caption)
                    LVI.ImageIndex = 145

                    If mvarFilterMember.Level.UniqueName = "[Measures].[MeasuresLevel]" Then
                        LVI.ImageIndex = 143
                    End If

                    LVI.Tag = mvarFilterMember

                    LVI.Text = "(" & mvarFilterMember.Dimension.Caption & " - " & mvarFilterMember.Heirarchy.Caption & ") - " & LVI.Text
                    ListViewControl.Groups.Add(mvarFilterMember.Dimension.Caption, mvarFilterMember.Dimension.Caption)
                    LVI.Group = ListViewControl.Groups(mvarFilterMember.Dimension.Caption)

                    ListViewControl.Items.Add(LVI)

                Next

                ListViewControl.Sorting = SortOrder.Ascending

        End Select

        ' Post-pass shared by every view. Failures are passed to Utility.E instead of stopping the
        ' panel.
        Try

            ListViewControl.Sorting = SortOrder.Ascending
            ListViewControl.Sort()

            Dim nCount As Integer = 0
            Dim itemsGroupList As New SortedList(Of String, ListViewGroup)
            Dim itemsSortList As New SortedList(Of String, ListViewItem)
            ' Duplicate group names get a growing suffix that is appended to the name already
            ' built. Three groups named "Date" become "Date", "Date1" and "Date12". The SortedList
            ' then puts the groups back in name order.
            For Each group As ListViewGroup In ListViewControl.Groups
                nCount = 1
                group.Name = group.Name
                While itemsGroupList.ContainsKey(group.Name)
                    'append count to item name to make it unique
                    group.Name = group.Name & nCount.ToString
                    nCount += 1
                End While
                itemsGroupList.Add(group.Name, group)
            Next
            ListViewControl.Groups.Clear()
            ' Each group is re-added, and its items are re-keyed by their text and reinserted in
            ' key order, so items are alphabetical inside each group.
            For Each group As ListViewGroup In itemsGroupList.Values
                ListViewControl.Groups.Add(group)
                itemsSortList.Clear()
                For Each item As ListViewItem In group.Items
                    nCount = 1
                    ' Duplicate item texts get a suffix appended to the original text, unlike the
                    ' group names above. Three items "2004" are keyed "2004", "20041" and "20042".
                    ' Item.Name is overwritten in the process.
                    item.Name = item.Text
                    While itemsSortList.ContainsKey(item.Name)
                        'append count to item name to make it unique
                        item.Name = item.Text & nCount.ToString
                        nCount += 1
                    End While
                    itemsSortList.Add(item.Name, item)
                Next
                ' Removing the items from the group and adding them back in key order is what sets
                ' their display order inside the group.
                group.Items.Clear()
                For Each item As ListViewItem In itemsSortList.Values
                    group.Items.Add(item)
                Next
            Next
        Catch ex As Exception
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The three view toggles behave as a radio group: each click unchecks the other two and
    ''' redraws the list.
    ''' </summary>
    Private Sub TSButtonAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSButtonAll.Click
        TSButtonAll.Checked = True
        TSButtonServer.Checked = False
        TSButtonUser.Checked = False

        Call ShowFilterMembers()
    End Sub

    Private Sub TSButtonServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSButtonServer.Click
        TSButtonAll.Checked = False
        TSButtonServer.Checked = True
        TSButtonUser.Checked = False

        Call ShowFilterMembers()
    End Sub

    Private Sub TSButtonUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSButtonUser.Click
        TSButtonAll.Checked = False
        TSButtonServer.Checked = False
        TSButtonUser.Checked = True

        Call ShowFilterMembers()
    End Sub

    ''' <summary>
    ''' Refresh does not touch this form directly; it asks the main form to run its show-filters
    ''' command, which is expected to lead back to InitialiseControlState.
    ''' </summary>
    Private Sub TSButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSButtonRefresh.Click
        FormMain.MainForm.OnMenuShowFilters(Nothing, EventArgs.Empty)
    End Sub

    'Context Menu
#Region "Context Menu"

    ''' <summary>
    ''' The item under the cursor at the last mouse-down. The Add, Remove and Replace handlers act
    ''' on it, and it is reset to Nothing on every mouse-down.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem

    ''' <summary>
    ''' Runs for every mouse button, so a left click also rebuilds the popup. When no CPFilterMember
    ''' item is under the cursor, the popup is left empty and ListViewControl_MouseUp shows nothing.
    ''' </summary>
    Private Sub ListViewControl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListViewControl.MouseDown

        ' Make sure the mouse is in the correct position before allowing a menu to popup
        '

        mvarSelectedListItem = Nothing

        MenuDelete.Enabled = False
        MenuAdd.Enabled = False
        MenuReplace.Enabled = False

        Me.PopupMenu.Items.Clear()

        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub

        mvarSelectedListItem = NodeHitTest(e.X, e.Y)
        If mvarSelectedListItem Is Nothing Then Exit Sub

        ' Check that the item under the mouse has a tag.
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub

        ' Check that the Tag object is a CPFilterMember object
        If Not (mvarSelectedListItem.Tag.GetType Is GetType(CPFilterMember)) Then Exit Sub


        'Standerd Menu Items
        Dim CPFM As CPFilterMember = mvarSelectedListItem.Tag

        ' User-defined members can be removed or replaced; server members can only have a filter
        ' added on their level.
        If CPFM.IsUserDefined Then
            MenuDelete.Enabled = True
            MenuReplace.Enabled = True
        Else
            MenuAdd.Enabled = True
        End If

        ' All three items are always added, and the ones not enabled above show greyed out.
        Me.PopupMenu.Items.Add(MenuDelete)
        Me.PopupMenu.Items.Add(MenuAdd)
        Me.PopupMenu.Items.Add(New ToolStripSeparator)
        Me.PopupMenu.Items.Add(MenuReplace)

    End Sub

    ''' <summary>
    ''' Sets the tooltip to the member's ShortToolTip, assigning it only when the text actually
    ''' changes. Empty space or an item with no Tag clears the tooltip; an item whose Tag is another
    ''' type leaves the previous text.
    ''' </summary>
    Private Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListViewControl.MouseMove

        Dim sTooltip As String = ""
        Dim LVI As System.Windows.Forms.ListViewItem = NodeHitTest(e.X, e.Y)
        If LVI Is Nothing Then
            Me.mvarTooltip.ToolTipText = ""
        Else
            'The mouse is on inside an item
            If LVI.Tag Is Nothing Then
                Me.mvarTooltip.ToolTipText = ""
            Else
                If Not (LVI.Tag.GetType Is GetType(CPFilterMember)) Then
                    Exit Sub
                End If

                'Populate a tooltip from the summary
                Dim mvarCPFilterMember As CPFilterMember = LVI.Tag
                sTooltip = mvarCPFilterMember.ShortToolTip

                If Not (sTooltip = mvarTooltip.ToolTipText) Then
                    Me.mvarTooltip.ToolTipText = sTooltip
                End If

            End If

            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' The popup opens only on a right-button release, at the release point converted to screen
    ''' coordinates, and only if MouseDown put items in it.
    ''' </summary>
    Private Sub ListViewControl_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListViewControl.MouseUp
        'Show the popup
        ' Must check for the right mouse button before allowing a menu to popup.
        '
        Dim mnuOrigin As New Point

        If PopupMenu.Items.Count <= 0 Then Exit Sub

        If e.Button = MouseButtons.Right Then
            mnuOrigin.X = e.X
            mnuOrigin.Y = e.Y

            'Show the popup menu to the user
            PopupMenu.Show(ListViewControl.PointToScreen(mnuOrigin))

        End If

    End Sub

    ''' <summary>
    ''' Keeps the first column at 95% of the list width, e.g. 400 pixels gives CInt(380.0) = 380.
    ''' Errors such as there being no column are ignored.
    ''' </summary>
    Private Sub OnListViewResize(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.Resize
        Try
            If ListViewControl Is Nothing = False Then
                ListViewControl.Columns.Item(0).Width = CInt(ListViewControl.Width * 0.95)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the item under the point only when the point also lies inside that item's bounds;
    ''' otherwise it returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem

        Dim LVI As ListViewItem
        Dim pnt As Point
        Dim rect As Rectangle

        LVI = ListViewControl.GetItemAt(x, y)
        If LVI Is Nothing = False Then
            pnt = New Point
            pnt.X = x
            pnt.Y = y
            rect = LVI.Bounds

            If rect.Contains(pnt) Then
                Return LVI
            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Sets the toolbar captions from the localized resources; any failure leaves the existing
    ''' captions in place.
    ''' </summary>
    Friend Sub ResetLocalization()
        Try
            TSButtonUser.Text = My.Resources.CubePlayerLocalization.ELEMENT_USER
            TSButtonServer.Text = My.Resources.CubePlayerLocalization.ELEMENT_SERVER
            TSButtonAll.Text = My.Resources.CubePlayerLocalization.ELEMENT_ALL
            TSButtonRefresh.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REFRESH
        Catch ex As Exception

        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Asks the results table source to add a filter on the selected member's level; it does
    ''' nothing if the main form has no results table source.
    ''' </summary>
    Private Sub OnMenuAdd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAdd.Click

        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not (mvarSelectedListItem.Tag.GetType Is GetType(CPFilterMember)) Then Exit Sub

        If FormMain.MainForm.CubePlayerResultsTableSource Is Nothing Then Exit Sub

        Dim mvarCPFilterMember As CPFilterMember = mvarSelectedListItem.Tag

        FormMain.MainForm.CubePlayerResultsTableSource.OnAddFilter(mvarCPFilterMember.Level)

    End Sub

    ''' <summary>
    ''' Asks the results table source to remove the filter identified by the selected member's level
    ''' and unique name.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDelete.Click

        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not (mvarSelectedListItem.Tag.GetType Is GetType(CPFilterMember)) Then Exit Sub

        If FormMain.MainForm.CubePlayerResultsTableSource Is Nothing Then Exit Sub

        Dim mvarCPFilterMember As CPFilterMember = mvarSelectedListItem.Tag

        FormMain.MainForm.CubePlayerResultsTableSource.OnRemoveFilter(mvarCPFilterMember.Level, mvarCPFilterMember.UniqueName)

    End Sub

    ''' <summary>
    ''' Asks the results table source to replace the filter identified by the selected member's
    ''' level and unique name.
    ''' </summary>
    Private Sub OnMenuReplace(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuReplace.Click

        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not (mvarSelectedListItem.Tag.GetType Is GetType(CPFilterMember)) Then Exit Sub

        If FormMain.MainForm.CubePlayerResultsTableSource Is Nothing Then Exit Sub

        Dim mvarCPFilterMember As CPFilterMember = mvarSelectedListItem.Tag

        FormMain.MainForm.CubePlayerResultsTableSource.OnReplaceFilter(mvarCPFilterMember.Level, mvarCPFilterMember.UniqueName)

    End Sub


    Private Sub FormQueryFilterSource_DockChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DockChanged

    End Sub


    ''' <summary>
    ''' When the panel becomes Hidden, the active results table source is told its filter tab is no
    ''' longer visible; other dock-state changes are ignored here.
    ''' </summary>
    Private Sub FormQueryFilterSource_DockStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DockStateChanged

        Dim ValidDockState As Boolean = IsDockStateValid(DockState.Hidden)
        If (Me.DockState = DockState.Hidden) Then
            If (FormMain.MainForm.ActiveCubePlayerResultsTableSource IsNot Nothing) Then
                FormMain.MainForm.ActiveCubePlayerResultsTableSource.IsFilterTabVisibleCPTRS = False
            End If
        End If

    End Sub

    Private Sub FormQueryFilterSource_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    Private Sub FormQueryFilterSource_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

    End Sub
End Class
End Namespace
