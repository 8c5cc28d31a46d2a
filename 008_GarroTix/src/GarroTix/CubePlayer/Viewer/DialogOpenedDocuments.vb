' A pop-up switcher that lists the documents open in the main form's docking manager and brings
' the chosen one to the front. InitialiseControlState fills the list, one item per visible
' document of a known type, and preselects the active document. Alt+W moves the selection forward,
' wrapping at the end. When a key is released while Alt is no longer the only modifier held, the
' selected document is opened or the dialog is cancelled. The chosen row is held in
' mvarSelectedListItem, which is set by a mouse-down hit test or by that key release and is read
' by OnButtonOkClick. Nothing else fills the list, so InitialiseControlState has to run before the
' dialog is shown.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.DockingManager
Imports GarroTix.BIAnalysis.ABC
Namespace GarroTix.CubePlayer.Viewer
Public Class DialogOpenedDocuments
    Inherits Forms.FormBase.DialogPopupBaseNoTab

    ''' <summary>
    ''' The row OnButtonOkClick acts on. It is set by OnListViewControlMouseDown through NodeHitTest
    ''' or by the KeyUp handler from the current selection. While it is Nothing, or its Tag is
    ''' Nothing, OK does nothing.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem

#Region " Constructor "

    Public Sub New()
        MyBase.New()

        'Added to support the Windows Form Designer
        InitializeComponent()
        ' The form sees keys before the focused list view does, so the KeyDown and KeyUp handlers
        ' below can act on Enter, Escape and Alt+W.
        KeyPreview = True
        ' Any failure while setting captions, images or layout is swallowed, so the dialog is
        ' still constructed.
        Try

            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_OPENED_DOCUMENTS_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_OPENED_DOCUMENTS_TITLE

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            Me.Icon = FormMain.MainForm.Icon

            ' With OK and Cancel hidden, a choice is made by the keyboard or by double-clicking.
            ' The list fills the form, and the bottom panel shows the selected row's server,
            ' database and cube.
            ButtonOk.Visible = False
            ButtonCancel.Visible = False
            ListViewControl.Dock = DockStyle.Fill
            PanelBottom.Visible = True
            PanelTop.Visible = False


            LabelServer.Text = My.Resources.CubePlayerLocalization.ELEMENT_SERVER_NAME
            LabelDataBase.Text = My.Resources.CubePlayerLocalization.ELEMENT_DATABASE_NAME
            LabelCube.Text = My.Resources.CubePlayerLocalization.ELEMENT_CUBE_NAME

            ' With no header row, the list is a plain column of document titles.
            ListViewControl.HeaderStyle = ColumnHeaderStyle.None

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The list is a pop-up window without a caption, as the MDX suggestion list is: a window
    ''' manager does not activate it, so the main window keeps the keyboard and the Alt held since
    ''' Alt+W stays held while W moves the choice (on Mono an activated list lost the held Alt, and
    ''' the release of the next W chose the current document).
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Return FormMdxIntelliSense.AsPopup(MyBase.CreateParams)
        End Get
    End Property

#End Region

#Region " Controller members "

    ''' <summary>
    ''' Builds one row per document from the docking manager. Each row stores the document in its
    ''' Tag and its server, database and cube names in sub-items 1 to 3, and the row of the active
    ''' document is selected.
    ''' </summary>
    Friend Sub InitialiseControlState()
        Dim sServerName As String = ""
        Dim sDatabaseName As String = ""
        Dim sCubeName As String = ""

        Dim mySourcesDocument As Object = Nothing
        ' With no active document the method returns before the list is cleared, so any earlier
        ' rows remain.
        If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        mySourcesDocument = FormMain.MainForm.DockingManager.ActiveDocument

        ListViewControl.SmallImageList = FormMain.MainForm.ImageList16
        ' The drill-through image is appended to the main form's shared ImageList16 once, under a
        ' key, and reused on later calls.
        If Not ListViewControl.SmallImageList.Images.ContainsKey("DrillThrough") Then
            ' The shared list is modified only once, because the key check keeps later calls from
            ' adding a second copy.
            ListViewControl.SmallImageList.Images.Add("DrillThrough", FormMain.MainForm.GetDrillThroughIcon())
        End If
        Dim iIndexToDrillThroughIcon As Integer = ListViewControl.SmallImageList.Images.IndexOfKey("DrillThrough")

        ' Layout is suspended while rows are cleared and added, and resumed after the loop.
        ListViewControl.SuspendLayout()
        ListViewControl.Items.Clear()

        For Each DockContent As DockContent In FormMain.MainForm.DockingManager.Documents
            ' The names are reset for each document, so a type that supplies no names shows empty
            ' strings instead of the previous document's values.
            sServerName = ""
            sDatabaseName = ""
            sCubeName = ""

            Dim bAdd As Boolean = True

            ' Only the exact type names listed here are kept; any other type goes to Case Else and
            ' is left out. A type listed here but given no ImageIndex below keeps the default and
            ' shows no image.
            Select Case DockContent.GetType().FullName
                Case "GarroTix.CubePlayer.Viewer.FormStartPage"
                Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                Case "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                Case "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner"
                Case "GarroTix.CubePlayer.Viewer.FormQueryTableSubtotals1"
                Case "GarroTix.CubePlayer.Viewer.FormMDXQuerySource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryKPIResultsSource"
                Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
                Case "GarroTix.CubePlayer.Viewer.FormReportViewer"
                Case Else
                    bAdd = False
            End Select

            ' Hidden documents are left out even when their type is accepted.
            If bAdd AndAlso Not DockContent.IsHidden Then
                Dim lvItm As New ListViewItem
                lvItm.Text = DockContent.Text
                Select Case DockContent.GetType().FullName

                    Case "GarroTix.CubePlayer.Viewer.FormStartPage"
                        ' The numeric indices point into the shared ImageList16 set as
                        ' SmallImageList above.
                        lvItm.ImageIndex = 120
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        lvItm.ImageIndex = 114
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
                        Try
                            lvItm.ImageIndex = iIndexToDrillThroughIcon
                        Catch ex As Exception
                        End Try
                        ' Exit Select jumps past the remaining cases, and the row is still added,
                        ' with whatever names were set so far.
                        If DockContent Is Nothing Then Exit Select
                        Dim myDrillThrough As FormQueryDrillThrough = DirectCast(DockContent, FormQueryDrillThrough)
                        Dim qe As Solutions.QueryEditor = Nothing
                        If Not myDrillThrough Is Nothing AndAlso Not myDrillThrough.mvarQueryEditor Is Nothing Then
                            qe = myDrillThrough.mvarQueryEditor
                        End If
                        If Not qe Is Nothing Then
                            sServerName = qe.ServerName
                            sDatabaseName = qe.DatabaseName
                            sCubeName = qe.CubeName
                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                        lvItm.ImageIndex = 6
                        If DockContent.Tag Is Nothing Then Exit Select
                        ' The Tag must be exactly a QueryDesigner for the names to be read, but
                        ' the names themselves come from the form's QueryDesigner property.
                        If Not DockContent.Tag.GetType() Is GetType(Solutions.QueryDesigner) Then Exit Select
                        Dim myQueryDesigner As Solutions.QueryDesigner = CType(DockContent, FormQueryDesignerSource).QueryDesigner
                        If Not myQueryDesigner Is Nothing Then
                            sServerName = myQueryDesigner.ServerName
                            sDatabaseName = myQueryDesigner.DatabaseName
                            sCubeName = myQueryDesigner.CubeName
                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
                        lvItm.ImageIndex = 39
                    Case "GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource"
                        lvItm.ImageIndex = 39

                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                        lvItm.ImageIndex = 7
                        If DockContent.Tag Is Nothing Then Exit Select
                        ' Here the Tag is the source of the names, and it must be exactly a
                        ' QueryEditor.
                        If Not DockContent.Tag.GetType() Is GetType(Solutions.QueryEditor) Then Exit Select
                        Dim myQueryEditor As Solutions.QueryEditor = CType(CType(DockContent, FormQueryResultsSource).Tag, Solutions.QueryEditor)
                        If Not myQueryEditor Is Nothing Then
                            sServerName = myQueryEditor.ServerName
                            sDatabaseName = myQueryEditor.DatabaseName
                            sCubeName = myQueryEditor.CubeName
                        End If

                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                        lvItm.ImageIndex = 111
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                        lvItm.ImageIndex = 111

                    Case "GarroTix.CubePlayer.Viewer.FormABCAnalysisDesigner"
                        lvItm.ImageIndex = 163
                        If DockContent.Tag Is Nothing Then Exit Select
                        ' As with the designer, the exact Tag type gates the read, and the names
                        ' come from the form's ABCAnalysisParameter property.
                        If Not DockContent.Tag.GetType() Is GetType(ABCAnalysisParameter) Then Exit Select
                        Dim myABCAnalysisParams As ABCAnalysisParameter = CType(DockContent, FormABCAnalysisDesigner).ABCAnalysisParameter
                        If Not myABCAnalysisParams Is Nothing Then
                            sServerName = myABCAnalysisParams.ServerName
                            sDatabaseName = myABCAnalysisParams.DatabaseName
                            sCubeName = myABCAnalysisParams.CubeName
                        End If


                    Case "GarroTix.CubePlayer.Viewer.FormMDXQuerySource"
                        lvItm.ImageIndex = 7
                    Case "GarroTix.CubePlayer.Viewer.FormQueryKPIResultsSource"
                        ' Do Nothing
                    Case "GarroTix.CubePlayer.Viewer.FormQueryTableSubtotals1"
                        lvItm.ImageIndex = 156
                    Case "GarroTix.CubePlayer.Viewer.FormReportViewer"
                        lvItm.ImageIndex = 185
                End Select

                ' The DockContent kept in the Tag is what OnButtonOkClick casts back and shows.
                lvItm.Tag = DockContent
                ' Sub-items are added in the order server, database, cube, which gives indices 1,
                ' 2 and 3 as read by the Alt+W code in the KeyDown handler.
                lvItm.SubItems.Add(sServerName)
                lvItm.SubItems.Add(sDatabaseName)
                lvItm.SubItems.Add(sCubeName)
                ListViewControl.Items.Add(lvItm)

                ' A reference comparison with the active document selects its row and fills the
                ' bottom labels from it.
                If lvItm.Tag Is mySourcesDocument Then
                    lvItm.Selected = True
                    Me.LabelServerName.Text = sServerName
                    Me.LabelDBName.Text = sDatabaseName
                    Me.LabelCubeName.Text = sCubeName
                End If
            End If
        Next

        Dim dctActiveDoc As DockContent = Nothing
        Dim dctName As String = ""

        For Each dctActiveDoc In FormMain.MainForm.DockingManager.Documents
            dctName = dctActiveDoc.GetType().FullName
        Next

        ListViewControl.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Reached from Escape and from KeyUp when Alt is released without exactly one selected row.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        ' Closed, not hidden, so ShowDialog returns and the owner hands the keys on.
        MyBase.mvarDialogOk = False
        Me.Close()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)
        Try
            ' Errors from opening help are swallowed.
            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpContents(Me.Handle, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' OnButtonOkClick acts only on mvarSelectedListItem. Rows are added only by
    ''' InitialiseControlState with a DockContent Tag, so the cast holds for list rows.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub

        Dim myDockContent As DockContent = DirectCast(mvarSelectedListItem.Tag, DockContent)
        If myDockContent Is Nothing Then Exit Sub
        ' The document is brought to front before being shown, then the dialog closes with
        ' mvarDialogOk set to True.
        myDockContent.BringToFront()
        myDockContent.Show()

        MyBase.mvarDialogOk = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' A double-click reuses the row picked by the MouseDown hit test just before it. On empty
    ''' space that row is Nothing, and nothing happens.
    ''' </summary>
    Private Sub ListViewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        Me.OnButtonOkClick(Nothing, EventArgs.Empty)
    End Sub

    Private Sub OnListViewControlResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' The first column takes the whole width and the other three are set to zero, so only
            ' titles are visible. For example, a width of 300 gives 300, 0, 0, 0. If fewer than
            ' four columns exist, the index error is swallowed.
            ListViewControl.Columns(0).Width = ListViewControl.Width * (1.0 / 1)
            ListViewControl.Columns(1).Width = ListViewControl.Width * (0.0 / 1)
            ListViewControl.Columns(2).Width = ListViewControl.Width * (0.0 / 1)
            ListViewControl.Columns(3).Width = ListViewControl.Width * (0.0 / 1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' OK is disabled and the choice is cleared first, and OK is enabled again only when the click
    ''' lands on a row that has a Tag.
    ''' </summary>
    Private Sub OnListViewControlMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        ButtonOk.Enabled = False

        mvarSelectedListItem = Nothing
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub

        mvarSelectedListItem = Me.NodeHitTest(e.X, e.Y, ListViewControl)
        If mvarSelectedListItem Is Nothing Then Exit Sub
        ' A row with no Tag stays in mvarSelectedListItem, but OnButtonOkClick exits on it, and OK
        ' stays disabled.
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub

        ButtonOk.Enabled = (Not mvarSelectedListItem Is Nothing)
    End Sub

    ''' <summary>
    ''' Returns the row under the point only if the point also lies inside that row's Bounds, and
    ''' Nothing otherwise.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByVal MyListView As ListView) As System.Windows.Forms.ListViewItem
        Dim lvNode As ListViewItem = MyListView.GetItemAt(x, y)

        If Not lvNode Is Nothing Then
            Dim clickPoint As New Point()
            clickPoint.X = x
            clickPoint.Y = y
            Dim textBounds As Rectangle
            textBounds = lvNode.Bounds
            If textBounds.Contains(clickPoint) Then Return lvNode
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Enter runs OK only while OK is enabled, which happens after a mouse hit. Escape cancels.
    ''' Alt+W moves the selection, as traced below.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    If Not Me.ButtonOk.Enabled Then Exit Sub
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                Case Keys.Escape
                    OnButtonCancelClick(Nothing, EventArgs.Empty)

            End Select

            If FormMain.MainForm.SelectedLanguage = Connectors.MSOlap80.Constants.LanguageEnum.Spanish Then
                ' With no selection or several selected rows, the first row is selected. Otherwise
                ' the next row is selected, wrapping to 0. For example, with 3 rows and index 2
                ' selected, next is 3, which is greater than 2, so row 0 is selected.
                If e.Alt AndAlso e.KeyCode = Keys.W AndAlso ListViewControl.Items.Count > 0 Then
                    Dim sKeyValue As String = ""
                    If (ListViewControl.SelectedItems.Count <> 1) Then
                        ListViewControl.Items.Item(0).Selected = True
                    Else
                        Dim selectedItem As Integer = ListViewControl.SelectedItems(0).Index
                        Dim nextItem As Integer = selectedItem + 1
                        If nextItem > (ListViewControl.Items.Count - 1) Then nextItem = 0 'loop around
                        ' Clearing first leaves exactly one selected row, so SelectedItems(0)
                        ' below is the newly selected row.
                        ListViewControl.SelectedItems.Clear()
                        ListViewControl.Items.Item(nextItem).Selected = True
                    End If
                    ' The bottom labels follow the new selection, using sub-items 1 to 3 as set in
                    ' InitialiseControlState.
                    Me.LabelServerName.Text = ListViewControl.SelectedItems(0).SubItems(1).Text
                    Me.LabelDBName.Text = ListViewControl.SelectedItems(0).SubItems(2).Text
                    Me.LabelCubeName.Text = ListViewControl.SelectedItems(0).SubItems(3).Text
                End If
            Else
                ' The same cycling as above runs when the language is not Spanish.
                If e.Alt AndAlso e.KeyCode = Keys.W AndAlso ListViewControl.Items.Count > 0 Then
                    Dim sKeyValue As String = ""
                    If (ListViewControl.SelectedItems.Count <> 1) Then
                        ListViewControl.Items.Item(0).Selected = True
                    Else
                        Dim selectedItem As Integer = ListViewControl.SelectedItems(0).Index
                        Dim nextItem As Integer = selectedItem + 1
                        If nextItem > (ListViewControl.Items.Count - 1) Then nextItem = 0 'loop around
                        ListViewControl.SelectedItems.Clear()
                        ListViewControl.Items.Item(nextItem).Selected = True
                    End If
                    Me.LabelServerName.Text = ListViewControl.SelectedItems(0).SubItems(1).Text
                    Me.LabelDBName.Text = ListViewControl.SelectedItems(0).SubItems(2).Text
                    Me.LabelCubeName.Text = ListViewControl.SelectedItems(0).SubItems(3).Text
                End If
            End If
        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any key release while the held modifiers are not exactly Alt ends the switch. This includes
    ''' releasing Alt itself, and also holding Alt with Shift. With one selected row, that row is
    ''' opened through OnButtonOkClick; otherwise the dialog is cancelled.
    ''' </summary>
    Private Sub DialogOpenedDocuments_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If Control.ModifierKeys <> Keys.Alt Then

            If ListViewControl.SelectedItems.Count = 1 Then
                ' The keyboard selection is copied into mvarSelectedListItem because
                ' OnButtonOkClick reads only that field.
                mvarSelectedListItem = ListViewControl.SelectedItems(0)
                OnButtonOkClick(sender, EventArgs.Empty)
            Else
                OnButtonCancelClick(sender, EventArgs.Empty)
            End If
        End If
    End Sub

#End Region

    Private Sub PanelBottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelBottom.Paint

    End Sub

    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub LabelDBName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelDBName.Click

    End Sub
End Class

End Namespace
