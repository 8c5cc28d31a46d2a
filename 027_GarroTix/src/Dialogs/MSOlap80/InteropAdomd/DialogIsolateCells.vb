' Lets the user isolate cells of a query result by building a filter over members of one
' hierarchy, then turns that filter into a new MDX command. The caller constructs the dialog with
' a query result and a hierarchy, sets Members and shows it. On the first Activated the member
' list is filled, every item is checked and a default measure is chosen. Next turns the checked
' members into a tree of one analysis root, groups and members, whose connectors, operators and
' values the user then edits and regroups. OK walks that tree to filter the column and row sets of
' the source query, prepends measure definitions, and leaves the text in MdxCommand with DialogOk
' set. The selected node, the selected measure and mvarFirstPass, which mutes check events during
' bulk changes, are shared by most handlers.
Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Cancel and OK set the base class field mvarDialogOk and hide the form rather than close it, so
''' the caller can still read MdxCommand and WithMemberExpression afterwards.
''' </summary>
Public Class DialogIsolateCells
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseTab

#Region "Member variable"
    ''' <summary>
    ''' Hierarchy being isolated; its UniqueName is the left side of every CurrentMember IS test in
    ''' the column filter, and its Name or Caption labels the tree root.
    ''' </summary>
    Private mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
    ''' <summary>
    ''' List item last clicked or checked; UpdateButtonStatus reselects it after refreshing the
    ''' buttons, so the highlight survives a click that changes check state.
    ''' </summary>
    Private mvarSelectedListItem As System.Windows.Forms.ListViewItem
    ''' <summary>
    ''' Result of OK; it stays empty when OK exits early or fails, which also makes DialogOk False.
    ''' </summary>
    Private mvarMdxCommand As String
    ''' <summary>
    ''' While True, ItemChecked events are ignored; it is set during the initial fill and during
    ''' check-all and uncheck-all, so each item's change does not trigger a button refresh.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Definitions for the WITH part; the caller may seed it, and OK appends the selected measure's
    ''' definitions to whatever is already there.
    ''' </summary>
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' One-shot flag so the list is filled only on the first Activated, not each time the form
    ''' regains focus.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' Either QueryTableParserMembers or QueryAdomdCellMembers. InitailiseControlState matches the
    ''' exact runtime type, so any other type leaves the list empty. It is also passed on to
    ''' DialogSelectAnalysisIsolateMembers when a group is added.
    ''' </summary>
    Private mvarMembers As Object
    ''' <summary>
    ''' Source query: supplies the axis sets, dimension properties, WITH and WHERE clauses, NON
    ''' EMPTY flags and cube name that OK uses.
    ''' </summary>
    Private mvarQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
    ''' <summary>
    ''' Either a Server.Measure or a QueryMeasure; Nothing keeps Next disabled, and
    ''' MeasureUniqueName reads its name by exact type.
    ''' </summary>
    Private mvarMeasure As Object
    ''' <summary>
    ''' Tree node that the editing controls read from and write to; Nothing disables the connector,
    ''' operator, value and group controls through SetCondition.
    ''' </summary>
    Private mvarSelectedNode As System.Windows.Forms.TreeNode
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The ByRef parameters only supply references that are stored. The member list is not read
    ''' here; it comes through the Members property before first activation.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult, _
    ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        MyBase.new()
        InitializeComponent()
        Me.KeyPreview = True
        mvarSelectedListItem = Nothing
        mvarMdxCommand = ""
        mvarFirstPass = True
        mvarWithMemberExpression = ""
        mvarPrepare = True
        mvarQueryTableResult = MyQueryTableResult
        mvarHeirarchy = MyHeirarchy
        mvarMeasure = Nothing
        mvarSelectedNode = Nothing
        ' Tabs are hidden, so page 0 (member list) and page 1 (condition tree) change only through
        ' Next and Back.
        TabControlMain.HideTabs = True
        TabControlMain.SelectedPageIndex = 0
        ' A failure while localising texts or loading the header icon is swallowed; texts assigned
        ' before the failure stay.
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL
            PrepareHeaderIcons()
        Catch MyException As Exception

        End Try
        Call InitColors()
    End Sub
    ''' <summary>
    ''' Public so the owner can reapply styling; picks the visual style that matches the current
    ''' ToolStripManager renderer.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                ' Exact type comparison: a renderer derived from one of these types falls to Case
                ' Else and gets the blue style.
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = System.Drawing.Color.White
                Case System.Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select
            ' The background ends up white on every path, including the exception path.
            Me.BackColor = System.Drawing.Color.White
        Catch MyException As Exception
            Me.BackColor = System.Drawing.Color.White
        End Try
    End Sub
    ''' <summary>
    ''' Loads the embedded 32-pixel icon into a cleared ImageList32 at 32-bit depth, so it becomes
    ''' image 0 and is shown on PanelTop. Any exception here reaches the constructor's Try, which
    ''' swallows it.
    ''' </summary>
    Private Sub PrepareHeaderIcons()
        Dim myAsm As System.Reflection.Assembly
        Dim myIcon As System.Drawing.Icon
        Dim myIconStream As System.IO.Stream
        ImageList32.Images.Clear()
        ImageList32.ColorDepth = ColorDepth.Depth32Bit
        ImageList32.ImageSize = New Size(32, 32)
        myAsm = System.Reflection.Assembly.GetExecutingAssembly()
        myIconStream = myAsm.GetManifestResourceStream("AnalysisShow32.ico")
        myIcon = New System.Drawing.Icon(myIconStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(myIcon, ImageList32)
        myIcon.Dispose()
        myIconStream.Dispose()
        PanelTop.Image = ImageList32.Images(0)
    End Sub
    ''' <summary>
    ''' Fills ListViewControl from mvarMembers, one item per member with the member object in Tag,
    ''' then checks every item. The wait cursor and mvarFirstPass are reset after End Try, so every
    ''' exit path restores them.
    ''' </summary>
    Private Sub InitailiseControlState()
        Dim myItem As System.Windows.Forms.ListViewItem
        Dim myMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
        Dim myMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers
        Dim myMemberAlternateA As Microsoft.AnalysisServices.AdomdClient.Member
        Dim myMembersAlternateA As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers

        Me.Cursor = Cursors.WaitCursor
        mvarFirstPass = True
        Try
            ' Exit Try jumps past End Try, so the cursor is still restored.
            If mvarMembers Is Nothing Then Exit Try
            ListViewControl.SmallImageList = ImageList16Olap
            Select Case True
                ' Exact type match: a subclass of either collection type falls through, and the
                ' list stays empty.
                Case mvarMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                    myMembers = CType(mvarMembers, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                    If myMembers Is Nothing Then Exit Try
                    If myMembers.Count <= 0 Then Exit Try
                    ListViewControl.BeginUpdate()
                    For Each myMember In myMembers
                        ' Parser members without an underlying ADOMD member are skipped, because
                        ' Next builds conditions only from that member. Cell members are added
                        ' unconditionally.
                        If Not myMember.Member Is Nothing Then
                            myItem = ListViewControl.Items.Add(myMember.Caption)
                            ' Index 33 of ImageList16Olap; member nodes in the tree use the same
                            ' index.
                            myItem.ImageIndex = 33
                            myItem.Tag = myMember
                        End If
                    Next
                    ListViewControl.EndUpdate()
                Case mvarMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                    myMembersAlternateA = CType(mvarMembers, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                    If myMembersAlternateA Is Nothing Then Exit Try
                    If myMembersAlternateA.Count <= 0 Then Exit Try
                    ListViewControl.BeginUpdate()
                    For Each myMemberAlternateA In myMembersAlternateA
                        myItem = ListViewControl.Items.Add(myMemberAlternateA.Caption)
                        myItem.ImageIndex = 33
                        myItem.Tag = myMemberAlternateA
                    Next
                    ListViewControl.EndUpdate()
            End Select
            ' Calling the check-all handler directly starts the list with every member checked, so
            ' Next becomes available as soon as a measure is set.
            OnTSCheckAll(Nothing, EventArgs.Empty)
        Catch MyException As Exception

        End Try
        mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Recomputes which buttons are enabled from the list's check state, the current page and the
    ''' tree. Everything is disabled first, so an empty list or an exception leaves all of them off.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim myItemCount As Integer
        Dim myItem As System.Windows.Forms.ListViewItem
        Try
            TSCheckAll.Enabled = False
            TSUncheckAll.Enabled = False
            ButtonOk.Enabled = False
            ButtonNext.Enabled = False
            ButtonBack.Enabled = False
            If ListViewControl.Items Is Nothing Then Exit Try
            If ListViewControl.Items.Count() <= 0 Then Exit Try
            TSCheckAll.Enabled = ListViewControl.Items.Count() > 0
            TSUncheckAll.Enabled = ListViewControl.Items.Count() > 0
            myItemCount = 0
            ' The loop stops at the first checked item, so myItemCount is only 0 or 1 and acts as
            ' a flag.
            For Each myItem In ListViewControl.Items
                If myItem.Checked = True Then
                    myItemCount += 1
                    Exit For
                End If
            Next
            ' Page 0 enables Next only when at least one member is checked and a measure is set.
            ' Page 1 allows Back and enables OK only when the tree holds a member node.
            Select Case TabControlMain.SelectedPageIndex
                Case 0
                    ButtonNext.Enabled = (myItemCount > 0) And (Not mvarMeasure Is Nothing)
                Case 1
                    ButtonBack.Enabled = True
                    SetButtonOkStatus()
            End Select
            ' Clearing and reselecting keeps the remembered item highlighted after a click or a
            ' check change.
            If Not mvarSelectedListItem Is Nothing Then
                ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If
        Catch MyException As Exception

        End Try
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Must be set before the dialog is first activated. OnMeActivated reads it once and clears
    ''' mvarPrepare even when it is Nothing, so a later assignment is not shown.
    ''' </summary>
    Public Property Members() As Object
        Get
            Return (mvarMembers)
        End Get
        Set(ByVal Value As Object)
            mvarMembers = Value
        End Set
    End Property
    Public ReadOnly Property Heirarchy() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Return (mvarHeirarchy)
        End Get
    End Property
    ''' <summary>
    ''' Reads through mvarHeirarchy, so it throws when the dialog was built without a hierarchy.
    ''' </summary>
    Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            Return (mvarHeirarchy.Cube)
        End Get
    End Property
    ''' <summary>
    ''' Empty until OK succeeds; after OK it holds the command returned by OptimizeMdxCommand.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property
    ''' <summary>
    ''' OK appends measure definitions to this value, so reading it after OK yields the caller's
    ''' text followed by those definitions.
    ''' </summary>
    Public Property WithMemberExpression() As String
        Get
            Return mvarWithMemberExpression
        End Get
        Set(ByVal Value As String)
            mvarWithMemberExpression = Value
        End Set
    End Property
    Public ReadOnly Property QueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Get
            Return mvarQueryTableResult
        End Get
    End Property
    ''' <summary>
    ''' Name of the chosen measure: UniqueName for a Server.Measure, MeasureName for a QueryMeasure,
    ''' and an empty string for Nothing or any other type. It is given to every
    ''' CPIsolateAnalysisMember that Next creates and to DialogSelectAnalysisIsolateMembers.
    ''' </summary>
    Public ReadOnly Property MeasureUniqueName() As String
        Get
            If Not mvarMeasure Is Nothing Then
                Select Case True
                    Case mvarMeasure.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                        Dim myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(mvarMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                        Return myMeasure.UniqueName
                    Case mvarMeasure.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                        Dim myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = CType(mvarMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                        Return myMeasure.MeasureName
                End Select
            End If
            Return ""
        End Get
    End Property
#End Region

#Region "List View Control Events"
    ''' <summary>
    ''' Ignored while mvarFirstPass is set. Otherwise it remembers the changed item and refreshes
    ''' the buttons, which enables Next once one item is checked and a measure is set.
    ''' </summary>
    Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        If mvarFirstPass = True Then Return
        mvarSelectedListItem = Nothing
        If Not e.Item Is Nothing Then mvarSelectedListItem = e.Item
        Call UpdateButtonStatus()
    End Sub
    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' The first column tracks 95% of the control's width; for example, 400 pixels gives
            ' CInt(380) = 380. Failures such as a missing column are swallowed.
            ListViewControl.Columns.Item(0).Width = CInt(ListViewControl.Width * 0.95)
        Catch MyException As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Forgets the previous item and refreshes, then records the item under the pointer and
    ''' refreshes again so that item is reselected. A click on empty space leaves no remembered
    ''' item.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        mvarSelectedListItem = Nothing
        Call UpdateButtonStatus()
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count() <= 0 Then Exit Sub
        mvarSelectedListItem = ListHitTest(e.X, e.Y)
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If (mvarSelectedListItem.Tag Is Nothing) = True Then Exit Sub
        Call UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' The item from GetItemAt is returned only if the point also lies inside its Bounds; otherwise
    ''' the result is Nothing.
    ''' </summary>
    Private Function ListHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.ListViewItem
        Dim MyListViewItem As System.Windows.Forms.ListViewItem
        Dim myPoint As System.Drawing.Point
        Dim myRectangle As System.Drawing.Rectangle
        MyListViewItem = ListViewControl.GetItemAt(x, y)
        If Not MyListViewItem Is Nothing Then
            myPoint = New System.Drawing.Point()
            myPoint.X = x
            myPoint.Y = y
            myRectangle = MyListViewItem.Bounds()
            If myRectangle.Contains(myPoint) = True Then Return (MyListViewItem)
        End If
        Return Nothing
    End Function
#End Region

#Region "Check All Events"
    ''' <summary>
    ''' Checks every item with ItemChecked handling muted by mvarFirstPass, then refreshes the
    ''' buttons once. InitailiseControlState also calls it, with no sender.
    ''' </summary>
    Private Sub OnTSCheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Dim myItem As System.Windows.Forms.ListViewItem
        Try
            If ListViewControl.Items Is Nothing Then Exit Try
            If ListViewControl.Items.Count() <= 0 Then Exit Try
            ' Without this flag, each item's ItemChecked event would call UpdateButtonStatus.
            mvarFirstPass = True
            ListViewControl.BeginUpdate()
            For Each myItem In ListViewControl.Items
                myItem.Checked = True
            Next
            ListViewControl.EndUpdate()
            mvarFirstPass = False
        Catch MyException As Exception

        End Try
        ' Reset again after End Try, so an exception inside the loop does not leave check events
        ' muted.
        mvarFirstPass = False
        Call UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Same pattern as check-all, but clears every check; afterwards Next is disabled because no
    ''' item is checked.
    ''' </summary>
    Private Sub OnTSUncheckAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
        Dim myItem As System.Windows.Forms.ListViewItem
        Try
            If ListViewControl.Items Is Nothing Then Exit Try
            If ListViewControl.Items.Count() <= 0 Then Exit Try
            mvarFirstPass = True
            ListViewControl.BeginUpdate()
            For Each myItem In ListViewControl.Items
                myItem.Checked = False
            Next
            ListViewControl.EndUpdate()
            mvarFirstPass = False
        Catch MyException As Exception

        End Try
        mvarFirstPass = False
        Call UpdateButtonStatus()
    End Sub
#End Region

#Region "Form Buttons Events"
    ''' <summary>
    ''' Reports cancellation through the base field and hides the form, so the caller regains
    ''' control from ShowDialog.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        MyBase.mvarDialogOk = False
        Me.Hide()
    End Sub
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Builds the filtered query. Axis 0 of the source supplies the column set and axis 1 the
    ''' optional row set. The columns are wrapped in FILTER with one CurrentMember IS test per
    ''' member node in the tree, joined by OR. The rows are wrapped in FILTER with the group
    ''' expression from PrepareRowMdx. The WITH, SELECT, FROM and WHERE parts are joined with '|'
    ''' between fragments, and the whole text goes through OptimizeMdxCommand.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim myAlternateMemberExpression As String
        Dim myMemberExpression As String
        Dim myWithExpression As String
        Dim myMember As String
        Dim myAlternateMember As String
        Dim myMeasureName As String
        Dim Measures As GarroTix.Strings.CPStrings
        Dim myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        Try
            ' Reset first, so every early Exit Try leaves an empty command and hence DialogOk
            ' False.
            mvarMdxCommand = ""
            ' The source query, its cube and its cell set must all exist; otherwise nothing is
            ' built.
            If QueryTableResult Is Nothing Then Exit Try
            If QueryTableResult.SelectedCube Is Nothing Then Exit Try
            If QueryTableResult.CellSet Is Nothing Then Exit Try
            'Get with member expression for the dimension at the operational axis
            myMemberExpression = ""
            myAlternateMemberExpression = ""
            myWithExpression = ""
            myMember = ""
            myAlternateMember = ""
            ' The names are crossed: axis 0 feeds myAlternateMemberExpression and myMember, while
            ' axis 1 feeds myMemberExpression and myAlternateMember. NoDimensionPropertiesString
            ' is placed where the axis set goes, and DimensionPropertiesString(True) after
            ' DIMENSION PROPERTIES.
            If QueryTableResult.QueryAxisObjects.Count > 0 Then
                myAlternateMemberExpression = QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                myMember += QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If
            If QueryTableResult.QueryAxisObjects.Count > 1 Then
                myMemberExpression = QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                myAlternateMember += QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If
            ' Without a column set there is nothing to select, so the command stays empty.
            If myAlternateMemberExpression = "" Then Exit Try
            myWithExpression = ""
            Measures = New GarroTix.Strings.CPStrings
            ' PrepareColumnMdx collects the UniqueName of every member node at any depth. For
            ' example, hierarchy [Product] with members [Product].[A] and [Product].[B] gives
            ' "[Product].CurrentMember IS [Product].[A] OR |[Product].CurrentMember IS
            ' [Product].[B]". Groups and connectors play no part here.
            If TreeViewControl.Nodes.Count > 0 Then
                Call PrepareColumnMdx(TreeViewControl.Nodes(0), Measures)
                If Measures.Count > 0 Then
                    For Each myMeasureName In Measures
                        If myWithExpression <> "" Then myWithExpression += " OR |"
                        myWithExpression += mvarHeirarchy.UniqueName & ".CurrentMember IS " & myMeasureName
                    Next
                End If
            End If
            If myWithExpression <> "" Then
                ' With column set S the result is "FILTER (|S|," + condition + "|)|". With no
                ' member nodes the columns are used unfiltered.
                myAlternateMemberExpression = "FILTER (|" & myAlternateMemberExpression & "|," & myWithExpression & "|)|"
            End If
            myWithExpression = ""
            If TreeViewControl.Nodes.Count > 0 Then
                ' The row condition keeps the group nesting and connectors, unlike the flat OR
                ' list used for the columns.
                Call PrepareRowMdx(TreeViewControl.Nodes(0), myWithExpression)
            End If
            ' Applied only when the source has a row axis; otherwise the row condition is
            ' discarded.
            If myWithExpression <> "" AndAlso myMemberExpression <> "" Then
                myMemberExpression = "FILTER (|" & myMemberExpression & "|," & myWithExpression & "|)|"
            End If
            ' Only a Server.Measure (exact type) whose scope is Cube and whose
            ' WithMemberExpression is non-empty contributes definitions; a QueryMeasure adds none.
            If Not mvarMeasure Is Nothing Then
                If mvarMeasure.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                    myMeasure = CType(mvarMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    ' And evaluates both operands, so MeasureScope is read even for a measure
                    ' without an expression.
                    If (myMeasure.WithMemberExpression <> "") And _
                    (myMeasure.MeasureScope = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.Cube) Then
                        mvarWithMemberExpression += myMeasure.WithMemberExpression
                        Dim AdditionMeasures As New GarroTix.Strings.CPStrings
                        ' Other measures of the same level's user measure groups that are named
                        ' inside this measure's expression are collected. Those with their own
                        ' expression are appended after it. Only one level of dependency is
                        ' followed.
                        Call ExtractAdditionMeasures(AdditionMeasures, myMeasure)
                        If AdditionMeasures.Count > 0 Then
                            Dim myWithMeasures As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures
                            Dim MyMeasureIndex As Integer
                            For MyMeasureIndex = 0 To AdditionMeasures.Count - 1
                                Call ExtractWithMeasures(AdditionMeasures(MyMeasureIndex), myMeasure, myWithMeasures)
                            Next
                            If myWithMeasures.Count > 0 Then
                                For MyMeasureIndex = 0 To myWithMeasures.Count - 1
                                    If myWithMeasures(MyMeasureIndex).WithMemberExpression <> "" Then
                                        ' Each dependent definition gets a trailing '|' separator.
                                        mvarWithMemberExpression += myWithMeasures(MyMeasureIndex).WithMemberExpression & "|"
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            'Get WITH clause for all Calculated Members
            If QueryTableResult.WithClause <> "" Then
                ' When the source query has its own WITH clause, the text built so far, with the
                ' measure definitions after it, is replaced by the result of
                ' QueryTableResult.GetWithMdx, and SELECT and the rest are appended to its result.
                mvarMdxCommand += "WITH|" & QueryTableResult.WithClause & "|"
                If mvarWithMemberExpression <> "" Then
                    mvarMdxCommand += mvarWithMemberExpression & "|"
                    mvarMdxCommand = QueryTableResult.GetWithMdx(mvarMdxCommand)
                End If
            Else
                ' Without a source WITH clause, WITH is written only when measure definitions
                ' exist.
                If mvarWithMemberExpression <> "" Then
                    mvarMdxCommand += "WITH|" & mvarWithMemberExpression & "|"
                End If
            End If
            ' The shape is SELECT [NON EMPTY] columns [DIMENSION PROPERTIES props] ON AXIS(0) [,
            ' [NON EMPTY] rows [DIMENSION PROPERTIES props] ON AXIS(1)] FROM cube [WHERE ( slicer
            ' )], with '|' after each fragment. NON EMPTY follows the source query's flag for each
            ' axis.
            mvarMdxCommand += "SELECT|"
            If QueryTableResult.IsNonEmptyDefinedOnColumn = True Then mvarMdxCommand += "NON EMPTY|"
            mvarMdxCommand += myAlternateMemberExpression & "|"
            If Not myMember = "" Then
                mvarMdxCommand += "DIMENSION PROPERTIES|"
                mvarMdxCommand += myMember & "|"
            End If
            mvarMdxCommand += "ON AXIS(0)|"
            ' The row part, including its NON EMPTY and its properties, is written only when axis
            ' 1 existed.
            If myMemberExpression <> "" Then
                mvarMdxCommand += ",|"
                If QueryTableResult.IsNonEmptyDefinedOnRow = True Then mvarMdxCommand += "NON EMPTY|"
                mvarMdxCommand += myMemberExpression & "|"
                If Not myAlternateMember = "" Then
                    mvarMdxCommand += "DIMENSION PROPERTIES|"
                    mvarMdxCommand += myAlternateMember & "|"
                End If
                mvarMdxCommand += "ON AXIS(1)|"
            End If
            mvarMdxCommand += "FROM|"
            ' The cube name comes from the source query, not from this dialog's Cube property.
            mvarMdxCommand += (QueryTableResult.CubeName) + "|"
            'The axis doesnt contain the aggregate member but the WHERE section will contains them !!!
            If Not QueryTableResult.WhereClause = "" Then
                ' The source slicer is carried over in parentheses, so the filtered query keeps
                ' the same slicer context.
                If Not QueryTableResult.WhereClause = "" Then mvarMdxCommand += "WHERE|( " & QueryTableResult.WhereClause & " )"
            End If
            ' The '|'-separated text is handed to OptimizeMdxCommand, and its result becomes
            ' MdxCommand.
            mvarMdxCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mvarMdxCommand)
        Catch MyException As Exception
            ' Any exception while building yields an empty command rather than a partial one.
            mvarMdxCommand = ""
        End Try
        ' DialogOk is True only when a command was built; an early exit or a caught exception
        ' leaves MdxCommand empty.
        mvarDialogOk = (mvarMdxCommand <> "")
        Me.Hide()
    End Sub
#End Region

#Region "Button Events"
    ''' <summary>
    ''' Converts the checked list items into CPIsolateAnalysisMember objects tied to the current
    ''' measure, then rebuilds page 1 from scratch: a root node for the analysis, one group holding
    ''' every member, and member nodes under it. Nodes.Clear discards any edits from a previous
    ''' visit to page 1.
    ''' </summary>
    Private Sub ButtonNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        Dim myItem As System.Windows.Forms.ListViewItem
        Dim myIsolateAnalysis As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis
        Dim myIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
        Dim myIsolateAnalysisRootNode As System.Windows.Forms.TreeNode
        Dim myIsolateAnalysisGroupNode As System.Windows.Forms.TreeNode
        Dim myIsolateAnalysisMemberNode As System.Windows.Forms.TreeNode
        Dim myMeasureUniqueName As String
        Dim myIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember
        Dim myIsolateAnalysisMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMembers
        Dim myCellAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count() <= 0 Then Exit Sub
        myIsolateAnalysisMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMembers
        ' Read once, so every member gets the same measure name; changing the measure later does
        ' not update members already created.
        myMeasureUniqueName = MeasureUniqueName
        Try
            For Each myItem In ListViewControl.Items
                ' Tags are matched by exact type: parser members contribute their inner ADOMD
                ' member, and plain ADOMD members are used directly.
                If (myItem.Checked = True) And (Not myItem.Tag Is Nothing) Then
                    myIsolateAnalysisMember = Nothing
                    Select Case True
                        Case myItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                            If Not (CType(myItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)).Member Is Nothing Then
                                myCellAdomdMember = (CType(myItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)).Member
                                myIsolateAnalysisMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember(myCellAdomdMember, myMeasureUniqueName)
                            End If
                        Case myItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                            myCellAdomdMember = CType(myItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                            myIsolateAnalysisMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember(myCellAdomdMember, myMeasureUniqueName)
                    End Select
                    If Not myIsolateAnalysisMember Is Nothing Then
                        ' Every member starts joined to the next with AND; the last one is reset
                        ' to BLANK below.
                        myIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                        myIsolateAnalysisMembers.Add(myIsolateAnalysisMember, True)
                    End If
                End If
            Next
            ' If no checked item yields a usable member, the tree and page are left as they were.
            If myIsolateAnalysisMembers.Count <= 0 Then Exit Try
            TreeViewControl.ImageList = ImageList16Olap
            TreeViewControl.BeginUpdate()
            TreeViewControl.Nodes.Clear()
            ' The root label is the dimension text set on activation. Its Tag is the analysis
            ' object, which SetCondition and ButtonAddGroup_Click recognise as the root.
            myIsolateAnalysisRootNode = TreeViewControl.Nodes.Add(TextBoxDimension.Text)
            myIsolateAnalysis = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis
            myIsolateAnalysisRootNode.ImageIndex = 11
            myIsolateAnalysisRootNode.SelectedImageIndex = 11
            myIsolateAnalysisRootNode.Tag = myIsolateAnalysis
            myIsolateAnalysisGroupNode = myIsolateAnalysisRootNode.Nodes.Add("Group")
            myIsolateAnalysisGroupNode.ImageIndex = 0
            myIsolateAnalysisGroupNode.SelectedImageIndex = 0
            myIsolateAnalysisGroup = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
            myIsolateAnalysisGroupNode.Tag = myIsolateAnalysisGroup
            myIsolateAnalysis.Groups.Add(myIsolateAnalysisGroup)

            ' The last member gets BLANK before cloning, so its clone also ends the chain; for
            ' example, members x, y, z become x AND, y AND, z BLANK.
            myIsolateAnalysisMembers(myIsolateAnalysisMembers.Count - 1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK

            ' The analysis keeps the originals while the group gets clones. Tree nodes are tagged
            ' with the clones, so later edits change only the group's copies.
            For Each myIsolateAnalysisMember In myIsolateAnalysisMembers
                myIsolateAnalysis.Members.Add(myIsolateAnalysisMember)
                myIsolateAnalysisGroup.Members.Add(myIsolateAnalysisMember.Clone)
            Next
            For Each myIsolateAnalysisMember In myIsolateAnalysisGroup.Members
                ' Nodes are created from the group's members, that is, from the clones.
                myIsolateAnalysisMemberNode = myIsolateAnalysisGroupNode.Nodes.Add(myIsolateAnalysisMember.FriendlyName)
                myIsolateAnalysisMemberNode.ImageIndex = 33
                myIsolateAnalysisMemberNode.SelectedImageIndex = 33
                myIsolateAnalysisMemberNode.Tag = myIsolateAnalysisMember
            Next
            myIsolateAnalysisRootNode.ExpandAll()
            myIsolateAnalysisRootNode.EnsureVisible()
            TreeViewControl.EndUpdate()
            ' The first member node becomes the selection, so the editing controls show its
            ' settings straight away.
            mvarSelectedNode = Nothing
            If myIsolateAnalysisGroupNode.Nodes.Count > 0 Then
                mvarSelectedNode = myIsolateAnalysisGroupNode.Nodes(0)
                TreeViewControl.SelectedNode = mvarSelectedNode
            End If
            Call PaintSelectedNode(TreeViewControl)
            ' With one group under the root, CheckGroupNodes sets its connector to BLANK and
            ' NameGroupNodes labels it "Group".
            Call CheckGroupNodes(myIsolateAnalysisRootNode)
            Call NameGroupNodes(myIsolateAnalysisRootNode)
            Call SetCondition()
            ' Switching pages before UpdateButtonStatus makes it take the page 1 branch, which
            ' enables Back and, because member nodes exist, OK.
            TabControlMain.SelectedPageIndex = 1
            Call UpdateButtonStatus()
        Catch MyException As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns to the member list; the tree is kept until Next rebuilds it.
    ''' </summary>
    Private Sub ButtonBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBack.Click
        TabControlMain.SelectedPageIndex = 0
        Call UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Opens the measure picker on the same query. On acceptance it shows the measure's caption and
    ''' stores the measure in mvarMeasure for Next and OK.
    ''' </summary>
    Private Sub ButtonSelectMeasure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSelectMeasure.Click
        Dim MyDialog As GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogPopupSelectMeasure
        MyDialog = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogPopupSelectMeasure(QueryTableResult)
        MyDialog.ImageList16 = ImageList16
        MyDialog.ImageList16Olap = ImageList16Olap
        MyDialog.InitialiseControlState(False)
        MyDialog.SetButtonIcons()
        MyDialog.ShowDialog(Me)
        ' And evaluates both sides, so MyDialog.Measure is read even when the picker was
        ' cancelled.
        If (MyDialog.DialogOk = True) And (Not MyDialog.Measure Is Nothing) Then
            Select Case True
                Case MyDialog.Measure.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    TextBoxMeasure.Text = (CType(MyDialog.Measure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MemberCaption)
                Case MyDialog.Measure.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                    TextBoxMeasure.Text = (CType(MyDialog.Measure, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureCaption)
            End Select
            ' The measure is stored even if its type matches neither case, in which case the text
            ' stays unchanged.
            mvarMeasure = MyDialog.Measure
        End If
        ' The picker is detached, closed and disposed after its result is read.
        Me.RemoveOwnedForm(MyDialog)
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing
    End Sub
#End Region

#Region "TreeView Control Default Setup"
    ''' <summary>
    ''' Enables the editing controls for the type of the selected node's Tag and loads its settings.
    ''' The root allows adding a group. A group allows adding or removing and shows its connector. A
    ''' member shows its connector, operator and value. Everything starts disabled, so no selection
    ''' or no Tag leaves all controls off.
    ''' </summary>
    Private Sub SetCondition()
        GBConnector.Enabled = False
        GBOperator.Enabled = False
        GBValue.Enabled = False
        ButtonAddGroup.Enabled = False
        ButtonRemoveGroup.Enabled = False
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        Dim myIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
        Dim myIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember
        Select Case True
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                ButtonAddGroup.Enabled = True
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                ButtonAddGroup.Enabled = True
                ButtonRemoveGroup.Enabled = True
                myIsolateAnalysisGroup = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                ' A BLANK connector marks the last item in its chain, so the connector box stays
                ' disabled for it.
                If Not myIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK Then
                    GBConnector.Enabled = True
                    Select Case myIsolateAnalysisGroup.ExpressionConnector
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                            RBConnectorAND.Checked = True
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_NOT
                            RBConnectorANDNOT.Checked = True
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_
                            RBConnectorOR.Checked = True
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_NOT
                            RBConnectorORNOT.Checked = True
                    End Select
                End If
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
                GBOperator.Enabled = True
                GBValue.Enabled = True
                myIsolateAnalysisMember = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
                If Not myIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK Then
                    GBConnector.Enabled = True
                    Select Case myIsolateAnalysisMember.ExpressionConnector
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                            RBConnectorAND.Checked = True
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_NOT
                            RBConnectorANDNOT.Checked = True
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_
                            RBConnectorOR.Checked = True
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_NOT
                            RBConnectorORNOT.Checked = True
                    End Select
                End If
                ' Setting a radio's Checked raises CheckedChanged. Since mvarSelectedNode already
                ' points at this node, the handlers write the same operator back.
                Select Case myIsolateAnalysisMember.ExpressionOperator
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.NOT_EQUAL
                        RBNotEqual.Checked = True
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.EQUAL
                        RBEqual.Checked = True
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LESS_THAN
                        RBLess.Checked = True
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LESS_EQUAL
                        RBLessEqual.Checked = True
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GREATER_THAN
                        RBGreater.Checked = True
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GREATER_EQUAL
                        RBGreaterEqual.Checked = True
                End Select
                ' Assigning the value raises C1Value.TextChanged, which writes it back to the
                ' member when it is numeric.
                C1Value.Value = myIsolateAnalysisMember.Value
        End Select
    End Sub
    ''' <summary>
    ''' Called by the owner after it assigns ImageList16. Failures, such as missing images, are
    ''' swallowed and leave the buttons without images.
    ''' </summary>
    Public Sub SetButtonIcons()
        Dim myIcon As System.Drawing.Icon
        Try
            ButtonHelp.Image = ImageList16.Images.Item(ImageIndex.Help16)
            ButtonOk.Image = ImageList16.Images.Item(ImageIndex.IconOk)
            ButtonCancel.Image = ImageList16.Images.Item(ImageIndex.IconCancel)
            myIcon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
            Me.Icon = myIcon
        Catch MyException As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs only on the first activation, because mvarPrepare is cleared immediately.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If mvarPrepare = True Then
            mvarPrepare = False
            If Not mvarMembers Is Nothing Then
                Call InitailiseControlState()
                'We need to set the default measure to make the ok button
                'avaiable when we can open the members dimensio to select
                'nodes.
                If Not QueryTableResult Is Nothing AndAlso _
                Not QueryTableResult.QueryMeasures Is Nothing AndAlso _
                QueryTableResult.QueryMeasures.Count > 0 Then
                    ' The first measure of the source query wins and the cube's default measure is
                    ' the fallback. With neither, mvarMeasure stays Nothing and Next stays
                    ' disabled.
                    mvarMeasure = QueryTableResult.QueryMeasures(0)
                    TextBoxMeasure.Text = QueryTableResult.QueryMeasures(0).MeasureCaption
                ElseIf Not QueryTableResult Is Nothing AndAlso _
                Not QueryTableResult.SelectedCube Is Nothing AndAlso _
                Not QueryTableResult.SelectedCube.DefaultMeasure Is Nothing Then
                    mvarMeasure = QueryTableResult.SelectedCube.DefaultMeasure
                    TextBoxMeasure.Text = QueryTableResult.SelectedCube.DefaultMeasure.MemberCaption
                End If
                If Not mvarHeirarchy Is Nothing Then
                    ' The caption is shown only when it is non-empty and differs from the name;
                    ' for example, name "Product" with caption "Products" shows "Products".
                    TextBoxDimension.Text = mvarHeirarchy.Name
                    If Not mvarHeirarchy.Caption = "" AndAlso _
                    mvarHeirarchy.Caption.Equals(mvarHeirarchy.Name) = False Then
                        TextBoxDimension.Text = mvarHeirarchy.Caption
                    End If
                End If
                ' The refresh comes after the default measure is set, so Next is enabled at once
                ' while members are checked.
                Call UpdateButtonStatus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' KeyPreview is set in the constructor, so these keys reach the form before the focused
    ''' control. Enter runs the OK handler only while ButtonOk is enabled.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case True
            Case e.KeyCode = Keys.Enter
                If ButtonOk.Enabled = True Then Call OnButtonOkClick(Nothing, EventArgs.Empty)
            Case e.KeyCode = Keys.Escape
                ' Escape cancels in every state, whichever control has focus.
                Call OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case e.KeyCode = Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' Writes the connector of the checked radio into the selected group or member and refreshes
    ''' its label. It reads which radio is checked rather than the sender, so the events from the
    ''' radio being cleared and from the one being set both end with the final choice.
    ''' </summary>
    Private Sub OnRBConnectorCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBConnectorORNOT.CheckedChanged, _
    RBConnectorOR.CheckedChanged, RBConnectorANDNOT.CheckedChanged, RBConnectorAND.CheckedChanged
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        Dim myIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
        Dim myIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember
        Select Case True
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                myIsolateAnalysisGroup = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                Select Case True
                    Case RBConnectorAND.Checked = True
                        myIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                        ' These are the same labels that NameGroupNodes produces for these
                        ' connectors.
                        mvarSelectedNode.Text = "Group , AND"
                    Case RBConnectorANDNOT.Checked = True
                        myIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_NOT
                        mvarSelectedNode.Text = "Group , AND NOT"
                    Case RBConnectorOR.Checked = True
                        myIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_
                        mvarSelectedNode.Text = "Group , OR"
                    Case RBConnectorORNOT.Checked = True
                        myIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_NOT
                        mvarSelectedNode.Text = "Group , OR NOT"
                End Select
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
                myIsolateAnalysisMember = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
                Select Case True
                    Case RBConnectorAND.Checked = True
                        myIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                        mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
                    Case RBConnectorANDNOT.Checked = True
                        myIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_NOT
                        mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
                    Case RBConnectorOR.Checked = True
                        myIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_
                        mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
                    Case RBConnectorORNOT.Checked = True
                        myIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_NOT
                        mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Writes the operator of the checked radio into the selected member and refreshes its label
    ''' from FriendlyName.
    ''' </summary>
    Private Sub RBEqual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBEqual.CheckedChanged, _
    RBGreater.CheckedChanged, RBGreaterEqual.CheckedChanged, RBLess.CheckedChanged, RBLessEqual.CheckedChanged, _
    RBNotEqual.CheckedChanged
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        ' Operators apply only to members; group and root tags are ignored.
        If Not mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember) Then Exit Sub
        Dim myIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember = _
        CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
        Select Case True
            Case RBEqual.Checked = True
                myIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.EQUAL
                mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
            Case RBGreater.Checked = True
                myIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GREATER_THAN
                mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
            Case RBGreaterEqual.Checked = True
                myIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GREATER_EQUAL
                mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
            Case RBLess.Checked = True
                myIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LESS_THAN
                mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
            Case RBLessEqual.Checked = True
                myIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LESS_EQUAL
                mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
            Case RBNotEqual.Checked = True
                myIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.NOT_EQUAL
                mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
        End Select
    End Sub
    ''' <summary>
    ''' Returns True when the value's VarType is one of the listed numeric kinds or String and the
    ''' value converts to Double. A non-numeric string such as "abc" fails the conversion, and the
    ''' caught exception returns False. Other VarTypes, such as Boolean, Date or Short, also give
    ''' False.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Dim MyType As Microsoft.VisualBasic.VariantType
        Dim MyValue As Double
        Try
            MyType = Microsoft.VisualBasic.VarType(VariantValue)
            Select Case MyType
                Case _
                Microsoft.VisualBasic.VariantType.Integer _
                , Microsoft.VisualBasic.VariantType.Single _
                , Microsoft.VisualBasic.VariantType.Double _
                , Microsoft.VisualBasic.VariantType.Currency _
                , Microsoft.VisualBasic.VariantType.Decimal _
                , Microsoft.VisualBasic.VariantType.Long

                    MyValue = VariantValue
                    If Microsoft.VisualBasic.IsNumeric(MyValue) = True Then Return True


                Case Microsoft.VisualBasic.VariantType.String
                    MyValue = VariantValue
                    If Microsoft.VisualBasic.IsNumeric(MyValue) = True Then Return True

                Case Else
                    Return False
            End Select
        Catch MyException As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Stores the editor text as the member's value only when it is numeric; for example, "12" is
    ''' stored while "abc" leaves the previous value. The node label is then refreshed from
    ''' FriendlyName.
    ''' </summary>
    Private Sub C1MaximumValueTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles C1Value.TextChanged
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember) Then Exit Sub
        Dim myIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember = _
        CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
        ' C1Value.Text is a string, so IsNumericVariant takes its String branch.
        If Not C1Value.Text Is Nothing AndAlso IsNumericVariant(C1Value.Text) Then
            myIsolateAnalysisMember.Value = C1Value.Text
            mvarSelectedNode.Text = myIsolateAnalysisMember.FriendlyName
        End If
    End Sub
#End Region

#Region "Extract Additional Measures From current selected In Context Measure"
    ''' <summary>
    ''' Collects the unique names of other measures in the same level's user measure groups whose
    ''' name appears, ignoring case, as text inside this measure's WithMemberExpression. For
    ''' example, the expression "[Measures].[Sales] - [Measures].[Cost]" yields both names when both
    ''' measures are in those groups. A measure listed in several groups is added once per group,
    ''' and failures are swallowed.
    ''' </summary>
    Private Sub ExtractAdditionMeasures(ByRef MyStrings As GarroTix.Strings.CPStrings, ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        Dim myGroupMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim myMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
        Try
            ' MyStrings is ByRef, so a Nothing list can be replaced by a new one that the caller
            ' sees.
            If MyStrings Is Nothing Then MyStrings = New GarroTix.Strings.CPStrings
            If MyMeasure.Level Is Nothing Then Exit Try
            If MyMeasure.Level.UserMeasureGroups Is Nothing Then Exit Try
            If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then Exit Try
            For Each myMeasureGroup In MyMeasure.Level.UserMeasureGroups
                If myMeasureGroup.Measures.Count > 0 Then
                    For Each myGroupMeasure In myMeasureGroup.Measures
                        ' The measure itself is skipped, so it is not defined twice.
                        If Not myGroupMeasure.UniqueName.Equals(MyMeasure.UniqueName) Then
                            If MyMeasure.WithMemberExpression.ToUpper.Contains(myGroupMeasure.UniqueName.ToUpper) = True Then
                                MyStrings.Add(myGroupMeasure.UniqueName)
                            End If
                        End If
                    Next
                End If
            Next
        Catch MyException As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds to MyMeasures every measure of the level's user measure groups whose UniqueName equals
    ''' MyUniqueName exactly and that has its own WithMemberExpression. The caller appends those
    ''' expressions to the WITH text.
    ''' </summary>
    Private Sub ExtractWithMeasures(ByRef MyUniqueName As String, ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure, ByRef MyMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures)
        Dim myGroupMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim myMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
        Try
            If MyMeasure.Level Is Nothing Then Exit Try
            If MyMeasure.Level.UserMeasureGroups Is Nothing Then Exit Try
            If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then Exit Try
            For Each myMeasureGroup In MyMeasure.Level.UserMeasureGroups
                If myMeasureGroup.Measures.Count > 0 Then
                    For Each myGroupMeasure In myMeasureGroup.Measures
                        If myGroupMeasure.UniqueName.Equals(MyUniqueName) = True AndAlso _
                        Not myGroupMeasure.WithMemberExpression = "" Then
                            MyMeasures.Add(myGroupMeasure, True)
                        End If
                    Next
                End If
            Next
        Catch MyException As Exception

        End Try
    End Sub
#End Region

#Region "BottomPanel Ok Cancel Buttons Ok Status"
    ''' <summary>
    ''' OK starts disabled, and the recursive overload enables it when any member node exists
    ''' anywhere below the root.
    ''' </summary>
    Private Sub SetButtonOkStatus()
        ButtonOk.Enabled = False
        ' Without a root node, OK stays disabled.
        If Not TreeViewControl.Nodes.Count > 0 Then Exit Sub
        Call SetButtonOkStatus(TreeViewControl.Nodes(0))
    End Sub
#End Region

#Region "TreeView Control Events"
    ''' <summary>
    ''' Restores the colours of the previously selected node and clears the selection. It then
    ''' selects the node under the pointer, if that node has a Tag, and reloads the editing
    ''' controls. A click on empty space leaves nothing selected and the controls disabled.
    ''' </summary>
    Private Sub OnTreeViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown
        TreeViewControl.SelectedNode = Nothing
        If Not mvarSelectedNode Is Nothing Then
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If
        Call SetCondition()
        Dim myNode As System.Windows.Forms.TreeNode
        myNode = NodeHitTest(e.X, e.Y)
        If myNode Is Nothing Then Exit Sub
        If myNode.Tag Is Nothing Then Exit Sub
        Call PaintSelectedNode(TreeViewControl)
        TreeViewControl.SelectedNode = myNode
        mvarSelectedNode = myNode
        Call SetCondition()
    End Sub
    ''' <summary>
    ''' Repaints the selected node in the unfocused style, so the selection stays visible while
    ''' another control, such as the value editor, has focus.
    ''' </summary>
    Private Sub TreeViewDimensions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewControl.LostFocus
        Call PaintSelectedNode(TreeViewControl)
    End Sub
    ''' <summary>
    ''' Returns the node only when the point is inside its Bounds; otherwise the result is Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode
        Dim myTreeNode As System.Windows.Forms.TreeNode
        Dim myPoint As System.Drawing.Point
        Dim myRectangle As System.Drawing.Rectangle

        myTreeNode = TreeViewControl.GetNodeAt(x, y)
        If Not myTreeNode Is Nothing Then
            myPoint = New System.Drawing.Point()
            myPoint.X = x
            myPoint.Y = y
            myRectangle = myTreeNode.Bounds()
            If myRectangle.Contains(myPoint) = True Then Return (myTreeNode)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Paints mvarSelectedNode by hand: system highlight colours while the tree has focus, and
    ''' yellow with the tree's fore colour otherwise.
    ''' </summary>
    Private Sub PaintSelectedNode(ByRef MyTreeView As System.Windows.Forms.TreeView)
        Dim myForeColor As System.Drawing.Color
        Dim myBackColor As System.Drawing.Color
        If MyTreeView.Focused = True Then
            myBackColor = System.Drawing.SystemColors.Highlight
            myForeColor = System.Drawing.SystemColors.HighlightText
        Else
            myBackColor = System.Drawing.Color.Yellow
            myForeColor = TreeViewControl.ForeColor
        End If
        If Not mvarSelectedNode Is Nothing Then
            mvarSelectedNode.BackColor = myBackColor
            mvarSelectedNode.ForeColor = myForeColor
        End If
    End Sub
#End Region

#Region "Group Control Events"
    ''' <summary>
    ''' Asks DialogSelectAnalysisIsolateMembers for a new set of members and adds them as a new
    ''' group under the selected root or group node. A group that so far held only members is split
    ''' first: its members are cloned into a subgroup, so it then contains two sibling groups.
    ''' Connectors and labels are then renormalised for the whole tree.
    ''' </summary>
    Private Sub ButtonAddGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddGroup.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        Dim myIsolateAnalysisRootNode As System.Windows.Forms.TreeNode
        Select Case True
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                myIsolateAnalysisRootNode = TreeViewControl.Nodes(0)
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                myIsolateAnalysisRootNode = TreeViewControl.Nodes(0)
        End Select
        ' For a member node no case matches and the root stays Nothing, so nothing happens;
        ' SetCondition already keeps the button disabled in that case.
        If myIsolateAnalysisRootNode Is Nothing Then Exit Sub
        If myIsolateAnalysisRootNode.Tag Is Nothing Then Exit Sub
        If Not myIsolateAnalysisRootNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis) Then Exit Sub
        Dim myIsolateAnalysis As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis = _
        CType(myIsolateAnalysisRootNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
        Dim Dialog As DialogSelectAnalysisIsolateMembers
        Dim myNewMeasureUniqueName As String
        Dim myNewIsolateAnalysisMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMembers
        Dim myIsolateAnalysisGroupNode As System.Windows.Forms.TreeNode
        Dim myIsolateAnalysisMemberNode As System.Windows.Forms.TreeNode
        Dim myIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
        Dim myIsolateAnalysisSubGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
        Dim myIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember

        myNewIsolateAnalysisMembers = Nothing
        myNewMeasureUniqueName = MeasureUniqueName
        ' The dialog gets the same member source and measure name as the list on page 0.
        Dialog = New DialogSelectAnalysisIsolateMembers(mvarMembers, myNewMeasureUniqueName)
        Dialog.ImageList16 = ImageList16
        Dialog.ImageList16Olap = ImageList16Olap
        Dialog.SetButtonIcons()
        Dialog.ShowDialog(Me)
        If Dialog.DialogOk = True Then myNewIsolateAnalysisMembers = Dialog.CPIsolateAnalysisMembers
        Dialog.Close()
        Dialog.Dispose()
        Dialog = Nothing
        If myNewIsolateAnalysisMembers Is Nothing Then Exit Sub
        If myNewIsolateAnalysisMembers.Count <= 0 Then Exit Sub
        ' The last new member ends the chain with BLANK, as in Next.
        myNewIsolateAnalysisMembers(myNewIsolateAnalysisMembers.Count - 1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK
        TreeViewControl.BeginUpdate()
        ' The new group node is added before the model is updated; the split branch below clears
        ' and rebuilds these child nodes.
        myIsolateAnalysisGroupNode = mvarSelectedNode.Nodes.Add("Group")
        myIsolateAnalysisGroup = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup()
        myIsolateAnalysisGroupNode.Tag = myIsolateAnalysisGroup
        For Each myIsolateAnalysisMember In myNewIsolateAnalysisMembers
            myIsolateAnalysisGroup.Members.Add(myIsolateAnalysisMember)
        Next
        For Each myIsolateAnalysisMember In myIsolateAnalysisGroup.Members
            myIsolateAnalysisMemberNode = myIsolateAnalysisGroupNode.Nodes.Add(myIsolateAnalysisMember.FriendlyName)
            myIsolateAnalysisMemberNode.ImageIndex = 33
            myIsolateAnalysisMemberNode.SelectedImageIndex = 33
            myIsolateAnalysisMemberNode.Tag = myIsolateAnalysisMember
        Next
        Select Case True
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis).Groups.Add(myIsolateAnalysisGroup)
            Case mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                ' Split case: for example, group G with members a and b and no subgroups, with c
                ' and d being added. G.Groups becomes [S(a', b'), N(c, d)], and G's children are
                ' rebuilt as two "Group" nodes. G.Members still holds a and b, but PrepareRowMdx
                ' takes the Groups branch once Groups is non-empty, so they stay out of the row
                ' condition.
                If CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Count = 0 AndAlso CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Members.Count > 0 Then
                    myIsolateAnalysisSubGroup = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup()
                    For Each myIsolateAnalysisMember In CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Members
                        myIsolateAnalysisSubGroup.Members.Add(myIsolateAnalysisMember.Clone)
                    Next
                    CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Add(myIsolateAnalysisSubGroup)
                    CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Add(myIsolateAnalysisGroup)
                    ' The node added above for the new group is discarded here; the rebuilt node
                    ' for it carries the same group object.
                    mvarSelectedNode.Nodes.Clear()
                    If CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Count > 0 Then
                        For Each myIsolateAnalysisSubGroup In CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups
                            ' Only subgroups that have members get a node.
                            If myIsolateAnalysisSubGroup.Members.Count > 0 Then
                                myIsolateAnalysisGroupNode = mvarSelectedNode.Nodes.Add("Group")
                                myIsolateAnalysisGroupNode.Tag = myIsolateAnalysisSubGroup
                                myIsolateAnalysisGroupNode.ImageIndex = 0
                                myIsolateAnalysisGroupNode.SelectedImageIndex = 0
                                For Each myIsolateAnalysisMember In myIsolateAnalysisSubGroup.Members
                                    myIsolateAnalysisMemberNode = myIsolateAnalysisGroupNode.Nodes.Add(myIsolateAnalysisMember.FriendlyName)
                                    myIsolateAnalysisMemberNode.ImageIndex = 33
                                    myIsolateAnalysisMemberNode.SelectedImageIndex = 33
                                    myIsolateAnalysisMemberNode.Tag = myIsolateAnalysisMember
                                Next
                            End If
                        Next
                    End If
                Else
                    ' For a group that already has subgroups or has no members, the new group is
                    ' simply appended.
                    CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Add(myIsolateAnalysisGroup)
                End If
        End Select
        mvarSelectedNode.ExpandAll()
        mvarSelectedNode.EnsureVisible()
        TreeViewControl.EndUpdate()
        ' The new group is last among its siblings, so CheckGroupNodes turns any earlier BLANK
        ' sibling into AND and gives the new group BLANK.
        Call CheckGroupNodes(myIsolateAnalysisRootNode)
        Call NameGroupNodes(myIsolateAnalysisRootNode)
        Call UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Removes the selected group from its parent's model and from the tree, selects the parent,
    ''' and renormalises connectors and labels. Only group nodes with a tagged parent are handled,
    ''' so the root itself cannot be removed.
    ''' </summary>
    Private Sub ButtonRemoveGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveGroup.Click
        Dim myIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
        Dim mySourceNode As System.Windows.Forms.TreeNode
        Try
            If mvarSelectedNode Is Nothing Then Exit Try
            If mvarSelectedNode.Tag Is Nothing Then Exit Try
            If Not mvarSelectedNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup) Then Exit Sub
            myIsolateAnalysisGroup = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
            If mvarSelectedNode.Parent Is Nothing Then Exit Sub
            If mvarSelectedNode.Parent.Tag Is Nothing Then Exit Sub
            Select Case True
                Case mvarSelectedNode.Parent.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                    ' The model removal matters for PrepareRowMdx, which tests a group's
                    ' Groups.Count to choose between nesting and the group's own MemberExpression.
                    CType(mvarSelectedNode.Parent.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis).Groups.Remove(myIsolateAnalysisGroup)
                Case mvarSelectedNode.Parent.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                    CType(mvarSelectedNode.Parent.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Remove(myIsolateAnalysisGroup)
            End Select
            ' The parent is captured before Remove detaches the node from the tree.
            mySourceNode = mvarSelectedNode.Parent
            TreeViewControl.BeginUpdate()
            mvarSelectedNode.Remove()
            mvarSelectedNode = Nothing
            mvarSelectedNode = mySourceNode
            TreeViewControl.SelectedNode = mySourceNode
            Call PaintSelectedNode(TreeViewControl)
            TreeViewControl.EndUpdate()
            ' Renormalising from the root can turn the new last sibling's connector into BLANK.
            ' Once no member nodes remain, UpdateButtonStatus disables OK.
            Call CheckGroupNodes(TreeViewControl.Nodes(0))
            Call NameGroupNodes(TreeViewControl.Nodes(0))
            Call UpdateButtonStatus()
        Catch MyException As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Normalises group connectors level by level. The group children of MyTreeNode are gathered,
    ''' recursing into each, and the chain is fixed so PrepareRowMdx never ends a level with a
    ''' connector. A single group gets BLANK. With several groups, every BLANK becomes AND and the
    ''' last becomes BLANK; for example, [BLANK, OR, BLANK] becomes [AND, OR, BLANK]. Member
    ''' connectors are not touched.
    ''' </summary>
    Private Sub CheckGroupNodes(ByVal MyTreeNode As System.Windows.Forms.TreeNode)
        Dim myGroups As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroups
        Dim myIndex1 As Integer
        Dim myNode As System.Windows.Forms.TreeNode
        myGroups = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroups
        For Each myNode In MyTreeNode.Nodes
            ' Only group tags are gathered; member nodes under a group are neither collected nor
            ' descended into.
            If (Not myNode.Tag Is Nothing) AndAlso myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup) = True Then
                myGroups.Add(CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup))
                If myNode.Nodes.Count > 0 Then
                    Call CheckGroupNodes(myNode)
                End If
            End If
        Next
        If myGroups.Count > 0 Then
            Select Case myGroups.Count
                Case 1
                    myGroups(0).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK
                Case Is > 1
                    For myIndex1 = 0 To myGroups.Count - 1
                        If myGroups(myIndex1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK Then
                            myGroups(myIndex1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                        End If
                    Next
                    myGroups(myGroups.Count - 1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Sets each group node's label from its connector, recursing into groups only; member nodes
    ''' keep their FriendlyName labels.
    ''' </summary>
    Private Sub NameGroupNodes(ByVal MyTreeNode As System.Windows.Forms.TreeNode)
        Dim myNode As System.Windows.Forms.TreeNode
        For Each myNode In MyTreeNode.Nodes
            If (Not myNode.Tag Is Nothing) AndAlso myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup) = True Then
                Select Case CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).ExpressionConnector
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                        myNode.Text = "Group , AND"
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_NOT
                        myNode.Text = "Group , AND NOT"
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.BLANK
                        myNode.Text = "Group"
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_
                        myNode.Text = "Group , OR"
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_NOT
                        myNode.Text = "Group , OR NOT"
                End Select
                If myNode.Nodes.Count > 0 Then
                    Call NameGroupNodes(myNode)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Depth-first search for any node tagged as a member. The first one found enables OK, and the
    ''' early check stops further work in later recursive calls.
    ''' </summary>
    Private Sub SetButtonOkStatus(ByVal MyTreeNode As System.Windows.Forms.TreeNode)
        Dim myNode As System.Windows.Forms.TreeNode
        If ButtonOk.Enabled = True Then Exit Sub
        For Each myNode In MyTreeNode.Nodes
            If (Not myNode.Tag Is Nothing) AndAlso myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember) = True Then
                ButtonOk.Enabled = True
                Exit Sub
            End If
            If myNode.Nodes.Count > 0 Then
                Call SetButtonOkStatus(myNode)
            End If
        Next
    End Sub
#End Region

#Region "Fill Create the Query Mdx Command"
    ''' <summary>
    ''' Builds the same OR chain of CurrentMember IS tests that OK builds from the CPStrings
    ''' overload, but writes it directly into MyMdx, visiting member nodes at any depth.
    ''' </summary>
    Private Sub PrepareColumnMdx(ByVal MyTreeNode As System.Windows.Forms.TreeNode, ByRef MyMdx As String)
        Dim myNode As System.Windows.Forms.TreeNode
        For Each myNode In MyTreeNode.Nodes
            If (Not myNode.Tag Is Nothing) AndAlso myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember) = True Then
                ' ' OR |' goes only between terms, so the first term has no leading OR.
                If Not MyMdx = "" Then MyMdx += " OR |"
                MyMdx += mvarHeirarchy.UniqueName & ".CurrentMember IS " & CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember).UniqueName
            End If
            If myNode.Nodes.Count > 0 Then
                Call PrepareColumnMdx(myNode, MyMdx)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Gathers the UniqueName of every member node at any depth, in tree order; OK turns the list
    ''' into the column condition.
    ''' </summary>
    Private Sub PrepareColumnMdx(ByVal MyTreeNode As System.Windows.Forms.TreeNode, ByRef MyItems As GarroTix.Strings.CPStrings)
        Dim myNode As System.Windows.Forms.TreeNode
        For Each myNode In MyTreeNode.Nodes
            If (Not myNode.Tag Is Nothing) AndAlso myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember) = True Then
                MyItems.Add(CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember).UniqueName)
            End If
            If myNode.Nodes.Count > 0 Then
                Call PrepareColumnMdx(myNode, MyItems)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds the row condition from group nodes. A group with subgroups wraps its children's text
    ''' as "(|...)|", a group with only members contributes its MemberExpression, and each group is
    ''' followed by its connector. For example, sibling groups G1 (OR) and G2 (BLANK) with
    ''' expressions E1 and E2 give "E1 OR |E2"; inside a BLANK parent group this becomes "(|E1 OR
    ''' |E2)|".
    ''' </summary>
    Private Sub PrepareRowMdx(ByVal MyTreeNode As System.Windows.Forms.TreeNode, ByRef MyMdx As String)
        Dim myNode As System.Windows.Forms.TreeNode
        Dim myIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup
        For Each myNode In MyTreeNode.Nodes
            If (Not myNode.Tag Is Nothing) AndAlso myNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup) = True Then
                myIsolateAnalysisGroup = CType(myNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                ' A group node without children adds no text but still adds its connector.
                If myNode.Nodes.Count > 0 Then
                    If myIsolateAnalysisGroup.Groups.Count > 0 Then
                        MyMdx += "(|"
                        Call PrepareRowMdx(myNode, MyMdx)
                        MyMdx += ")|"
                    ElseIf myIsolateAnalysisGroup.Members.Count > 0 Then
                        ' The group computes MemberExpression from its own members; that text is
                        ' not built here.
                        MyMdx += (myIsolateAnalysisGroup.MemberExpression)
                    End If
                End If
                ' BLANK adds nothing, which is why CheckGroupNodes gives the last sibling BLANK.
                Select Case myIsolateAnalysisGroup.ExpressionConnector
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_
                        MyMdx += " AND |"
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AND_NOT
                        MyMdx += " AND NOT |"
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_
                        MyMdx += " OR |"
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OR_NOT
                        MyMdx += " OR NOT |"
                End Select
            End If
        Next
    End Sub
#End Region

End Class
End Namespace
