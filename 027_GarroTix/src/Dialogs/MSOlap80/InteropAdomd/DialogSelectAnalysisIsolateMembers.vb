' Lets the user pick which Analysis Services members to isolate for one measure, and returns the
' picks as a CPIsolateAnalysisMembers collection. The constructor stores the members object and
' the measure, then localises captions and picks a visual style. On first activation the list view
' is filled from the members object and every row is checked. Row checks, mouse clicks and the
' check-all or uncheck-all commands keep the OK button enabled only while some row is checked. OK
' turns each checked row into an AND-connected isolate member and hides the form; callers then
' read CPIsolateAnalysisMembers.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.Desc.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.Constants




Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogSelectAnalysisIsolateMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Declaration"
    ''' <summary>
    ''' True until the first Activated event has filled the list, so the list is built only once per
    ''' dialog.
    ''' </summary>
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' While True, OnListViewControlItemChecked ignores check changes, so filling the list and bulk
    ''' checking or unchecking don't run the per-item handler for every row.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Row to re-select after UpdateButtonStatus clears the selection; set by a check change or by
    ''' a mouse click on a row.
    ''' </summary>
    Private mvarSelectedListItem As System.Windows.Forms.ListViewItem
    Private mvarCPIsolateMembers As CPIsolateAnalysisMembers
    ''' <summary>
    ''' Held as Object because it may be a QueryTableParserMembers or a QueryAdomdCellMembers;
    ''' InitailiseControlState tells them apart by exact runtime type.
    ''' </summary>
    Private mvarMembers As Object
    ''' <summary>
    ''' Measure passed to every CPIsolateAnalysisMember that OK builds.
    ''' </summary>
    Private mvarMeasure As String
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Only stores the arguments, so the list stays empty until the form is first activated.
    ''' KeyPreview lets OnMeKeyDown see Enter, Escape and F1 before the focused control does.
    ''' </summary>
    Public Sub New(ByRef MyMembers As Object, ByRef MyMeasure As String)
        MyBase.New()
        Me.InitializeComponent()
        Me.KeyPreview = True
        Me.mvarMembers = MyMembers
        Me.mvarPrepare = True
        Me.mvarFirstPass = True
        Me.mvarSelectedListItem = Nothing
        Me.mvarMeasure = MyMeasure
        ' A failed resource lookup is swallowed, and the captions then keep their designer text.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.TSCheckAll.Text = My.Resources.CubePlayerLocalization.MENU_CHECK_ALL
            Me.TSUncheckAll.Text = My.Resources.CubePlayerLocalization.MENU_UNCHECK_ALL
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

        Catch ex As Exception
        End Try
        Call InitColors()
    End Sub

    ''' <summary>
    ''' Maps the current ToolStripManager renderer type to a form visual style, with Office2010Blue
    ''' for any other renderer.
    ''' </summary>
    Sub InitColors()
        Try
            Const ID_DEFAULT As Integer = 0
            Const ID_DEFAULT_BLACK As Integer = 1
            Const ID_DEFAULT_2007 As Integer = 2
            Const ID_DEFAULT_SILVER As Integer = 3


            Dim RendererVer As Integer = ID_DEFAULT

            ' Each comparison is on the exact type, so a subclass of these renderers falls through
            ' to the default style.
            If ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                RendererVer = ID_DEFAULT_BLACK
            ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Then
                RendererVer = ID_DEFAULT_2007
            ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                RendererVer = ID_DEFAULT_SILVER
            End If

            Select Case RendererVer
                Case ID_DEFAULT_BLACK
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                Case ID_DEFAULT_2007
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = System.Drawing.Color.White
                Case ID_DEFAULT_SILVER
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' Runs for every case, so the back colour ends up White whatever style was chosen, and
            ' the Catch does the same on failure.
            Me.BackColor = Color.White

        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

#End Region

#Region "Other routines"

    ''' <summary>
    ''' Fills the list view from mvarMembers, with one row per member. Each row's Tag keeps the
    ''' source object for OnButtonOk, and every row starts checked.
    ''' </summary>
    Private Sub InitailiseControlState()
        Dim mvarListItem As System.Windows.Forms.ListViewItem
        Dim mvarMemberParse As QueryTableParserMember
        Dim mvarParserMembers As QueryTableParserMembers
        Dim mvarMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim mvarQueryAdomdCellMembers As QueryAdomdCellMembers
        Me.Cursor = Cursors.WaitCursor
        Me.mvarFirstPass = True
        Try
            ' Every early exit jumps to ExitRoutine, so mvarFirstPass is cleared and the cursor
            ' restored even when nothing is added.
            If Me.mvarMembers Is Nothing Then GoTo ExitRoutine

            Me.ListViewControl.SmallImageList = Me.ImageList16Olap

            Select Case True
                ' Matches only the exact type. A members object of any other type adds no rows,
                ' but the check-all step still runs.
                Case Me.mvarMembers.GetType Is GetType(QueryTableParserMembers)
                    mvarParserMembers = mvarMembers
                    If mvarParserMembers Is Nothing Then GoTo ExitRoutine
                    If mvarParserMembers.Count <= 0 Then GoTo ExitRoutine
                    Me.ListViewControl.BeginUpdate()
                    For Each mvarMemberParse In mvarParserMembers
                        ' Parser entries without an ADOMD member get no row, because OK could not
                        ' build an isolate member from them.
                        If mvarMemberParse.Member Is Nothing = False Then
                            mvarListItem = Me.ListViewControl.Items.Add(mvarMemberParse.Caption)
                            ' Image 33 of ImageList16Olap, set on rows of both source kinds.
                            mvarListItem.ImageIndex = 33
                            mvarListItem.Tag = mvarMemberParse
                        End If
                    Next
                    Me.ListViewControl.EndUpdate()

                Case Me.mvarMembers.GetType Is GetType(QueryAdomdCellMembers)
                    mvarQueryAdomdCellMembers = mvarMembers
                    If mvarQueryAdomdCellMembers Is Nothing Then GoTo ExitRoutine
                    If mvarQueryAdomdCellMembers.Count <= 0 Then GoTo ExitRoutine
                    Me.ListViewControl.BeginUpdate()
                    For Each mvarMember In mvarQueryAdomdCellMembers
                        mvarListItem = Me.ListViewControl.Items.Add(mvarMember.Caption)
                        mvarListItem.ImageIndex = 33
                        mvarListItem.Tag = mvarMember
                    Next
                    Me.ListViewControl.EndUpdate()
            End Select
            ' Checks every new row, which also sets the initial OK button state through
            ' UpdateButtonStatus.
            Me.OnTSCheckAll(Nothing, EventArgs.Empty)

        Catch ex As Exception
        End Try
ExitRoutine:
        Me.mvarFirstPass = False
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' On an empty list the Exit Sub inside Try leaves the routine at once, skipping
    ''' UpdateButtonStatus, so OK keeps its current state.
    ''' </summary>
    Private Sub OnTSCheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSCheckAll.Click
        Dim mvarListItem As System.Windows.Forms.ListViewItem
        Try
            If Me.ListViewControl.Items Is Nothing Then Exit Sub
            If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

            ' Suppresses the ItemChecked handler during the bulk change, so the button state is
            ' computed once after the loop instead of once per row.
            Me.mvarFirstPass = True
            Me.ListViewControl.BeginUpdate()
            For Each mvarListItem In Me.ListViewControl.Items
                mvarListItem.Checked = True
            Next
            Me.ListViewControl.EndUpdate()
            Me.mvarFirstPass = False
        Catch ex As Exception
        End Try
        Me.mvarFirstPass = False


        Me.UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Mirror of OnTSCheckAll. After it runs, UpdateButtonStatus finds no checked row and disables
    ''' OK.
    ''' </summary>
    Private Sub OnTSUncheckAll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSUncheckAll.Click
        Dim mvarListItem As System.Windows.Forms.ListViewItem
        Try
            If Me.ListViewControl.Items Is Nothing Then Exit Sub
            If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

            Me.mvarFirstPass = True
            Me.ListViewControl.BeginUpdate()
            For Each mvarListItem In Me.ListViewControl.Items
                mvarListItem.Checked = False
            Next
            Me.ListViewControl.EndUpdate()
            Me.mvarFirstPass = False
        Catch ex As Exception
        End Try
        Me.mvarFirstPass = False

        Me.UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' OK is disabled first, so any early exit or exception leaves it disabled.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim mvarItemCount As Integer
        Dim mvarListItem As System.Windows.Forms.ListViewItem
        Try
            Me.ButtonOk.Enabled = False
            If Me.ListViewControl.Items Is Nothing Then Exit Sub
            If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

            mvarItemCount = 0
            For Each mvarListItem In Me.ListViewControl.Items
                If mvarListItem.Checked = True Then
                    mvarItemCount = mvarItemCount + 1
                    ' Stops at the first checked row, so mvarItemCount is only ever 0 or 1, which
                    ' is enough for the enabled test.
                    Exit For
                End If
            Next
            Me.ButtonOk.Enabled = (mvarItemCount > 0)

            ' Clearing and reapplying the selection keeps the remembered row highlighted after a
            ' check change or a click.
            If Not mvarSelectedListItem Is Nothing Then
                Me.ListViewControl.SelectedItems.Clear()
                mvarSelectedListItem.Selected = True
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Filling on the first Activated event, not in the constructor, means the form already has its
    ''' handle and layout when rows are added.
    ''' </summary>
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Me.mvarPrepare Then
            Me.mvarPrepare = False
            If Me.mvarMembers Is Nothing = False Then
                Me.InitailiseControlState()
            End If
        End If
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Select Case True runs the first branch whose condition holds; other keys do nothing.
        Select Case True
            Case e.KeyCode = Keys.Enter
                Me.OnButtonOkClick(Nothing, EventArgs.Empty)
            Case e.KeyCode = Keys.Escape
                Me.OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case e.KeyCode = Keys.F1
                Me.OnButtonHelpClick(Nothing, EventArgs.Empty)
            Case Else
        End Select
    End Sub


    Private Sub OnListViewControlItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewControl.ItemChecked
        ' Check changes made by InitailiseControlState, OnTSCheckAll or OnTSUncheckAll arrive here
        ' with mvarFirstPass True and are ignored.
        If Me.mvarFirstPass Then Exit Sub
        Me.mvarSelectedListItem = Nothing
        If e.Item Is Nothing = False Then
            ' The row whose check box changed becomes the remembered selection, so
            ' UpdateButtonStatus re-selects it.
            Me.mvarSelectedListItem = e.Item
        End If
        Me.UpdateButtonStatus()
    End Sub

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' Keeps the single column at 95% of the control width, for example 380 pixels for a
            ' 400-pixel list. The Catch covers a list with no columns.
            Me.ListViewControl.Columns.Item(0).Width = CInt(Me.ListViewControl.Width * 0.95)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the remembered row and refreshes the button first, so a click on empty space leaves
    ''' nothing selected.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        Me.mvarSelectedListItem = Nothing
        Me.UpdateButtonStatus()
        If Me.ListViewControl.Items Is Nothing Then Exit Sub
        If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

        Me.mvarSelectedListItem = Me.ListHitTest(e.X, e.Y)
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        ' Runs again only for a hit row with a Tag, to select the row just clicked.
        Me.UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Returns the row under the point only if the point also lies inside that row's Bounds;
    ''' otherwise it returns Nothing.
    ''' </summary>
    Private Function ListHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.ListViewItem
        Dim mvarListViewItem As System.Windows.Forms.ListViewItem
        Dim mvarRectangle As System.Drawing.Rectangle
        Dim mvarPoint As System.Drawing.Point
        mvarListViewItem = Me.ListViewControl.GetItemAt(x, y)
        If Not mvarListViewItem Is Nothing Then
            mvarPoint = New System.Drawing.Point
            mvarPoint.X = x
            mvarPoint.Y = y
            mvarRectangle = mvarListViewItem.Bounds
            If mvarRectangle.Contains(mvarPoint) Then
                Return mvarListViewItem
            End If
        End If
        Return Nothing
    End Function

#End Region

#Region "Public functions"
    ''' <summary>
    ''' Assigns button images from ImageList16 and the form icon; a failure leaves them unset and is
    ''' swallowed.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Public properties"
    ''' <summary>
    ''' Nothing until OK has been pressed at least once. After that it holds the collection built by
    ''' the latest OK press, which may be empty if validation failed.
    ''' </summary>
    Public ReadOnly Property CPIsolateAnalysisMembers() As CPIsolateAnalysisMembers
        Get
            Return Me.mvarCPIsolateMembers
        End Get
    End Property



#End Region

#Region "Form buttons actions"

    ''' <summary>
    ''' Clears the dialog result flag and only hides the form, so the caller can still read its
    ''' state.
    ''' </summary>
    Private Shadows Sub OnButtonCancel(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Try
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Culture name "hr-HR" opens the Croatian help topic. Any other name, or no culture at all,
    ''' opens the English one.
    ''' </summary>
    Private Shadows Sub OnButtonHelp(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            Dim mvarLanguage As String
            If My.Resources.CubePlayerLocalization.Culture Is Nothing = False Then
                mvarLanguage = My.Resources.CubePlayerLocalization.Culture.Name.ToString
                Select Case mvarLanguage
                    Case "hr-HR"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.QuerySelectForm, LanguageEnum.Croatian)
                        Exit Sub
                    Case ""
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.QuerySelectForm, LanguageEnum.English)
                        Exit Sub
                    Case Else
                End Select
            End If
            HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Connectors.MSOlap80.Constants.HTMLHelp.Mappings.QuerySelectForm, LanguageEnum.English)
        Catch ex As Exception
        End Try
    End Sub

    Private Shadows Sub OnButtonOk(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim mvarListItem As System.Windows.Forms.ListViewItem
        Dim mvarCPIsolateAnalysisMember As CPIsolateAnalysisMember
        Dim mvarMember As Microsoft.AnalysisServices.AdomdClient.Member

        ' A new collection on every press, so picks from an earlier press that failed validation
        ' don't carry over.
        Me.mvarCPIsolateMembers = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMembers

        ' With no rows the routine exits here, and the dialog stays open without a message.
        If Me.ListViewControl.Items Is Nothing Then Exit Sub
        If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

        For Each mvarListItem In Me.ListViewControl.Items
            If mvarListItem.Checked = True AndAlso mvarListItem.Tag Is Nothing = False Then
                mvarCPIsolateAnalysisMember = Nothing

                ' A row yields an isolate member if its Tag is a parser member with a non-null
                ' Member, or an ADOMD Member itself. Tags of any other type are skipped.
                Select Case True
                    Case mvarListItem.Tag.GetType Is GetType(QueryTableParserMember)
                        If CType(mvarListItem.Tag, QueryTableParserMember).Member Is Nothing = False Then
                            mvarMember = CType(mvarListItem.Tag, QueryTableParserMember).Member
                            mvarCPIsolateAnalysisMember = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember(mvarMember, mvarMeasure)
                        End If
                    Case mvarListItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        mvarMember = CType(mvarListItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                        mvarCPIsolateAnalysisMember = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember(mvarMember, mvarMeasure)
                End Select

                If Not mvarCPIsolateAnalysisMember Is Nothing Then
                    ' Every selected member is joined with AND.
                    mvarCPIsolateAnalysisMember.ExpressionConnector = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPIsolateAnalysisMember.ExpressionConnectorEnum.cpIsolateMemberAND
                    Me.mvarCPIsolateMembers.Add(mvarCPIsolateAnalysisMember, True)
                End If
            End If
        Next

        ' Reached when no checked row produced a member; the form stays open so the user can
        ' change the picks.
        If Me.mvarCPIsolateMembers.Count = 0 Then
            MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Sets the result flag and only hides the form, so the caller can read
        ' CPIsolateAnalysisMembers afterwards.
        Me.mvarDialogOk = True
        Me.Hide()
    End Sub

#End Region


End Class
End Namespace
