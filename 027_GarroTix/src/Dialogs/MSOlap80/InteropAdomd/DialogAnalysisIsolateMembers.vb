' Narrows an existing OLAP query to chosen members of one hierarchy and produces a new MDX command
' from it, through a two-page dialog. On first activation, the members supplied through Members
' fill a checked list and a measure is preselected. Next turns the checked items into a tree: the
' root carries a CPIsolateAnalysis, group nodes carry CPIsolateAnalysisGroup objects and leaves
' carry CPIsolateAnalysisMember objects. The radio buttons, value box and group buttons edit
' whatever object is tagged on mvarSelectedNode, and CheckGroupNodes and NameGroupNodes keep group
' connectors, images and captions consistent after each tree change. OK walks the tree to filter
' the query's axis sets, adds calculated-measure definitions, and leaves the pipe-separated
' command in MdxCommand, with DialogOk set only when that command is not empty.
#Region "System namespaces"
Imports System.IO
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Reflection 'get access to resources in exeutable..
#End Region 'System namespaces

#Region "Project namespaces"
Imports GarroTix.Common.AlphaImagelist
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Constants
#End Region 'Project namespaces

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Its OK, Cancel and Help handlers override the DialogPopupBaseTab ones. The caller reads the
''' result from MdxCommand, and mvarDialogOk records whether the dialog was accepted.
''' </summary>
Public Class DialogAnalysisIsolateMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseTab

#Region "Declarations"
    ''' <summary>
    ''' Hierarchy whose members are isolated. Its UniqueName prefixes every CurrentMember test in
    ''' the column filter, and the Cube property reads through it, so it must not be Nothing when
    ''' those run.
    ''' </summary>
    Private mvarHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

    ''' <summary>
    ''' List item last clicked or toggled. UpdateButtonStatus re-selects it after refreshing the
    ''' buttons, so the highlight survives a check change.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem

    ''' <summary>
    ''' Result of OnButtonOkClick: MDX tokens joined with | separators and passed through
    ''' OptimizeMdxCommand. It stays empty if OK could not build a command.
    ''' </summary>
    Private mvarMdxCommand As String

    ''' <summary>
    ''' While True, OnListViewControlItemChecked ignores events. It is raised around list population
    ''' and check-all or uncheck-all, so a bulk change triggers one status update instead of one per
    ''' item.
    ''' </summary>
    Private mvarFirstPass As Boolean

    ''' <summary>
    ''' Text placed after WITH in the generated command. OnButtonOkClick appends calculated-measure
    ''' definitions to whatever a caller put here.
    ''' </summary>
    Private mvarWithMemberExpression As String

    ''' <summary>
    ''' One-shot flag, cleared on the first Activated event so the list is filled only once, even
    ''' though Activated fires again when a child dialog such as the measure picker closes.
    ''' </summary>
    Private mvarPrepare As Boolean

    ''' <summary>
    ''' Holds either QueryTableParserMembers or QueryAdomdCellMembers. The parameterless
    ''' InitailiseControlState compares the exact runtime type, so any other type leaves the list
    ''' empty.
    ''' </summary>
    Private mvarMembers As Object

    Private mvarQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult

    ''' <summary>
    ''' Either a Server.Measure or a QueryMeasure. MeasureUniqueName and OnButtonOkClick branch on
    ''' which one it is, and Next stays disabled while it is Nothing.
    ''' </summary>
    Private mvarMeasure As Object

    ''' <summary>
    ''' Tree node whose Tag the editors act on. Every connector, operator, value and group handler
    ''' returns early when it is Nothing.
    ''' </summary>
    Private mvarSelectedNode As TreeNode
#End Region 'Declarations

#Region "Constructors"
    ''' <summary>
    ''' Stores the query result and hierarchy without loading any members. The list is filled later
    ''' in OnMeActivated, so Members has to be assigned between construction and showing the dialog.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult, ByRef MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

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

        ' With the tab headers hidden, pages change only through Next and Back, so page 1 cannot
        ' be reached before OnButtonNext has built the tree.
        Me.TabControlMain.HideTabs = True
        Me.TabControlMain.SelectedPageIndex = 0

        ' Localized texts are set inside a Try so a missing resource cannot abort construction.
        ' PrepareHeaderIcons comes last, so a failure while loading the icon does not skip any
        ' caption.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_ANALYSIS
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_SHOW_ME

            Me.GBReferenceDimension.Text = My.Resources.CubePlayerLocalization.ELEMENT_REFERENCE_DIMENSION
            Me.GBMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_MEASURE
            Me.GBConnector.Text = My.Resources.CubePlayerLocalization.ELEMENT_CONNECTOR
            Me.GBOperator.Text = My.Resources.CubePlayerLocalization.ELEMENT_OPERATOR
            Me.GBValue.Text = My.Resources.CubePlayerLocalization.ELEMENT_VALUE
            Me.ChkFilterColumnAxis.Text = My.Resources.CubePlayerLocalization.ELEMENT_FILTER_COLUMNS

            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.ButtonBack.Text = My.Resources.CubePlayerLocalization.MENU_BACK
            Me.ButtonNext.Text = My.Resources.CubePlayerLocalization.MENU_NEXT

            Me.ButtonSelectMeasure.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT

            Me.ButtonAddGroup.Text = My.Resources.CubePlayerLocalization.ELEMENT_ADD_GROUP
            Me.ButtonRemoveGroup.Text = My.Resources.CubePlayerLocalization.ELEMENT_REMOVE_GROUP

            Me.TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            Me.TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL

            PrepareHeaderIcons()
        Catch ex As Exception

        End Try
        ' Called outside the Try so theme colours are applied even if localization or the icon
        ' failed.
        Me.InitColors()
    End Sub
#End Region 'Constructors

#Region "General routine"
    ''' <summary>
    ''' Chooses VisualStyle and panel colours by the exact type of the current ToolStripManager
    ''' renderer. A renderer of any other type, including a subclass of one listed, falls to Case
    ''' Else.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = CType(3, C1.Win.C1Ribbon.VisualStyle)
                ' The Dark renderer also greys the top and bottom panels and lightens the two
                ' inner panels, while Light below uses light grey panels with dark top-panel text.
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = CType(3, C1.Win.C1Ribbon.VisualStyle)
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                    Me.Panel1.BackColor = Color.FromArgb(222, 222, 222)
                    Me.Panel2.BackColor = Color.FromArgb(222, 222, 222)
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = CType(5, C1.Win.C1Ribbon.VisualStyle)
                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                    Me.Panel1.BackColor = Color.FromArgb(232, 232, 232)
                    Me.Panel2.BackColor = Color.FromArgb(232, 232, 232)
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = CType(4, C1.Win.C1Ribbon.VisualStyle)
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = CType(5, C1.Win.C1Ribbon.VisualStyle)
                Case Else
                    Me.VisualStyle = CType(4, C1.Win.C1Ribbon.VisualStyle)
            End Select
            ' Runs after every branch, so the form background ends white whichever theme matched.
            ' The Catch does the same if reading the renderer fails.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ImageList32 with a single 32-bit, 32x32 image taken from the embedded
    ''' AnalysisShow32.ico resource and shows it in the top panel.
    ''' </summary>
    Private Sub PrepareHeaderIcons()
        ' Clearing first makes the icon added below index 0, which the last line reads.
        Me.ImageList32.Images.Clear()
        Me.ImageList32.ColorDepth = ColorDepth.Depth32Bit
        Me.ImageList32.ImageSize = New System.Drawing.Size(32, 32)

        Dim thisAssembly As [Assembly] = System.Reflection.Assembly.GetExecutingAssembly()
        ' GetManifestResourceStream returns Nothing for an unknown resource name. Creating the
        ' Icon then throws, and the constructor's Catch absorbs it.
        Dim Strm As IO.Stream = thisAssembly.GetManifestResourceStream("AnalysisShow32.ico")
        Dim Icon32 As New Icon(Strm)
        AddFromImage(Icon32, ImageList32)
        Icon32.Dispose()
        Strm.Dispose()
        Me.PanelTop.Image = Me.ImageList32.Images(0)

    End Sub

    ''' <summary>
    ''' Fills ListViewControl from mvarMembers, tagging each item with its source member, then
    ''' checks every item. Parser members whose Member is Nothing are skipped; OnButtonNext would
    ''' ignore them anyway. Any exception is swallowed, but the flag and cursor are restored after
    ''' the Try either way.
    ''' </summary>
    Private Sub InitailiseControlState()
        Dim CurrentListItem As ListViewItem

        Dim CurrentQueryTableParserMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember

        Dim CurrentQueryTableParserMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers

        Dim CurrentListViewItem As ListViewItem

        Dim CurrentAdomdServerMember As Microsoft.AnalysisServices.AdomdClient.Member

        Dim CurrentQueryAdomdCellMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers

        Me.Cursor = Cursors.WaitCursor

        ' Raised so the ItemChecked events caused by adding and checking items are ignored.
        mvarFirstPass = True

        Try
            If (mvarMembers Is Nothing) Then
                Exit Try
            End If

            Me.ListViewControl.SmallImageList = Me.ImageList16Olap

            ' Select Case True matches the exact runtime type. A collection of another type adds
            ' nothing but still reaches the check-all call below.
            Select Case True
                Case mvarMembers.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)

                    CurrentQueryTableParserMembers = mvarMembers

                    If (CurrentQueryTableParserMembers Is Nothing) Then
                        Exit Try
                    End If

                    If (CurrentQueryTableParserMembers.Count <= 0) Then
                        Exit Try
                    End If

                    Me.ListViewControl.BeginUpdate()

                    For Each CurrentQueryTableParserMember In CurrentQueryTableParserMembers
                        If (CurrentQueryTableParserMember.Member Is Nothing) Then
                            Continue For
                        End If

                        CurrentListItem = Me.ListViewControl.Items.Add(CurrentQueryTableParserMember.Caption)

                        ' Every item uses image 33 from ImageList16Olap, the same index later
                        ' given to member leaves in the tree.
                        CurrentListItem.ImageIndex = 33

                        CurrentListItem.Tag = CurrentQueryTableParserMember

                    Next CurrentQueryTableParserMember

                    Me.ListViewControl.EndUpdate()


                ' ADOMD members need no Member check because the items are tagged with the client
                ' Member objects themselves.
                Case mvarMembers.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
                    CurrentQueryAdomdCellMembers = mvarMembers

                    If (CurrentQueryAdomdCellMembers Is Nothing) Then
                        Exit Try
                    End If

                    If (CurrentQueryAdomdCellMembers.Count <= 0) Then
                        Exit Try
                    End If


                    Me.ListViewControl.BeginUpdate()

                    For Each CurrentAdomdServerMember In CurrentQueryAdomdCellMembers
                        CurrentListItem = Me.ListViewControl.Items.Add(CurrentAdomdServerMember.Caption)

                        CurrentListItem.ImageIndex = 33

                        CurrentListItem.Tag = CurrentAdomdServerMember

                    Next CurrentAdomdServerMember

                    Me.ListViewControl.EndUpdate()
            End Select

            ' Checks all items, so by default every member is isolated. OnTSCheckAll also runs
            ' UpdateButtonStatus once at the end.
            Call OnTSCheckAll(Nothing, EventArgs.Empty)

        Catch ex As Exception


        End Try

        ' Cleared again here because an exception before OnTSCheckAll would otherwise leave the
        ' flag True and silence every later check change.
        mvarFirstPass = False

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Fills the list from a QueryTableParserMembers collection, with icons that mark member kind.
    ''' On a measure hierarchy the icon is 30, or 31 for a measure whose cube entry has a
    ''' MemberExpression or that the cube's Measures does not contain. If Measures is Nothing or
    ''' empty, all items stay 30. On other hierarchies the icon is 33, or 34 for a member found
    ''' among the hierarchy's local calculated members.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
        Dim CurrentListItem As ListViewItem

        Dim CurrentQueryTableParserMember As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember

        Dim CurrentMeasuresServer As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures

        Dim CurrentLocalCalculatedMembersServer As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers

        Me.Cursor = Cursors.WaitCursor

        mvarFirstPass = True


        Try

            If (MyMembers Is Nothing) Then
                Exit Try
            End If

            If (MyMembers.Count <= 0) Then
                Exit Try
            End If

            Me.ListViewControl.SmallImageList = Me.ImageList16Olap

            ' A Nothing hierarchy throws at this line, and the Catch then leaves the list empty.
            Select Case Me.Heirarchy.IsMeasureHierarchy
                Case True
                    CurrentMeasuresServer = Me.Cube.Measures

                    For Each CurrentQueryTableParserMember In MyMembers
                        CurrentListItem = Me.ListViewControl.Items.Add(CurrentQueryTableParserMember.Caption)

                        CurrentListItem.ImageIndex = 30

                        If (Not CurrentMeasuresServer Is Nothing) AndAlso (CurrentMeasuresServer.Count > 0) Then
                            ' Example: a member that ItemByUniqueName cannot find gets 31, while
                            ' one that is found but has an empty MemberExpression keeps 30.
                            If (Not (CurrentMeasuresServer.ItemByUniqueName(CurrentQueryTableParserMember.UniqueName) Is Nothing)) Then
                                If (CurrentMeasuresServer.ItemByUniqueName(CurrentQueryTableParserMember.UniqueName).MemberExpression <> "") Then
                                    CurrentListItem.ImageIndex = 31
                                End If
                            Else
                                CurrentListItem.ImageIndex = 31
                            End If
                        End If

                        CurrentListItem.Tag = CurrentQueryTableParserMember
                    Next CurrentQueryTableParserMember
                Case Else

                    CurrentLocalCalculatedMembersServer = Nothing

                    ' Local calculated members are fetched only when the hierarchy reports them
                    ' available. Otherwise the collection stays Nothing and every item keeps image
                    ' 33.
                    If (Me.Heirarchy.IsLocalCalculatedMembersAvailable = True) Then
                        CurrentLocalCalculatedMembersServer = Me.Heirarchy.GetLocalCalculatedMembers()
                    End If

                    For Each CurrentQueryTableParserMember In MyMembers
                        CurrentListItem = Me.ListViewControl.Items.Add(CurrentQueryTableParserMember.Caption)

                        CurrentListItem.ImageIndex = 33

                        If (Not CurrentLocalCalculatedMembersServer Is Nothing) AndAlso (CurrentLocalCalculatedMembersServer.Count > 0) Then
                            If (Not (CurrentLocalCalculatedMembersServer.ItembyUniqueName(CurrentQueryTableParserMember.UniqueName) Is Nothing)) Then
                                CurrentListItem.ImageIndex = 34
                            End If
                        End If

                        CurrentListItem.Tag = CurrentQueryTableParserMember
                    Next CurrentQueryTableParserMember

            End Select

            Call OnTSCheckAll(Nothing, EventArgs.Empty)

        Catch ex As Exception

        End Try

        mvarFirstPass = False

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Same icon rules as the QueryTableParserMembers overload, applied to ADOMD client Member
    ''' objects, which become the item tags.
    ''' </summary>
    Private Sub InitailiseControlState(ByRef MyMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryAdomdCellMembers)
        Dim CurrentListItem As ListViewItem

        Dim CurrentAdomdServerMember As Microsoft.AnalysisServices.AdomdClient.Member

        Dim CurrentMeasuresServer As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures

        Dim CurrentLocalCalculatedMembersServer As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers

        Me.Cursor = Cursors.WaitCursor

        mvarFirstPass = True


        Try

            If (MyMembers Is Nothing) Then
                Exit Try
            End If

            If (MyMembers.Count <= 0) Then
                Exit Try
            End If

            Me.ListViewControl.SmallImageList = Me.ImageList16Olap

            Select Case Me.Heirarchy.IsMeasureHierarchy
                Case True
                    CurrentMeasuresServer = Me.Cube.Measures

                    For Each CurrentAdomdServerMember In MyMembers
                        CurrentListItem = Me.ListViewControl.Items.Add(CurrentAdomdServerMember.Caption)

                        CurrentListItem.ImageIndex = 30

                        If (Not CurrentMeasuresServer Is Nothing) AndAlso (CurrentMeasuresServer.Count > 0) Then
                            If (Not (CurrentMeasuresServer.ItemByUniqueName(CurrentAdomdServerMember.UniqueName) Is Nothing)) Then
                                If (CurrentMeasuresServer.ItemByUniqueName(CurrentAdomdServerMember.UniqueName).MemberExpression <> "") Then
                                    CurrentListItem.ImageIndex = 31
                                End If
                            Else
                                CurrentListItem.ImageIndex = 31
                            End If
                        End If

                        CurrentListItem.Tag = CurrentAdomdServerMember
                    Next CurrentAdomdServerMember
                Case Else

                    CurrentLocalCalculatedMembersServer = Nothing

                    If (Me.Heirarchy.IsLocalCalculatedMembersAvailable = True) Then
                        CurrentLocalCalculatedMembersServer = Me.Heirarchy.GetLocalCalculatedMembers()
                    End If

                    For Each CurrentAdomdServerMember In MyMembers
                        CurrentListItem = Me.ListViewControl.Items.Add(CurrentAdomdServerMember.Caption)

                        CurrentListItem.ImageIndex = 33

                        If (Not CurrentLocalCalculatedMembersServer Is Nothing) AndAlso (CurrentLocalCalculatedMembersServer.Count > 0) Then
                            If (Not (CurrentLocalCalculatedMembersServer.ItembyUniqueName(CurrentAdomdServerMember.UniqueName) Is Nothing)) Then
                                CurrentListItem.ImageIndex = 34
                            End If
                        End If

                        CurrentListItem.Tag = CurrentAdomdServerMember
                    Next CurrentAdomdServerMember
            End Select

            Call OnTSCheckAll(Nothing, EventArgs.Empty)

        Catch ex As Exception

        End Try

        mvarFirstPass = False

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Recomputes which buttons are enabled from the list and the current page. Everything is
    ''' disabled first, so an empty list leaves check-all, uncheck-all, Next, Back and OK all off.
    ''' Exceptions are swallowed, leaving the buttons in whatever state they had reached.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim SelectedIndex As Integer

        Dim CurrentListViewItem As ListViewItem

        Try
            Me.TSCheckAll.Enabled = False
            Me.TSUncheckAll.Enabled = False

            Me.ButtonOk.Enabled = False
            Me.ButtonNext.Enabled = False
            Me.ButtonBack.Enabled = False

            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Try
            End If

            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Try
            End If

            Me.TSCheckAll.Enabled = (Me.ListViewControl.Items.Count > 0)
            Me.TSUncheckAll.Enabled = (Me.ListViewControl.Items.Count > 0)

            SelectedIndex = 0

            ' SelectedIndex only records whether any item is checked. The loop stops at the first
            ' checked item, so the value is 0 or 1.
            For Each CurrentListViewItem In Me.ListViewControl.Items
                If (CurrentListViewItem.Checked = True) Then
                    SelectedIndex += 1
                    Exit For
                End If
            Next CurrentListViewItem

            Select Case Me.TabControlMain.SelectedPageIndex
                ' Page 0: Next needs at least one checked member and a chosen measure, because the
                ' isolate members are built with the measure's unique name.
                Case 0
                    Me.ButtonNext.Enabled = ((SelectedIndex > 0) AndAlso (Not (mvarMeasure Is Nothing)))
                ' Page 1: Back is always available, and OK depends on the tree still holding at
                ' least one member node.
                Case 1
                    Me.ButtonBack.Enabled = True
                    Call SetButtonOkStatus()
            End Select

            ' Re-selects the remembered item. The list's own selection is cleared first, so only
            ' that item is highlighted.
            If (Not mvarSelectedListItem Is Nothing) Then
                Me.ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If


        Catch ex As Exception

        End Try
    End Sub
#End Region 'General routine

#Region "Properties"
    ''' <summary>
    ''' Set by the caller before the dialog is first activated. It is also passed to
    ''' DialogSelectAnalysisIsolateMembers when a group is added.
    ''' </summary>
    Public Property Members() As Object
        Get
            Return mvarMembers
        End Get

        Set(ByVal value As Object)
            mvarMembers = value
        End Set
    End Property

    Public ReadOnly Property Heirarchy() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property

    ''' <summary>
    ''' Reads through mvarHeirarchy, so it throws NullReferenceException if the hierarchy is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            Return mvarHeirarchy.Cube
        End Get
    End Property

    ''' <summary>
    ''' Empty until OnButtonOkClick succeeds. The command is built from tokens joined with | and is
    ''' then passed through OptimizeMdxCommand.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

    ''' <summary>
    ''' Anything a caller sets here lands in the WITH section. OnButtonOkClick appends to it rather
    ''' than replacing it.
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
    ''' Returns UniqueName for a cube Measure or MeasureName for a QueryMeasure, chosen by exact
    ''' runtime type. Nothing or any other type gives an empty string. Next and Add Group pass this
    ''' value to each CPIsolateAnalysisMember they create.
    ''' </summary>
    Public ReadOnly Property MeasureUniqueName() As String
        Get
            If (Not mvarMeasure Is Nothing) Then

                Select Case True
                    Case mvarMeasure.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                        Return CType(mvarMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
                    Case mvarMeasure.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                        Return CType(mvarMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureName
                End Select
            End If
            Return ""
        End Get
    End Property


#End Region 'Properties

#Region "Listview Control"
    ''' <summary>
    ''' Ignored during bulk updates. Otherwise it remembers the toggled item so UpdateButtonStatus
    ''' can re-select it.
    ''' </summary>
    Private Sub OnListViewControlItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        If (mvarFirstPass = True) Then
            Exit Sub
        End If

        mvarSelectedListItem = Nothing

        If (Not e.Item Is Nothing) Then
            mvarSelectedListItem = e.Item
        End If

        Call UpdateButtonStatus()
    End Sub

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the single column at 95% of the control width; for example, a 400-pixel list
            ' gives a 380-pixel column. Dividing by 1 leaves the value unchanged. Errors, such as
            ' a list with no columns, are swallowed.
            Me.ListViewControl.Columns(0).Width = CType(Me.ListViewControl.Width * 0.95 / 1, Integer)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the buttons before and after the hit test, so clicking empty space clears the
    ''' remembered item and the re-selection it drives.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        mvarSelectedListItem = Nothing

        Call UpdateButtonStatus()

        If (Me.ListViewControl.Items Is Nothing) Then
            Exit Sub
        End If

        If (Me.ListViewControl.Items.Count <= 0) Then
            Exit Sub
        End If

        mvarSelectedListItem = ListHitTest(e.X, e.Y)

        If (mvarSelectedListItem Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedListItem.Tag Is Nothing) Then
            Exit Sub
        End If

        Call UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Returns the item under the point only when the point lies inside that item's Bounds;
    ''' otherwise it returns Nothing.
    ''' </summary>
    Private Function ListHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
        Dim CurrentListViewItem As ListViewItem

        Dim CurrentPoint As Point

        Dim CurrentRectangle As Rectangle

        CurrentListViewItem = Me.ListViewControl.GetItemAt(x, y)

        If Not CurrentListViewItem Is Nothing Then
            CurrentPoint = New Point
            CurrentPoint.X = x
            CurrentPoint.Y = y
            CurrentRectangle = CurrentListViewItem.Bounds
            If CurrentRectangle.Contains(CurrentPoint) Then
                Return CurrentListViewItem
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Checks every list item. The flag raised around the loop makes the per-item ItemChecked
    ''' events do nothing, so UpdateButtonStatus runs once at the end. InitailiseControlState also
    ''' calls it, with Nothing arguments.
    ''' </summary>
    Private Sub OnTSCheckAll(ByVal sender As Object, ByVal e As EventArgs) Handles TSCheckAll.Click
        Dim CurrentListViewItem As ListViewItem

        Dim MyException As Exception
        Try
            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Try
            End If

            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Try
            End If

            ' Raised only after the empty checks, so an empty list goes straight to the status
            ' update.
            mvarFirstPass = True
            Me.ListViewControl.BeginUpdate()

            For Each CurrentListViewItem In Me.ListViewControl.Items
                CurrentListViewItem.Checked = True
            Next CurrentListViewItem

            Me.ListViewControl.EndUpdate()

            mvarFirstPass = False

        Catch ex As Exception
            MyException = ex
        End Try

        ' Cleared again outside the Try so an exception in the loop cannot leave check events
        ' suppressed. A caller that had raised the flag therefore finds it cleared on return.
        mvarFirstPass = False

        Call UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Mirror of OnTSCheckAll that unchecks every item. Afterwards Next is disabled, because no
    ''' item is checked.
    ''' </summary>
    Private Sub OnTSUncheckAll(ByVal sender As Object, ByVal e As EventArgs) Handles TSUncheckAll.Click
        Dim CurrentListViewItem As ListViewItem

        Dim MyException As Exception

        Try
            If (Me.ListViewControl.Items Is Nothing) Then
                Exit Try
            End If

            If (Me.ListViewControl.Items.Count <= 0) Then
                Exit Try
            End If

            mvarFirstPass = True

            Me.ListViewControl.BeginUpdate()

            For Each CurrentListViewItem In Me.ListViewControl.Items
                CurrentListViewItem.Checked = False
            Next CurrentListViewItem


            Me.ListViewControl.EndUpdate()

            mvarFirstPass = False


        Catch ex As Exception
            MyException = ex
        End Try

        mvarFirstPass = False

        Call UpdateButtonStatus()
    End Sub
#End Region 'Listview Control

#Region "Panel Top"
    ''' <summary>
    ''' Marks the dialog as not accepted and hides it. MdxCommand is not touched.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Opens the help topic in the language matching the localization culture. hr-HR, de-DE, es-ES
    ''' and fr-FR get their own language; an empty name, any other culture or a Nothing culture fall
    ''' back to English. Help errors are swallowed.
    ''' </summary>
    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If Not (My.Resources.CubePlayerLocalization.Culture Is Nothing) Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString()

                    Case "hr-HR"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.CubePlayerAnalysisIsolateMembers, LanguageEnum.Croatian)

                    Case "de-DE"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.CubePlayerAnalysisIsolateMembers, LanguageEnum.German)

                    Case "es-ES"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.CubePlayerAnalysisIsolateMembers, LanguageEnum.Spanish)

                    Case "fr-FR"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.CubePlayerAnalysisIsolateMembers, LanguageEnum.French)

                    Case ""
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.CubePlayerAnalysisIsolateMembers, LanguageEnum.English)

                    Case Else
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.CubePlayerAnalysisIsolateMembers, LanguageEnum.English)
                End Select
            Else
                HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.CubePlayerAnalysisIsolateMembers, LanguageEnum.English)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the final MDX command. Axis 0 takes the set of QueryAxisObjects(0) and axis 1 that of
    ''' QueryAxisObjects(1). The tree supplies a column filter and a row filter, calculated-measure
    ''' definitions go into WITH, and the SELECT, FROM and WHERE parts are appended in order before
    ''' OptimizeMdxCommand runs. Any failure leaves MdxCommand empty, which the closing assignment
    ''' turns into DialogOk False.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim CurrentTreeNode As TreeNode

        Dim CurrentQueryAxisMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measures

        Dim CurrentMeasureUniqueName As String

        Dim DefaultRowHeirarchySet As String

        Dim DefaultDrillDimensionPropertiesHeirarchySet As String

        Dim DrillRowHeirarchySet As String

        Dim DrillDimensionPropertiesHeirarchySet As String

        Dim CurrentCount As Integer

        Dim CurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        Dim CurrentFilters As GarroTix.Strings.CPStrings

        Dim CurrentFilter As String

        Dim ColumnMdx As String

        Dim CurrentMeasureValue As String

        Dim CurrentMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures

        Dim CurrentColumnIndex As Integer

        Dim CurrentMeasure2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        Dim CurrentMdxColumnHeirarchySet As String

        Dim CurrentMdxColumnDimensionPropertiesHeirarchySet As String

        Dim CurrentMdxRowHeirarchySet As String

        Dim CurrentMdxFilters As GarroTix.Strings.CPStrings

        Dim CurrentMdxMeasure1 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        Dim CurrentMdxMeasure1Items As GarroTix.Strings.CPStrings

        Dim CurrentMdxMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures

        Dim CurrentMdxFilter As String

        Dim CurrentMdxRowDimensionPropertiesHeirarchySet As String

        Dim MyException As Exception

        Try
            ' Reset first, so an early exit or failure cannot leave a command from an earlier
            ' call.
            mvarMdxCommand = ""

            If (Me.QueryTableResult Is Nothing) Then
                Exit Try
            End If

            If (Me.QueryTableResult.SelectedCube Is Nothing) Then
                Exit Try
            End If

            If (Me.QueryTableResult.CellSet Is Nothing) Then
                Exit Try
            End If


            DefaultRowHeirarchySet = ""
            DefaultDrillDimensionPropertiesHeirarchySet = ""

            DrillRowHeirarchySet = ""
            DrillDimensionPropertiesHeirarchySet = ""

            ' Each axis contributes its set without dimension properties, plus a separate
            ' DIMENSION PROPERTIES list, so a FILTER can wrap the set and the properties can be
            ' reattached after it.
            If (Me.QueryTableResult.QueryAxisObjects.Count > 0) Then
                DefaultRowHeirarchySet = Me.QueryTableResult.QueryAxisObjects(0).NoDimensionPropertiesString
                DefaultDrillDimensionPropertiesHeirarchySet += Me.QueryTableResult.QueryAxisObjects(0).DimensionPropertiesString(True)
            End If

            If (Me.QueryTableResult.QueryAxisObjects.Count > 1) Then
                DrillRowHeirarchySet = Me.QueryTableResult.QueryAxisObjects(1).NoDimensionPropertiesString
                DrillDimensionPropertiesHeirarchySet += Me.QueryTableResult.QueryAxisObjects(1).DimensionPropertiesString(True)
            End If

            ' Without an axis-0 set there is nothing to select, so no command is built and
            ' DialogOk ends False.
            If (DefaultRowHeirarchySet = "") Then
                Exit Try
            End If

            CurrentMdxFilter = ""

            CurrentMdxFilters = New GarroTix.Strings.CPStrings

            ' Only when ChkFilterColumnAxis is checked: every member in the tree, at any depth,
            ' becomes a CurrentMember IS test joined with OR. Example with hierarchy [H] and
            ' members [A] and [B]: [H].CurrentMember IS [A] OR |[H].CurrentMember IS [B].
            If (Me.TreeViewControl.Nodes.Count > 0) AndAlso (Me.ChkFilterColumnAxis.Checked = True) Then
                PrepareColumnMdx(Me.TreeViewControl.Nodes(0), CurrentMdxFilters)

                If (CurrentMdxFilters.Count > 0) Then
                    For Each CurrentMeasureValue In CurrentMdxFilters
                        If (CurrentMdxFilter <> "") Then
                            CurrentMdxFilter = CurrentMdxFilter & " OR |"
                        End If

                        CurrentMdxFilter = CurrentMdxFilter & Me.Heirarchy.UniqueName & ".CurrentMember IS " & CurrentMeasureValue
                    Next CurrentMeasureValue
                End If
            End If

            If (CurrentMdxFilter <> "") Then
                ' Wraps the axis-0 set, for example FILTER (|set|,[H].CurrentMember IS [A]|)|, so
                ' only tuples whose current member of the hierarchy is an isolated member remain.
                DefaultRowHeirarchySet = "FILTER (|" & DefaultRowHeirarchySet & "|," & CurrentMdxFilter & "|)|"
            End If


            ' Reused for the row condition, which comes from the groups' expressions and
            ' connectors rather than a plain OR list.
            CurrentMdxFilter = ""

            If (Me.TreeViewControl.Nodes.Count > 0) Then
                PrepareRowMdx(Me.TreeViewControl.Nodes(0), CurrentMdxFilter)
            End If

            ' The row filter applies only when the query has a second axis. With a single axis the
            ' tree's group conditions are dropped.
            If (CurrentMdxFilter <> "") AndAlso (DrillRowHeirarchySet <> "") Then
                DrillRowHeirarchySet = "FILTER (|" & DrillRowHeirarchySet & "|," & CurrentMdxFilter & "|)|"
            End If

            If (Not (Me.mvarMeasure Is Nothing)) Then

                ' WITH definitions are gathered only for a cube Measure; a QueryMeasure adds
                ' nothing here.
                If (Me.mvarMeasure.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)) Then

                    CurrentMeasure = mvarMeasure

                    ' A calculated measure brings its own WITH MEMBER text plus the definitions of
                    ' other measures its expression names directly. Measures referenced only
                    ' inside those added definitions are not looked up.
                    If (CurrentMeasure.WithMemberExpression <> "") AndAlso (CurrentMeasure.MeasureScope = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.CalculatedMeasure) Then
                        mvarWithMemberExpression += CurrentMeasure.WithMemberExpression

                        CurrentFilters = New GarroTix.Strings.CPStrings

                        ExtractAdditionMeasures(CurrentFilters, CurrentMeasure)

                        If (CurrentFilters.Count() > 0) Then
                            CurrentMeasures = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures

                            For CurrentCount = 0 To CurrentFilters.Count() - 1
                                Call ExtractWithMeasures(CurrentFilters.Item(CurrentCount), CurrentMeasure, CurrentMeasures)
                            Next CurrentCount

                            ' Each referenced definition is appended followed by a | separator.
                            If (CurrentMeasures.Count() > 0) Then
                                For CurrentCount = 0 To CurrentMeasures.Count() - 1
                                    If (CurrentMeasures.Item(CurrentCount).WithMemberExpression <> "") Then
                                        mvarWithMemberExpression = mvarWithMemberExpression & CurrentMeasures.Item(CurrentCount).WithMemberExpression & "|"
                                    End If
                                Next CurrentCount
                            End If
                        End If
                    End If

                End If
            End If

            ' When the source query already has a WITH clause, it comes first and GetWithMdx
            ' processes the combined section. Without one, WITH is written only if definitions
            ' were gathered.
            If (Me.QueryTableResult.WithClause <> "") Then
                mvarMdxCommand = mvarMdxCommand & "WITH|" & Me.QueryTableResult.WithClause & "|"

                If (mvarWithMemberExpression <> "") Then
                    mvarMdxCommand = mvarMdxCommand & mvarWithMemberExpression & "|"
                    mvarMdxCommand = Me.QueryTableResult.GetWithMdx(mvarMdxCommand)
                End If
            Else
                If (mvarWithMemberExpression <> "") Then
                    mvarMdxCommand = mvarMdxCommand & "WITH|" & mvarWithMemberExpression & "|"
                End If
            End If

            mvarMdxCommand = mvarMdxCommand & "SELECT|"

            ' NON EMPTY is repeated on each axis exactly where the source query had it.
            If (Me.QueryTableResult.IsNonEmptyDefinedOnColumn = True) Then
                mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
            End If

            mvarMdxCommand = mvarMdxCommand & DefaultRowHeirarchySet & "|"

            If (DefaultDrillDimensionPropertiesHeirarchySet <> "") Then
                mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                mvarMdxCommand = mvarMdxCommand & DefaultDrillDimensionPropertiesHeirarchySet & "|"
            End If

            mvarMdxCommand = mvarMdxCommand & "ON AXIS(0)|"

            ' The second axis, with its leading comma, is written only when QueryAxisObjects had a
            ' second entry.
            If (DrillRowHeirarchySet <> "") Then
                mvarMdxCommand = mvarMdxCommand & ",|"

                If (Me.QueryTableResult.IsNonEmptyDefinedOnRow = True) Then
                    mvarMdxCommand = mvarMdxCommand & "NON EMPTY|"
                End If

                mvarMdxCommand = mvarMdxCommand & DrillRowHeirarchySet & "|"

                If (DrillDimensionPropertiesHeirarchySet <> "") Then
                    mvarMdxCommand = mvarMdxCommand & "DIMENSION PROPERTIES|"
                    mvarMdxCommand = mvarMdxCommand & DrillDimensionPropertiesHeirarchySet & "|"
                End If

                mvarMdxCommand = mvarMdxCommand & "ON AXIS(1)|"
            End If
            ' Shape so far, for example: WITH|defs|SELECT|NON EMPTY|FILTER (|set0|,cond|)||ON
            ' AXIS(0)|,|set1|ON AXIS(1)|, which FROM, the cube name and an optional WHERE now
            ' complete.
            mvarMdxCommand = mvarMdxCommand & "FROM|"
            mvarMdxCommand = mvarMdxCommand & Me.QueryTableResult.CubeName & "|"

            ' The WHERE slicer is taken from the source query unchanged.
            If (mvarQueryTableResult.WhereClause <> "") Then
                mvarMdxCommand = mvarMdxCommand & "WHERE|" & mvarQueryTableResult.WhereClause
            End If

            ' OptimizeMdxCommand receives the pipe-separated text, and its return value becomes
            ' the command.
            mvarMdxCommand = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mvarMdxCommand)

        Catch ex As Exception
            ' The exception is kept only in a local. The empty command reports the failure through
            ' DialogOk.
            MyException = ex
            mvarMdxCommand = ""
        End Try


        ' DialogOk is True only when a command was built; an early exit or a caught exception
        ' leaves MdxCommand empty.
        mvarDialogOk = (mvarMdxCommand <> "")

        ' Hidden like Cancel; the owner then reads MdxCommand and DialogOk from the form.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Turns the checked list items into isolate members and builds page 1's tree from scratch: a
    ''' root named after the dimension text, one group node and a leaf per member. Going Back and
    ''' pressing Next again discards any groups built earlier. Nothing happens if no checked item
    ''' yields a member.
    ''' </summary>
    Private Sub OnButtonNext(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonNext.Click
        Dim CurrentListViewItem As ListViewItem

        Dim CurrentMeasureUniqueName As String

        Dim CurrentIsolateMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember

        Dim CurrentIsolateMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMembers

        Dim CurrentTreeRoot As TreeNode

        Dim CurrentTreeNode As TreeNode

        Dim CurrentTreeSubNode As TreeNode

        Dim Analysis As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis

        Dim CurrentAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        If (Me.ListViewControl.Items Is Nothing) Then
            Exit Sub
        End If

        If (Me.ListViewControl.Items.Count <= 0) Then
            Exit Sub
        End If

        CurrentIsolateMembers = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMembers()

        CurrentMeasureUniqueName = Me.MeasureUniqueName()

        For Each CurrentListViewItem In Me.ListViewControl.Items
            If (CurrentListViewItem.Checked = False) OrElse (CurrentListViewItem.Tag Is Nothing) Then
                Continue For
            End If

            CurrentIsolateMember = Nothing

            Select Case True
                ' Dispatches on the exact tag type set by InitailiseControlState. Parser members
                ' without a Member are skipped.
                Case CurrentListViewItem.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    If Not (CType(CurrentListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).Member Is Nothing) Then
                        CurrentIsolateMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember(CType(CurrentListViewItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember).Member, CurrentMeasureUniqueName)
                    End If

                Case CurrentListViewItem.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    CurrentIsolateMember = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember(CType(CurrentListViewItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member), CurrentMeasureUniqueName)
            End Select

            If (Not CurrentIsolateMember Is Nothing) Then
                ' Every member starts with an And connector. The last one is switched to Missing
                ' below, so no connector trails the final member.
                CurrentIsolateMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And
                CurrentIsolateMembers.Add(CurrentIsolateMember, True)
            End If
        Next CurrentListViewItem

        If (CurrentIsolateMembers.Count <= 0) Then
            Exit Sub
        End If


        Me.TreeViewControl.ImageList = Me.ImageList16Olap

        Me.TreeViewControl.BeginUpdate()

        Me.TreeViewControl.Nodes.Clear()

        CurrentTreeRoot = Me.TreeViewControl.Nodes.Add(Me.TextBoxDimension.Text)

        Analysis = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis()

        ' Image 11 marks the root. CheckGroupNodes later replaces the group's image 0 with 61
        ' because the group's parent is the analysis root.
        CurrentTreeRoot.ImageIndex = 11
        CurrentTreeRoot.SelectedImageIndex = 11
        CurrentTreeRoot.Tag = Analysis

        CurrentTreeNode = CurrentTreeRoot.Nodes.Add("Group")

        CurrentTreeNode.ImageIndex = 0
        CurrentTreeNode.SelectedImageIndex = 0

        CurrentAnalysisGroup = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup()

        CurrentTreeNode.Tag = CurrentAnalysisGroup

        Analysis.Groups.Add(CurrentAnalysisGroup)

        ' Example: with members A, B and C checked, A and B keep And and C gets Missing.
        CurrentIsolateMembers(CurrentIsolateMembers.Count - 1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing

        ' Analysis.Members receives these objects, while the group and its tree leaves get clones.
        ' Edits made on page 1 therefore act on the group's objects.
        For Each CurrentIsolateMember In CurrentIsolateMembers
            Analysis.Members.Add(CurrentIsolateMember)
            CurrentAnalysisGroup.Members.Add(CurrentIsolateMember.Clone)
        Next CurrentIsolateMember

        For Each CurrentIsolateMember In CurrentAnalysisGroup.Members
            CurrentTreeSubNode = CurrentTreeNode.Nodes.Add(CurrentIsolateMember.FriendlyName)
            CurrentTreeSubNode.ImageIndex = 33
            CurrentTreeSubNode.SelectedImageIndex = 33
            CurrentTreeSubNode.Tag = CurrentIsolateMember
        Next CurrentIsolateMember

        CurrentTreeRoot.ExpandAll()
        CurrentTreeRoot.EnsureVisible()
        Me.TreeViewControl.EndUpdate()

        ' Preselects the first member, so the operator and value editors open on it.
        mvarSelectedNode = Nothing

        If (CurrentTreeNode.Nodes.Count > 0) Then
            mvarSelectedNode = CurrentTreeNode.Nodes(0)

            Me.TreeViewControl.SelectedNode = mvarSelectedNode
        End If

        ' Order matters. CheckGroupNodes fixes connectors and images before NameGroupNodes
        ' captions the groups from those connectors, and SetCondition then loads the editors for
        ' the selected member.
        Call Me.PaintSelectedNode(Me.TreeViewControl)

        Call CheckGroupNodes(CurrentTreeRoot)

        Call NameGroupNodes(CurrentTreeRoot)

        Call SetCondition()

        ' The page is switched before UpdateButtonStatus, so the page-1 rules apply: Back on, and
        ' OK decided by the tree.
        Me.TabControlMain.SelectedPageIndex = 1
        Call UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Returns to the list. The tree is kept but is rebuilt the next time Next is pressed.
    ''' </summary>
    Private Sub OnButtonBack(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBack.Click
        Me.TabControlMain.SelectedPageIndex = 0
        Call UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Opens the measure picker with the shared image lists. On OK, the caption shown depends on
    ''' whether a cube Measure or a QueryMeasure came back, and that object replaces mvarMeasure;
    ''' Cancel keeps the current measure.
    ''' </summary>
    Private Sub OnButtonSelectMeasure(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSelectMeasure.Click
        Dim CurrentDialogPopupSelectMeasure As DialogPopupSelectMeasure

        CurrentDialogPopupSelectMeasure = New DialogPopupSelectMeasure(CType(Me.QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult))

        CurrentDialogPopupSelectMeasure.ImageList16 = Me.ImageList16
        CurrentDialogPopupSelectMeasure.ImageList16Olap = Me.ImageList16Olap

        Call CurrentDialogPopupSelectMeasure.InitialiseControlState(False)

        Call CurrentDialogPopupSelectMeasure.SetButtonIcons()

        CurrentDialogPopupSelectMeasure.ShowDialog(Me)


        If (CurrentDialogPopupSelectMeasure.DialogOk = True) AndAlso (CurrentDialogPopupSelectMeasure.Measure IsNot Nothing) Then
            Select Case True
                Case CurrentDialogPopupSelectMeasure.Measure.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    Me.TextBoxMeasure.Text = CType(CurrentDialogPopupSelectMeasure.Measure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).MemberCaption
                Case CurrentDialogPopupSelectMeasure.Measure.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
                    Me.TextBoxMeasure.Text = CType(CurrentDialogPopupSelectMeasure.Measure, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure).MeasureCaption
            End Select

            ' Members already in the tree are not updated here. Next and Add Group read
            ' MeasureUniqueName only when they create members.
            mvarMeasure = CurrentDialogPopupSelectMeasure.Measure
        End If

        ' The picker is released the same way whether or not it was accepted.
        Me.RemoveOwnedForm(CurrentDialogPopupSelectMeasure)
        CurrentDialogPopupSelectMeasure.Close()
        CurrentDialogPopupSelectMeasure.Dispose()
        CurrentDialogPopupSelectMeasure = Nothing
    End Sub
#End Region 'Panel Top

#Region "Panel Bottom"
#End Region 'Panel Bottom

#Region "Operators"
    ''' <summary>
    ''' Loads the editors from mvarSelectedNode.Tag. Everything is disabled first. The root enables
    ''' only Add Group; a group enables Add and Remove Group, plus the connector when it is not
    ''' Missing; a member enables operator and value, plus the connector when it is not Missing.
    ''' With a Missing connector the radio buttons keep their previous state but stay disabled.
    ''' </summary>
    Private Sub SetCondition()
        Dim CurrentCPIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        Dim CurrentCPIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember

        Dim ExpressionConnector As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum

        Dim ExpressionOperator As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum

        Me.GBConnector.Enabled = False
        Me.GBOperator.Enabled = False
        Me.GBValue.Enabled = False

        Me.ButtonAddGroup.Enabled = False
        Me.ButtonRemoveGroup.Enabled = False

        If (mvarSelectedNode Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag Is Nothing) Then
            Exit Sub
        End If

        Select Case True
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                Me.ButtonAddGroup.Enabled = True

            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                Me.ButtonAddGroup.Enabled = True
                Me.ButtonRemoveGroup.Enabled = True

                CurrentCPIsolateAnalysisGroup = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)

                ' Missing marks the last sibling, which has nothing after it to connect to, so the
                ' connector choice stays locked.
                If (CurrentCPIsolateAnalysisGroup.ExpressionConnector <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing) Then
                    Me.GBConnector.Enabled = True

                    ' Checking a radio button raises its CheckedChanged handler, which writes the
                    ' same connector back to the selected object and refreshes the node text.
                    Select Case CurrentCPIsolateAnalysisGroup.ExpressionConnector
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And

                            Me.RBConnectorAND.Checked = True

                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AndNot
                            Me.RBConnectorANDNOT.Checked = True

                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Or
                            Me.RBConnectorOR.Checked = True

                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OrNot
                            Me.RBConnectorORNOT.Checked = True

                    End Select
                End If

            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
                Me.GBOperator.Enabled = True
                Me.GBValue.Enabled = True

                CurrentCPIsolateAnalysisMember = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)

                If (CurrentCPIsolateAnalysisMember.ExpressionConnector <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing) Then
                    Me.GBConnector.Enabled = True

                    Select Case CurrentCPIsolateAnalysisMember.ExpressionConnector
                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And

                            Me.RBConnectorAND.Checked = True

                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AndNot
                            Me.RBConnectorANDNOT.Checked = True

                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Or
                            Me.RBConnectorOR.Checked = True

                        Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OrNot
                            Me.RBConnectorORNOT.Checked = True

                    End Select
                End If

                Select Case CurrentCPIsolateAnalysisMember.ExpressionOperator
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.NotEqual
                        Me.RBNotEqual.Checked = True

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal
                        Me.RBEqual.Checked = True

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Less
                        Me.RBLess.Checked = True

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LessEqual
                        Me.RBLessEqual.Checked = True

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Greater
                        Me.RBGreater.Checked = True

                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterEqual
                        Me.RBGreaterEqual.Checked = True

                End Select

                ' Shows the member's stored comparison value in the editor.
                Me.C1Value.Value = CurrentCPIsolateAnalysisMember.Value

        End Select
    End Sub

#End Region 'Operators

    ''' <summary>
    ''' Assigns button images from ImageList16 and sets the form icon, so it has to run after
    ''' ImageList16 is assigned. Errors, such as a missing list, are swallowed.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
        Catch ex2 As Exception
        End Try
    End Sub

#Region "OnMe"
    ''' <summary>
    ''' Runs on first activation only: fills the list, preselects a measure and shows the dimension.
    ''' The measure is the query's first measure or, when the query has none, the selected cube's
    ''' default measure. If Members is still Nothing at this point, mvarPrepare is already cleared
    ''' and the list is never filled.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If (mvarPrepare = True) Then
            mvarPrepare = False

            If Not (mvarMembers Is Nothing) Then
                Call InitailiseControlState()

                If (Not Me.QueryTableResult Is Nothing) AndAlso (Not Me.QueryTableResult.QueryMeasures Is Nothing) AndAlso (Me.QueryTableResult.QueryMeasures.Count > 0) Then
                    ' QueryMeasures(0) is a QueryMeasure, so MeasureUniqueName will return its
                    ' MeasureName.
                    mvarMeasure = Me.QueryTableResult.QueryMeasures(0)
                    Me.TextBoxMeasure.Text = Me.QueryTableResult.QueryMeasures(0).MeasureCaption

                ElseIf (Not Me.QueryTableResult Is Nothing) AndAlso (Not Me.QueryTableResult.SelectedCube Is Nothing) AndAlso (Not Me.QueryTableResult.SelectedCube.DefaultMeasure Is Nothing) Then
                    mvarMeasure = Me.QueryTableResult.SelectedCube.DefaultMeasure
                    Me.TextBoxMeasure.Text = Me.QueryTableResult.SelectedCube.DefaultMeasure.MemberCaption
                End If

                If Not (mvarHeirarchy Is Nothing) Then
                    Me.TextBoxDimension.Text = mvarHeirarchy.Name
                    ' Example: a hierarchy named Geo with caption Region shows Region. An empty
                    ' caption, or one equal to the name, shows the name.
                    If (mvarHeirarchy.Caption <> "") AndAlso Not (mvarHeirarchy.Caption.Equals(mvarHeirarchy.Name)) Then
                        Me.TextBoxDimension.Text = mvarHeirarchy.Caption
                    End If
                End If

                Call UpdateButtonStatus()

            End If
        End If
    End Sub

    ''' <summary>
    ''' KeyPreview is on, so these keys are seen before the focused control. Enter runs
    ''' OnButtonOkClick only on the second page while ButtonOk is enabled.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case True
            Case e.KeyCode = Keys.Enter
                If (Me.TabControlMain.SelectedPageIndex = 1) AndAlso (Me.ButtonOk.Enabled = True) Then
                    Call OnButtonOkClick(Nothing, EventArgs.Empty)
                End If
            ' Escape cancels from either page, and F1 opens help.
            Case e.KeyCode = Keys.Escape
                Call OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case e.KeyCode = Keys.F1
                Call OnButtonHelpClick(Nothing, EventArgs.Empty)
            Case Else
        End Select
    End Sub
#End Region 'OnMe

#Region "Isolate Members"
    ''' <summary>
    ''' Writes the checked connector into the selected group or member. A group's caption is set
    ''' directly, while a member's is refreshed from FriendlyName. The handler runs for any of the
    ''' four buttons, whether checked or unchecked, and reads which one is checked now.
    ''' </summary>
    Private Sub OnRBConnectorCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RBConnectorAND.CheckedChanged, RBConnectorANDNOT.CheckedChanged, RBConnectorOR.CheckedChanged, RBConnectorORNOT.CheckedChanged
        Dim CurrentCPIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember

        Dim CurrentCPIsolateAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        If (mvarSelectedNode Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag Is Nothing) Then
            Exit Sub
        End If

        Select Case True
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                CurrentCPIsolateAnalysisGroup = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)

                Select Case True
                    Case Me.RBConnectorAND.Checked = True
                        CurrentCPIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And
                        ' These group captions match the texts used by NameGroupNodes, so the two
                        ' have to change together.
                        mvarSelectedNode.Text = "Group , AND"
                    Case Me.RBConnectorANDNOT.Checked = True
                        CurrentCPIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AndNot
                        mvarSelectedNode.Text = "Group , AND NOT"
                    Case Me.RBConnectorOR.Checked = True
                        CurrentCPIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Or
                        mvarSelectedNode.Text = "Group , OR"
                    Case Me.RBConnectorORNOT.Checked = True
                        CurrentCPIsolateAnalysisGroup.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OrNot
                        mvarSelectedNode.Text = "Group , OR NOT"
                End Select

            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)
                CurrentCPIsolateAnalysisMember = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)

                Select Case True
                    Case Me.RBConnectorAND.Checked = True
                        CurrentCPIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And
                        mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

                    Case Me.RBConnectorANDNOT.Checked = True
                        CurrentCPIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AndNot
                        mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

                    Case Me.RBConnectorOR.Checked = True
                        CurrentCPIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Or
                        mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

                    Case Me.RBConnectorORNOT.Checked = True
                        CurrentCPIsolateAnalysisMember.ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OrNot
                        mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Stores the checked comparison operator in the selected member. Root and group selections are
    ''' ignored.
    ''' </summary>
    Private Sub RBEqual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBEqual.CheckedChanged, RBGreater.CheckedChanged, RBGreaterEqual.CheckedChanged, RBLess.CheckedChanged, RBLessEqual.CheckedChanged, RBNotEqual.CheckedChanged
        Dim CurrentCPIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember

        If (mvarSelectedNode Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)) Then
            Exit Sub
        End If

        CurrentCPIsolateAnalysisMember = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)

        Select Case True
            Case Me.RBEqual.Checked = True
                CurrentCPIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Equal
                mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

            Case Me.RBGreater.Checked = True
                CurrentCPIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Greater
                mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

            Case Me.RBGreaterEqual.Checked = True
                CurrentCPIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.GreaterEqual
                mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

            Case Me.RBLess.Checked = True
                CurrentCPIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.Less
                mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

            Case Me.RBLessEqual.Checked = True
                CurrentCPIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.LessEqual
                mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

            Case Me.RBNotEqual.Checked = True
                CurrentCPIsolateAnalysisMember.ExpressionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionOperatorEnum.NotEqual
                mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName

        End Select
    End Sub


    ''' <summary>
    ''' Returns True for the listed numeric variant types and for strings that convert to Double. A
    ''' failed conversion throws into the Catch and gives False, as does any other type, since the
    ''' function then ends without a Return. Example: "12.5" gives True in a culture using a dot
    ''' separator, while "abc" or an empty string gives False.
    ''' </summary>
    Private Function IsNumericVariant(ByVal VariantValue As Object) As Boolean
        Dim CurrentDValue As Double

        Try
            Select Case VarType(VariantValue)
                Case VariantType.Integer, VariantType.Single, VariantType.Double, VariantType.Currency, VariantType.Decimal, VariantType.Long
                    CurrentDValue = CType(VariantValue, Double)

                    If IsNumeric(CurrentDValue) Then
                        Return True
                    End If
                Case VariantType.String
                    CurrentDValue = CType(VariantValue, Double)

                    If IsNumeric(CurrentDValue) Then
                        Return True
                    End If

                Case Else

            End Select
        Catch ex As Exception
            ' Reached when the conversion to Double fails.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Stores the typed value in the selected member whenever the text parses as a number, then
    ''' refreshes the node caption. Non-numeric text leaves the previous value in place, and root or
    ''' group selections are ignored.
    ''' </summary>
    Private Sub C1MaximumValueTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles C1Value.TextChanged
        Dim CurrentCPIsolateAnalysisMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember

        If (mvarSelectedNode Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)) Then
            Exit Sub
        End If

        CurrentCPIsolateAnalysisMember = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)

        ' The text is checked for Nothing before the numeric test. The conversion to Double
        ' follows the current culture.
        If (Not Me.C1Value.Text Is Nothing) AndAlso Me.IsNumericVariant(Me.C1Value.Text) Then
            CurrentCPIsolateAnalysisMember.Value = CType(Me.C1Value.Text, Double)

            mvarSelectedNode.Text = CurrentCPIsolateAnalysisMember.FriendlyName
        End If

    End Sub

    ''' <summary>
    ''' Collects the unique names of measures in the same user measure groups that the given
    ''' measure's WITH MEMBER text mentions, compared case-insensitively as substrings, excluding
    ''' the measure itself. Example: if the expression contains [measures].[cost] and a group holds
    ''' [Measures].[Cost], that name is added. A Nothing list is replaced so the caller receives a
    ''' new one. Errors stop the scan and keep what was found.
    ''' </summary>
    Private Sub ExtractAdditionMeasures(ByRef MyStrings As GarroTix.Strings.CPStrings, ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        Dim CurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        Dim CurrentMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup

        Dim MyException As Exception

        Try
            If (MyStrings Is Nothing) Then
                MyStrings = New GarroTix.Strings.CPStrings()
            End If

            If (MyMeasure.Level Is Nothing) Then
                Exit Sub
            End If

            If (MyMeasure.Level.UserMeasureGroups Is Nothing) Then
                Exit Sub
            End If

            If (MyMeasure.Level.UserMeasureGroups.Count <= 0) Then
                Exit Sub
            End If

            For Each CurrentMeasureGroup In MyMeasure.Level.UserMeasureGroups
                ' Groups without measures are skipped.
                If (Not CurrentMeasureGroup.Measures.Count > 0) Then
                    Continue For
                End If

                For Each CurrentMeasure In CurrentMeasureGroup.Measures
                    If (CurrentMeasure.UniqueName.Equals(MyMeasure.UniqueName) = True) Then
                        Continue For
                    End If

                    If (MyMeasure.WithMemberExpression.ToUpper.Contains(CurrentMeasure.UniqueName.ToUpper) = True) Then
                        MyStrings.Add(CurrentMeasure.UniqueName)
                    End If
                Next CurrentMeasure
            Next CurrentMeasureGroup

        Catch ex As Exception
            MyException = ex
        End Try
    End Sub

    ''' <summary>
    ''' Adds every measure from the same user measure groups whose unique name equals MyUniqueName
    ''' exactly and that has its own WITH MEMBER text. The names come from ExtractAdditionMeasures,
    ''' so they keep the stored spelling. Errors end the scan silently.
    ''' </summary>
    Private Sub ExtractWithMeasures(ByRef MyUniqueName As String, ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure, ByRef MyMeasures As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasures)
        Dim CurrentMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure

        Dim CurrentMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup

        Dim MyException As Exception

        Try
            If (MyMeasure.Level Is Nothing) Then
                Exit Sub
            End If

            If (MyMeasure.Level.UserMeasureGroups Is Nothing) Then
                Exit Sub
            End If

            If (MyMeasure.Level.UserMeasureGroups.Count <= 0) Then
                Exit Sub
            End If

            For Each CurrentMeasureGroup In MyMeasure.Level.UserMeasureGroups
                If (Not CurrentMeasureGroup.Measures.Count > 0) Then
                    Continue For
                End If

                For Each CurrentMeasure In CurrentMeasureGroup.Measures
                    If (CurrentMeasure.UniqueName.Equals(MyUniqueName) = True) AndAlso (CurrentMeasure.WithMemberExpression <> "") Then
                        MyMeasures.Add(CurrentMeasure, True)
                    End If
                Next CurrentMeasure
            Next CurrentMeasureGroup

        Catch ex As Exception
            MyException = ex
        End Try
    End Sub

    ''' <summary>
    ''' Resets OK to disabled, then enables it only if a member node exists anywhere under the root.
    ''' With no tree, OK stays off.
    ''' </summary>
    Private Sub SetButtonOkStatus()
        Me.ButtonOk.Enabled = False

        If (Me.TreeViewControl.Nodes.Count <= 0) Then
            Exit Sub
        End If

        SetButtonOkStatus(Me.TreeViewControl.Nodes(0))
    End Sub

    ''' <summary>
    ''' Clears the previous selection and its colours, disables the editors, then selects and paints
    ''' the clicked node if it has a Tag. Clicking empty space therefore leaves nothing selected and
    ''' every editor disabled.
    ''' </summary>
    Private Sub OnTreeViewControlMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown
        Dim CurrentTreeNode As TreeNode

        Me.TreeViewControl.SelectedNode = Nothing

        If (Not mvarSelectedNode Is Nothing) Then
            mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If

        ' Runs while mvarSelectedNode is Nothing, so the editors are disabled before any radio
        ' button is set for the new node.
        Call SetCondition()

        CurrentTreeNode = NodeHitTest(e.X, e.Y)

        If (CurrentTreeNode Is Nothing) Then
            Exit Sub
        End If

        If (CurrentTreeNode.Tag Is Nothing) Then
            Exit Sub
        End If

        Me.TreeViewControl.SelectedNode = CurrentTreeNode

        mvarSelectedNode = CurrentTreeNode

        Call PaintSelectedNode(Me.TreeViewControl)

        Call SetCondition()
    End Sub

    ''' <summary>
    ''' Repaints the selection in its unfocused colours so it stays visible while the user works in
    ''' the editors.
    ''' </summary>
    Private Sub TreeViewDimensions_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.LostFocus
        Call PaintSelectedNode(Me.TreeViewControl)
    End Sub

    ''' <summary>
    ''' Returns the node under the point only when the point lies inside that node's Bounds;
    ''' otherwise it returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim CurrentTreeNode As TreeNode

        Dim CurrentPoint As Point

        Dim CurrentRectangle As Rectangle

        CurrentTreeNode = Me.TreeViewControl.GetNodeAt(x, y)

        If Not CurrentTreeNode Is Nothing Then
            CurrentPoint = New Point
            CurrentPoint.X = x
            CurrentPoint.Y = y
            CurrentRectangle = CurrentTreeNode.Bounds
            If CurrentRectangle.Contains(CurrentPoint) Then
                Return CurrentTreeNode
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Colours mvarSelectedNode: system highlight colours while the tree has focus, otherwise a
    ''' yellow background with the tree's text colour. fcolor ends up as the background and bcolor
    ''' as the text.
    ''' </summary>
    Private Sub PaintSelectedNode(ByRef MyTreeView As TreeView)
        Dim fcolor, bcolor As Color

        If MyTreeView.Focused Then
            fcolor = SystemColors.Highlight
            bcolor = SystemColors.HighlightText
        Else
            fcolor = Color.Yellow
            bcolor = Me.TreeViewControl.ForeColor
        End If
        If Not mvarSelectedNode Is Nothing Then
            mvarSelectedNode.BackColor = fcolor
            mvarSelectedNode.ForeColor = bcolor
        End If
    End Sub

    ''' <summary>
    ''' Asks DialogSelectAnalysisIsolateMembers for members and adds them as a new group under the
    ''' selected root or group; member selections do nothing. A group that has members but no
    ''' subgroups is split first: its members are cloned into a new first subgroup and the new
    ''' members form the second, so old and new members become two sibling groups.
    ''' </summary>
    Private Sub OnButtonAddGroup(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAddGroup.Click
        Dim CurrentTreeNode As TreeNode

        Dim CurrentTreeSubNode As TreeNode

        Dim CurrentIsolateMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMembers

        Dim CurrentIsolateMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember

        Dim CurrentSelectAnalysisIsolateMembers As DialogSelectAnalysisIsolateMembers

        Dim CurrentTreeRoot As TreeNode

        Dim Analysis As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis

        Dim CurrentAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        Dim CurrentAnalysisGroup2 As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        Dim Method As String

        If (mvarSelectedNode Is Nothing) Then
            Exit Sub
        End If

        If (mvarSelectedNode.Tag Is Nothing) Then
            Exit Sub
        End If

        CurrentTreeRoot = Nothing

        Select Case True
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                ' Both cases use the first root node, which OnButtonNext tagged with the
                ' CPIsolateAnalysis.
                CurrentTreeRoot = Me.TreeViewControl.Nodes(0)
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                CurrentTreeRoot = Me.TreeViewControl.Nodes(0)
        End Select

        If (CurrentTreeRoot Is Nothing) Then
            Exit Sub
        End If

        If (CurrentTreeRoot.Tag Is Nothing) Then
            Exit Sub
        End If


        If (CurrentTreeRoot.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)) Then
            Exit Sub
        End If

        Analysis = CType(CurrentTreeRoot.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)


        CurrentIsolateMembers = Nothing

        CurrentSelectAnalysisIsolateMembers = New DialogSelectAnalysisIsolateMembers(Me.mvarMembers, Me.MeasureUniqueName())

        CurrentSelectAnalysisIsolateMembers.ImageList16 = Me.ImageList16
        CurrentSelectAnalysisIsolateMembers.ImageList16Olap = Me.ImageList16Olap
        CurrentSelectAnalysisIsolateMembers.SetButtonIcons()

        CurrentSelectAnalysisIsolateMembers.ShowDialog(Me)

        ' Cancel, or OK with an empty selection, ends below without changing the tree.
        If (CurrentSelectAnalysisIsolateMembers.DialogOk = True) Then
            CurrentIsolateMembers = CurrentSelectAnalysisIsolateMembers.CPIsolateAnalysisMembers
        End If

        CurrentSelectAnalysisIsolateMembers.Close()
        CurrentSelectAnalysisIsolateMembers.Dispose()
        CurrentSelectAnalysisIsolateMembers = Nothing

        If (CurrentIsolateMembers Is Nothing) Then
            Exit Sub
        End If

        If (CurrentIsolateMembers.Count <= 0) Then
            Exit Sub
        End If

        ' As in OnButtonNext, the last new member gets Missing so no connector follows it inside
        ' its group.
        CurrentIsolateMembers(CurrentIsolateMembers.Count - 1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing

        Method = "Group"

        Me.TreeViewControl.BeginUpdate()

        ' The new group node goes under the selected node. In the split case below it is discarded
        ' by Nodes.Clear and rebuilt.
        CurrentTreeNode = mvarSelectedNode.Nodes.Add(Method)

        CurrentAnalysisGroup = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup()
        CurrentTreeNode.Tag = CurrentAnalysisGroup


        For Each CurrentIsolateMember In CurrentIsolateMembers
            CurrentAnalysisGroup.Members.Add(CurrentIsolateMember)
        Next CurrentIsolateMember

        For Each CurrentIsolateMember In CurrentAnalysisGroup.Members
            CurrentTreeSubNode = CurrentTreeNode.Nodes.Add(CurrentIsolateMember.FriendlyName)
            CurrentTreeSubNode.ImageIndex = 33
            CurrentTreeSubNode.SelectedImageIndex = 33
            CurrentTreeSubNode.Tag = CurrentIsolateMember
        Next CurrentIsolateMember

        Select Case True
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis).Groups.Add(CurrentAnalysisGroup)

            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                ' Example: group G holds A and B. Adding C gives G.Groups = [G2 with clones of A
                ' and B, new group with C], and G's child nodes are rebuilt as two Group nodes.
                ' G's own Members list is not cleared, but PrepareRowMdx reads subgroups first
                ' once Groups is not empty.
                If (CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Count = 0) AndAlso (CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Members.Count > 0) Then
                    CurrentAnalysisGroup2 = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup()

                    For Each CurrentIsolateMember In CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Members
                        CurrentAnalysisGroup2.Members.Add(CurrentIsolateMember.Clone)
                    Next CurrentIsolateMember

                    CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Add(CurrentAnalysisGroup2)
                    CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Add(CurrentAnalysisGroup)

                    ' Removes the old member nodes. The rebuilt member nodes are tagged with the
                    ' clones held by the subgroups.
                    mvarSelectedNode.Nodes.Clear()

                    If (CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Count > 0) Then
                        For Each CurrentAnalysisGroup In CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups
                            If (CurrentAnalysisGroup.Members.Count > 0) Then
                                CurrentTreeNode = mvarSelectedNode.Nodes.Add("Group")
                                CurrentTreeNode.Tag = CurrentAnalysisGroup
                                CurrentTreeNode.ImageIndex = 0
                                CurrentTreeNode.SelectedImageIndex = 0

                                For Each CurrentIsolateMember In CurrentAnalysisGroup.Members
                                    CurrentTreeSubNode = CurrentTreeNode.Nodes.Add(CurrentIsolateMember.FriendlyName)
                                    CurrentTreeSubNode.ImageIndex = 33
                                    CurrentTreeSubNode.SelectedImageIndex = 33
                                    CurrentTreeSubNode.Tag = CurrentIsolateMember
                                Next CurrentIsolateMember
                            End If
                        Next CurrentAnalysisGroup
                    End If
                Else
                    ' A group that already has subgroups, or has no members, simply gains the new
                    ' group as another subgroup.
                    CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Add(CurrentAnalysisGroup)
                End If

        End Select

        mvarSelectedNode.ExpandAll()
        mvarSelectedNode.EnsureVisible()
        Me.TreeViewControl.EndUpdate()

        ' Reruns connector, image and caption normalisation over the whole tree. The former last
        ' sibling gets And, and the new group becomes the last one, with Missing.
        Call CheckGroupNodes(CurrentTreeRoot)

        Call NameGroupNodes(CurrentTreeRoot)

        Call UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Removes the selected group from its parent's Groups and from the tree, then selects the
    ''' parent and renormalises connectors and captions. Only group nodes with a tagged parent
    ''' qualify, and errors are swallowed.
    ''' </summary>
    Private Sub OnButtonRemoveGroup(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonRemoveGroup.Click
        Dim CurrentAnalysisGroupParent As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        Dim Method As String

        Dim CurrentTreeNodeParent As TreeNode

        Dim MyException As Exception

        Try
            If (mvarSelectedNode Is Nothing) Then
                Exit Try
            End If

            If (mvarSelectedNode.Tag Is Nothing) Then
                Exit Try
            End If

            If (mvarSelectedNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)) Then
                Exit Try
            End If

            If (mvarSelectedNode.Parent Is Nothing) Then
                Exit Try
            End If

            If (mvarSelectedNode.Parent.Tag Is Nothing) Then
                Exit Try
            End If

            CurrentAnalysisGroupParent = mvarSelectedNode.Tag

            Select Case True
                Case mvarSelectedNode.Parent.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis)
                    CType(mvarSelectedNode.Parent.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis).Groups.Remove(CurrentAnalysisGroupParent)
                Case mvarSelectedNode.Parent.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)
                    CType(mvarSelectedNode.Parent.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).Groups.Remove(CurrentAnalysisGroupParent)
            End Select

            ' The parent node is saved before Remove, because a removed node no longer reports a
            ' Parent.
            CurrentTreeNodeParent = mvarSelectedNode.Parent

            Me.TreeViewControl.BeginUpdate()

            mvarSelectedNode.Remove()
            mvarSelectedNode = Nothing

            mvarSelectedNode = CurrentTreeNodeParent
            Me.TreeViewControl.SelectedNode = CurrentTreeNodeParent
            Call PaintSelectedNode(Me.TreeViewControl)
            Me.TreeViewControl.EndUpdate()

            ' Renormalising can hand Missing to a new last sibling. Example: from groups [G1 And,
            ' G2 Missing], removing G2 leaves G1 alone, so G1 becomes Missing.
            Call CheckGroupNodes(Me.TreeViewControl.Nodes(0))

            Call NameGroupNodes(Me.TreeViewControl.Nodes(0))

            Call UpdateButtonStatus()

        Catch ex As Exception
            MyException = ex

        End Try
    End Sub

    ''' <summary>
    ''' Walks group nodes depth first, setting their images and fixing connectors among siblings;
    ''' member nodes are skipped. Group images are 61 under the analysis root and 62 one level
    ''' lower. Deeper groups get 0, because a group whose parent shows 62 or 0 takes 0.
    ''' </summary>
    Private Sub CheckGroupNodes(ByVal MyTreeNode As TreeNode)
        Dim CurrentTreeNode As TreeNode

        Dim CurrentLastAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        Dim CurrentNodes As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroups

        Dim CurrentNodesCount As Integer

        Dim CurrentExpressionConnector As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum

        Dim CurrentCount As Integer

        CurrentNodes = New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroups()

        For Each CurrentTreeNode In MyTreeNode.Nodes
            If (CurrentTreeNode.Tag Is Nothing) OrElse (CurrentTreeNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)) Then
                Continue For
            End If

            CurrentLastAnalysisGroup = CType(CurrentTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)

            CurrentNodes.Add(CurrentLastAnalysisGroup)

            If (CurrentTreeNode.Parent IsNot Nothing) AndAlso (CurrentTreeNode.Parent.Tag IsNot Nothing) Then
                Select Case True
                    Case (CurrentTreeNode.Parent.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysis))
                        CurrentTreeNode.ImageIndex = 61
                        CurrentTreeNode.SelectedImageIndex = 61

                    Case (CurrentTreeNode.Parent.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup))
                        CurrentTreeNode.ImageIndex = 62
                        CurrentTreeNode.SelectedImageIndex = 62

                        If (CurrentTreeNode.Parent.ImageIndex = 62) OrElse (CurrentTreeNode.Parent.ImageIndex = 0) Then
                            CurrentTreeNode.ImageIndex = 0
                            CurrentTreeNode.SelectedImageIndex = 0
                        End If
                End Select
            End If

            If (CurrentTreeNode.Nodes.Count > 0) Then
                Call CheckGroupNodes(CurrentTreeNode)
            End If
        Next CurrentTreeNode

        ' Keeps exactly one Missing among sibling groups, on the last one. A single group gets
        ' Missing; otherwise any Missing becomes And before the last is set to Missing. Example:
        ' [Missing, Or, Missing] becomes [And, Or, Missing], which lets PrepareRowMdx put a
        ' connector between groups but none after the last.
        If (CurrentNodes.Count > 0) Then
            CurrentNodesCount = CurrentNodes.Count()

            Select Case CurrentNodesCount
                Case 1
                    CurrentNodes.Item(0).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing

                Case Is > 1
                    For CurrentCount = 0 To CurrentNodes.Count - 1
                        If (CurrentNodes.Item(CurrentCount).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing) Then
                            CurrentNodes.Item(CurrentCount).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And
                        End If
                    Next CurrentCount

                    CurrentNodes.Item(CurrentNodes.Count - 1).ExpressionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sets each group node's caption from its connector, recursively. Member node captions are
    ''' left alone.
    ''' </summary>
    Private Sub NameGroupNodes(ByVal MyTreeNode As TreeNode)
        Dim CurrentTreeNode As TreeNode

        Dim CurrentExpressionConnector As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum

        For Each CurrentTreeNode In MyTreeNode.Nodes
            If (CurrentTreeNode.Tag Is Nothing) OrElse (CurrentTreeNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)) Then
                Continue For
            End If

            Select Case CType(CurrentTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup).ExpressionConnector
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And
                    CurrentTreeNode.Text = "Group , AND"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AndNot
                    CurrentTreeNode.Text = "Group , AND NOT"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Missing
                    CurrentTreeNode.Text = "Group"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Or
                    CurrentTreeNode.Text = "Group , OR"
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OrNot
                    CurrentTreeNode.Text = "Group , OR NOT"
            End Select

            If (CurrentTreeNode.Nodes.Count > 0) Then
                Call NameGroupNodes(CurrentTreeNode)
            End If
        Next CurrentTreeNode
    End Sub

    ''' <summary>
    ''' Searches depth first for any member node and enables OK at the first one found. Once OK is
    ''' enabled, the early exits stop the remaining recursion. Callers go through the parameterless
    ''' overload, which disables OK first.
    ''' </summary>
    Private Sub SetButtonOkStatus(ByVal MyTreeNode As TreeNode)
        Dim CurrentTreeNode As TreeNode

        If (Me.ButtonOk.Enabled = True) Then
            Exit Sub
        End If

        For Each CurrentTreeNode In MyTreeNode.Nodes
            If (CurrentTreeNode.Tag Is Nothing) OrElse (CurrentTreeNode.Tag.GetType IsNot GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)) Then
                Continue For
            End If

            Me.ButtonOk.Enabled = True
            Exit For
        Next CurrentTreeNode

        If (Me.ButtonOk.Enabled = True) Then
            Exit Sub
        End If

        For Each CurrentTreeNode In MyTreeNode.Nodes
            If (CurrentTreeNode.Nodes.Count > 0) Then
                Call SetButtonOkStatus(CurrentTreeNode)
            End If
        Next CurrentTreeNode
    End Sub

    ''' <summary>
    ''' String variant of the column filter. It appends a CurrentMember IS test for each member node
    ''' in depth-first order, joined with OR and |, reading the hierarchy's unique name through its
    ''' BaseObject type.
    ''' </summary>
    Private Sub PrepareColumnMdx(ByVal MyTreeNode As TreeNode, ByRef MyMdx As String)
        Dim CurrentTreeNode As TreeNode

        For Each CurrentTreeNode In MyTreeNode.Nodes
            If (CurrentTreeNode.Tag IsNot Nothing) AndAlso (CurrentTreeNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)) Then

                If (MyMdx <> "") Then
                    MyMdx = MyMdx & " OR |"
                End If

                MyMdx = MyMdx & CType(Me.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseObject).UniqueName & ".CurrentMember IS " & CType(CurrentTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember).UniqueName()
            End If

            If (CurrentTreeNode.Nodes.Count > 0) Then
                Call PrepareColumnMdx(CurrentTreeNode, MyMdx)
            End If
        Next CurrentTreeNode
    End Sub

    ''' <summary>
    ''' Collects each member node's unique name into MyItems, depth first, for OnButtonOkClick to
    ''' join into the OR filter. A member present in several groups is added once per occurrence.
    ''' </summary>
    Private Sub PrepareColumnMdx(ByVal MyTreeNode As TreeNode, ByRef MyItems As GarroTix.Strings.CPStrings)
        Dim CurrentTreeNode As TreeNode

        For Each CurrentTreeNode In MyTreeNode.Nodes
            If (CurrentTreeNode.Tag IsNot Nothing) AndAlso (CurrentTreeNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember)) Then
                MyItems.Add(CType(CurrentTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember).UniqueName())
            End If

            If (CurrentTreeNode.Nodes.Count > 0) Then
                Call PrepareColumnMdx(CurrentTreeNode, MyItems)
            End If
        Next CurrentTreeNode
    End Sub

    ''' <summary>
    ''' Builds the row condition from group nodes only. A group with subgroups wraps its children's
    ''' condition in (| and )|; a group with only members contributes its MemberExpression; then the
    ''' group's connector is appended. Example: G1 (And) and G2 (Missing, with subgroups S1 Or and
    ''' S2 Missing) give E1 AND |(|S1 OR |S2)|, each name standing for that group's member
    ''' expression.
    ''' </summary>
    Private Sub PrepareRowMdx(ByVal MyTreeNode As TreeNode, ByRef MyMdx As String)
        Dim CurrentTreeNode As TreeNode

        Dim CurrentAnalysisGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup

        Dim ExpressionConnector As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum

        For Each CurrentTreeNode In MyTreeNode.Nodes
            If Not ((CurrentTreeNode.Tag IsNot Nothing) AndAlso (CurrentTreeNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup))) Then
                Continue For
            End If

            CurrentAnalysisGroup = CType(CurrentTreeNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisGroup)

            ' A group whose node has no children adds only its connector.
            If (CurrentTreeNode.Nodes.Count > 0) Then
                If (CurrentAnalysisGroup.Groups.Count > 0) Then
                    MyMdx = MyMdx & "(|"
                    Call PrepareRowMdx(CurrentTreeNode, MyMdx)
                    MyMdx = MyMdx & ")|"
                ElseIf (CurrentAnalysisGroup.Members.Count > 0) Then
                    MyMdx = MyMdx & CurrentAnalysisGroup.MemberExpression
                End If
            End If

            ' Missing has no Case, so the last sibling adds no connector.
            Select Case CurrentAnalysisGroup.ExpressionConnector
                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.And
                    MyMdx = MyMdx & " AND |"

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.AndNot
                    MyMdx = MyMdx & " AND NOT |"

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.Or
                    MyMdx = MyMdx & " OR |"

                Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.OrNot
                    MyMdx = MyMdx & " OR NOT |"

            End Select
        Next CurrentTreeNode
    End Sub

#End Region 'Isolate Members

End Class
End Namespace
