' Provides a docked window that shows KPI results and handles closing, printing and the tab
' context menu for it. Shared resources such as image lists, the language, the docking manager and
' the status panel come from FormMain.MainForm. Printing has two forms: a document built from the
' KPI grid, or a picture of the whole viewer panel. The two print-setup handlers pass the matching
' builder method as a delegate to a FormQueryPrintSource window, which calls it back to produce
' the preview. Query events from the KPI table reset the status panel and the main menus once a
' query finishes or fails.
Imports GarroTix.CubePlayer.Common

Imports SP2_ADOMD = GarroTix.Controls.MSOlap80.InteropAdomd
Imports SP2_CON = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports SP2_CON_SOL = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryKPIResultsSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormKPIResultSource

#Region "Constructor"
        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Icon loading is wrapped so that a failure to get the KPI icon leaves the default
            ' icon and does not stop the form from being built.
            Try
                Me.Icon = FormMain.MainForm.GetKPIIcon
            Catch ex As Exception
            End Try

            ' These image lists and the language are copied from the main form before
            ' InitialiseControls runs, so the base class can use them while it sets up its
            ' controls.
            Me.ImageList16 = FormMain.MainForm.ImageList16
            Me.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            Me.ImageList16KPI = FormMain.MainForm.ImageList16KPI
            Me.ImageList32KPI = FormMain.MainForm.ImageList32KPI
            Me.SelectedLanguage = FormMain.MainForm.SelectedLanguage

            ' Add any initialization after the InitializeComponent() call.

            InitialiseControls()
            ' Assigned after InitialiseControls so the popup menu exists by the time it is
            ' attached to the tab.
            Me.TabPageContextMenuStrip = Me.TabPagePopupMenu

        End Sub

#End Region


#Region "CodeStudio Declarations"

#Region "Methods"
        ''' <summary>
        ''' The docking framework closes this content through the same path as the menu Close item.
        ''' </summary>
        Public Overrides Sub CloseContent()
            OnClose(Nothing, EventArgs.Empty)
        End Sub

#End Region

#End Region


#Region "Methods"

        ''' <summary>
        ''' Hides and closes this form, then gives focus to whatever content is now active in the
        ''' pane it sat in. Any exception is swallowed, so a close that fails partway leaves no
        ''' error message.
        ''' </summary>
        Public Sub OnClose(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Try
                ' The pane is captured before hiding and closing, so it can still be reached once
                ' this form has left it.
                Dim p As GarroTix.DockingManager.DockPane = Me.DockHandler.PanelPane
                Me.DockHandler.Hide()
                ' Close is skipped if the form was already disposed, so a second close request
                ' does not touch a disposed handler.
                If Not Me.IsDisposed Then Me.DockHandler.Close()
                If p Is Nothing Then Exit Sub
                ' Activation is skipped for auto-hide panes, and when the pane has no content left
                ' to activate.
                If Not FormMain.MainForm.IsDockStateAutoHide(p.DockState) AndAlso p.ActiveContent IsNot Nothing Then p.ActiveContent.DockHandler.Activate()
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Builds the grid print document and sends it straight to the printer, with no preview.
        ''' </summary>
        Public Sub OnPrint(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Try
                Dim myPrintDocument As New SP2_ADOMD.QueryContextPrintDocument
                'generating print document
                Dim bCurrentCD As Cursor = FormMain.MainForm.Cursor
                ' A wait cursor is shown while the document is built.
                ' GeneratePrintDocumentContents catches its own errors, so the cursor is restored
                ' even when building fails.
                FormMain.MainForm.Cursor = Cursors.WaitCursor
                GeneratePrintDocumentContents(myPrintDocument)
                'remove the wait (hour glass) mouse cursor 
                FormMain.MainForm.Cursor = bCurrentCD
                'send print document to printer
                myPrintDocument.Print(myPrintDocument.PageLayout.PageSettings.ToPageSettings.PrinterSettings, True)
            Catch ex As System.ComponentModel.Win32Exception
                ' This error code is shown as the printer-not-found message. Every other Win32
                ' error falls through to the generic message with the exception text added.
                If ex.ErrorCode = &H80004005 Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN & " " & ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Catch ex As Exception
                ' Any other failure, including one raised while printing, gets the same generic
                ' message.
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN & " " & ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Fills a print document with an optional heading, a title page and the KPI grid. It is
        ''' called directly by OnPrint and through the delegate handed to the print-setup window.
        ''' Me.Tag must hold an SP2_CON.KPIs, because both the heading and SetDocumentInfo cast it
        ''' directly.
        ''' </summary>
        Private Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As SP2_ADOMD.QueryContextPrintDocument)
            Try
                Dim savedDock As DockStyle = Me.MainPanelViewer.Dock
                ' The viewer panel is undocked while the document is generated. The Finally block
                ' puts it back to Fill, whatever its earlier Dock value was.
                Me.MainPanelViewer.Dock = DockStyle.None

                With MyPrintDocument
                    ' Document information must be set before StartDoc, because the title page
                    ' below reads DocumentInfo.Title.
                    SetDocumentInfo(.DocumentInfo)
                    .StartDoc()

                    'set a default text 
                    If .PageSettingsExtended.IncludeObjectProperties Then
                        ' A child style is added, so the 16-point bold font changes only this
                        ' heading and leaves the document's base style alone.
                        Dim s As C1.C1Preview.Style = MyPrintDocument.Style.Children.Add()
                        s.Font = New System.Drawing.Font(s.Font.FontFamily, 16, FontStyle.Bold)
                        .RenderBlockText(DirectCast(Me.Tag, SP2_CON.KPIs).Database.Name & " KPIs", s)
                        .RenderBlockText(" ")
                    End If

                    .GenerateTitlePage(.DocumentInfo.Title)
                    ' The grid is rendered from the live grid control, so the printout shows
                    ' whatever the grid displays at this moment.
                    .InsertC1FlexGrid(Me.KPITableSource.GridQueryControl)
                End With
            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Finally
                Me.MainPanelViewer.Dock = DockStyle.Fill
                ' EndDoc is in Finally, so the document is always closed, even when building it
                ' throws.
                MyPrintDocument.EndDoc()
            End Try
        End Sub

        ''' <summary>
        ''' Opens a preview window for the grid print document, docked as a document tab next to
        ''' this form.
        ''' </summary>
        Public Sub OnPrintSetup(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Dim strDocumentTitle As String = "PP"

            Try
                'exit when no document exists
                If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then Exit Sub
                ' Nothing happens unless an active document exists and carries a Tag, because that
                ' Tag is copied to the print window below.
                If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

                ' The preview window calls GeneratePrintDocumentContents back to build its
                ' content.
                Dim formPrintSetup As New FormQueryPrintSource(AddressOf GeneratePrintDocumentContents)

                If Not Me.Tag Is Nothing Then
                    ' IsSubclassOf is false for BaseObject itself, so the item name is appended
                    ' only when the Tag is a type derived from it.
                    If Me.Tag.GetType.IsSubclassOf(GetType(SP2_CON_SOL.BaseObject)) Then strDocumentTitle &= "_" & DirectCast(Me.Tag, SP2_CON_SOL.BaseObject).ItemName
                End If
                ' Long titles are cut to 15 characters and "..." is added. For example,
                ' "PP_SalesOverview" (16 characters) becomes "PP_SalesOvervie...", while
                ' "PP_Sales" is kept as it is.
                If strDocumentTitle.Length > 15 Then
                    formPrintSetup.Text = strDocumentTitle.Substring(0, System.Math.Min(15, strDocumentTitle.Length)) & "..."
                Else
                    formPrintSetup.Text = strDocumentTitle
                End If
                formPrintSetup.TabText = formPrintSetup.Text
                formPrintSetup.DockAreas = DockingManager.DockAreas.Document
                formPrintSetup.DockPadding.All = 0
                formPrintSetup.CloseButton = True
                formPrintSetup.HideOnClose = False
                formPrintSetup.DockPanel = FormMain.MainForm.DockingManager

                ' The print window takes the Tag of the active document, which need not be this
                ' form.
                formPrintSetup.Tag = FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag
                ' The pane is passed on only when this form has one, so the window opens in the
                ' same pane.
                If Not Me.PanelPane Is Nothing Then formPrintSetup.PanelPane = Me.PanelPane
                formPrintSetup.DockState = DockingManager.DockState.Document
                formPrintSetup.Show(FormMain.MainForm.DockingManager)

                ' DisplayDocument runs after Show, so the window is already docked when it builds
                ' its preview.
                formPrintSetup.DisplayDocument()
            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Works like OnPrintSetup but previews a picture of the viewer panel. Here the pane is
        ''' assigned even when it is Nothing.
        ''' </summary>
        Public Sub OnPrintPicture(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Dim strDocumentTitle As String = "PP"

            Try
                'exit when no document exists
                If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then Exit Sub
                If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

                ' The preview window calls GeneratePrintDocumentContentsAsImage back to build its
                ' content.
                Dim formPrintSetup As New FormQueryPrintSource(AddressOf GeneratePrintDocumentContentsAsImage)

                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(SP2_CON_SOL.BaseObject)) Then strDocumentTitle &= "_" & DirectCast(Me.Tag, SP2_CON_SOL.BaseObject).ItemName
                End If
                If strDocumentTitle.Length > 15 Then
                    formPrintSetup.Text = strDocumentTitle.Substring(0, System.Math.Min(15, strDocumentTitle.Length)) & "..."
                Else
                    formPrintSetup.Text = strDocumentTitle
                End If
                formPrintSetup.TabText = formPrintSetup.Text

                formPrintSetup.DockAreas = DockingManager.DockAreas.Document
                formPrintSetup.DockPadding.All = 0
                formPrintSetup.CloseButton = True
                formPrintSetup.HideOnClose = False
                formPrintSetup.DockPanel = FormMain.MainForm.DockingManager

                formPrintSetup.Tag = FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag
                formPrintSetup.DockState = DockingManager.DockState.Document
                formPrintSetup.PanelPane = Me.PanelPane
                formPrintSetup.Show(FormMain.MainForm.DockingManager)

                formPrintSetup.DisplayDocument()
            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Builds a one-page landscape document holding a bitmap snapshot of the viewer panel,
        ''' scaled to fit the page.
        ''' </summary>
        Private Sub GeneratePrintDocumentContentsAsImage(ByVal MyPrintDocument As SP2_ADOMD.QueryContextPrintDocument)
            Try
                With MyPrintDocument
                    ' Layout, document information and units are set before StartDoc so that they
                    ' apply to the whole document.
                    .PageLayouts.Default.PageSettings.Landscape = True
                    SetDocumentInfo(.DocumentInfo)
                    .DefaultUnit = C1.C1Preview.UnitTypeEnum.Mm
                    .StartDoc()
                    If Not Me.Tag Is Nothing Then
                        ' The item name replaces the "<database> KPIs" title set by
                        ' SetDocumentInfo whenever the Tag derives from BaseObject.
                        If Me.Tag.GetType.IsSubclassOf(GetType(SP2_CON_SOL.BaseObject)) Then .DocumentInfo.Title = DirectCast(Me.Tag, SP2_CON_SOL.BaseObject).ItemName
                    End If
                    .GenerateTitlePage(.DocumentInfo.Title)


                    Me.MainPanelViewer.Dock = DockStyle.None
                    ' With a pane, the panel takes the pane's position and size less 5 pixels each
                    ' way. Without one, the page's width and height values are taken directly as
                    ' pixel sizes.
                    If Not Me.PanelPane Is Nothing Then
                        Me.MainPanelViewer.Left = Me.PanelPane.Left
                        Me.MainPanelViewer.Top = Me.PanelPane.Top
                        Me.MainPanelViewer.Width = Me.PanelPane.Width - 5
                        Me.MainPanelViewer.Height = Me.PanelPane.Height - 5
                    Else
                        Me.MainPanelViewer.Width = CInt(.PageLayout.PageSettings.Width.Value)
                        Me.MainPanelViewer.Height = CInt(.PageLayout.PageSettings.Height.Value)
                    End If

                    Dim image As Bitmap
                    Using panelGraphics As Graphics = Me.MainPanelViewer.CreateGraphics
                        ' The bitmap is created from the panel's Graphics, so it uses the panel's
                        ' screen resolution.
                        image = New Bitmap(Me.MainPanelViewer.Width, Me.MainPanelViewer.Height, panelGraphics)
                    End Using
                    ' DrawToBitmap renders the panel and its child controls, so the snapshot holds
                    ' the whole viewer as laid out by the sizes set above.
                    Me.MainPanelViewer.DrawToBitmap(image, New Rectangle(0, 0, Me.MainPanelViewer.Width, Me.MainPanelViewer.Height))

                    ' Best fit with a kept aspect ratio scales the snapshot into the page area
                    ' without distorting it, and centres it across the page.
                    Dim ia As New C1.C1Preview.ImageAlign
                    ia.BestFit = True
                    ia.AlignHorz = C1.C1Preview.ImageAlignHorzEnum.Center
                    ia.KeepAspectRatio = True

                    .RenderBlockImage(image, "100%", "100%", ia)
                    ' EndDoc sits inside the Try block here, so it runs only after the image has
                    ' been rendered.
                    .EndDoc()
                End With

            Catch ex As Exception
                If Not ex.InnerException Is Nothing Then
                    MessageBox.Show(ex.Message & "--" & ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Finally
                ' The panel is docked back to Fill in every case, which undoes the size changes
                ' made for the snapshot.
                Me.MainPanelViewer.Dock = DockStyle.Fill
            End Try
        End Sub



        ''' <summary>
        ''' Receives state notifications from the KPI table control and reflects them in the main
        ''' window.
        ''' </summary>
        Public Overrides Sub OnControlKPITableSource(ByRef MySender As GarroTix.Controls.MSOlap80.InteropAdomd.ControlKPITableSource, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.ControlKPITableSource.PropertyEnum, ByRef MyData As Object)
            Select Case MyProperty
                Case SP2_ADOMD.ControlKPITableSource.PropertyEnum.ExecutingQuery
                    ' The status panel shows "executing" from the start of a query until
                    ' ExecutionCompleted or ErrorQuery clears it.
                    FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_EXECUTING)
                ' A finished query and a failed query are handled the same way: the status text is
                ' cleared and the main UI state is refreshed.
                Case SP2_ADOMD.ControlKPITableSource.PropertyEnum.ExecutionCompleted, SP2_ADOMD.ControlKPITableSource.PropertyEnum.ErrorQuery
                    'reset the state panel
                    FormMain.MainForm.SetPanelStatus("")
                    ' The menus and toolbars are rebuilt only when the main form is not in its
                    ' tab-checking state.
                    If Not FormMain.MainForm.IsTabChecking Then
                        FormMain.MainForm.InitialiseMenuState()
                        FormMain.MainForm.InitialiseGeneralToolbar()
                        FormMain.MainForm.InitialiseApplicationToolbar()
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Requires Me.Tag to be an SP2_CON.KPIs. The title is "&lt;database name&gt; KPIs", and
        ''' the author and creator are both the current solution user.
        ''' </summary>
        Private Sub SetDocumentInfo(ByVal MyDocInfo As C1.C1Preview.DocumentInfo)
            With MyDocInfo
                .Title = DirectCast(Me.Tag, SP2_CON.KPIs).Database.Name & " KPIs"
                .Author = FormMain.MainForm.SolutionClient.UserName
                .Comment = ""
                .CreationTime = Now
                .Creator = FormMain.MainForm.SolutionClient.UserName
            End With
        End Sub


        ''' <summary>
        ''' True whenever the KPI table control exists. Derived forms may override this.
        ''' </summary>
        Public Overridable ReadOnly Property IsTableDisplayEnabled() As Boolean
            Get
                If Me.KPITableSource Is Nothing Then Return False
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the tab popup menu each time: it resets the captions, always enables Close, and
        ''' enables the two close-all items only when more than one visible content shares this
        ''' pane.
        ''' </summary>
        Public Overrides Sub InitialisePopupMenu()

            Try
                'set all the control states to false
                Me.MenuClose.Enabled = False
                Me.MenuCloseAll.Enabled = False
                ' All items start disabled, so any failure below leaves only the items already
                ' enabled.
                Me.MenuCloseAllExceptMe.Enabled = False

                'set all the veributions 
                Me.MenuClose.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_CLOSE
                Me.MenuCloseAll.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS
                Me.MenuCloseAllExceptMe.Text = My.Resources.CubePlayerLocalization.ELEMENT_CLOSE_ALL_BUT_THIS
                Me.MenuClose.Enabled = True

                If Not Me.DockHandler.PanelPane Is Nothing AndAlso Not Me.DockHandler.PanelPane.Contents Is Nothing Then
                    ' Only visible contents are counted. For example, a pane with three contents,
                    ' two of them hidden, gives a count of 1, and both close-all items stay
                    ' disabled.
                    If Me.DockHandler.PanelPane.Contents.Count > 1 Then

                        Dim count As Integer = 0
                        For Each d As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                            If Not d.DockHandler.IsHidden Then count = count + 1
                        Next
                        Me.MenuCloseAll.Enabled = count > 1
                        Me.MenuCloseAllExceptMe.Enabled = count > 1
                    End If
                End If

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Goes through OnClose so that the next content in the pane is activated.
        ''' </summary>
        Private Sub MenuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClose.Click
            Me.OnClose(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Closes every content in this pane, this form included, through the main form.
        ''' </summary>
        Private Sub MenuCloseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCloseAll.Click

            Try
                If Not Me.DockHandler.PanelPane Is Nothing AndAlso Not Me.DockHandler.PanelPane.Contents Is Nothing Then
                    If Me.DockHandler.PanelPane.Contents.Count > 0 Then
                        'create a collection and add forms
                        Dim c As New ArrayList
                        For Each d As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                            c.Add(d)
                        Next
                        'cancel if no
                        If c.Count = 0 Then Exit Sub
                        'call the close windows 
                        FormMain.MainForm.CloseDocumentsForThisPanel(c, False)
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Closes every content in this pane except the activated one, then reactivates this form.
        ''' </summary>
        Private Sub MenuCloseAllExceptMe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuCloseAllExceptMe.Click

            Try
                If Not Me.DockHandler.PanelPane Is Nothing AndAlso Not Me.DockHandler.PanelPane.Contents Is Nothing Then
                    If Me.DockHandler.PanelPane.Contents.Count > 0 Then
                        'create a collection and add forms
                        Dim c As New ArrayList
                        For Each d As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                            ' Only the activated content is left out. It is taken to be this form,
                            ' since the menu was opened from its tab.
                            If Not d.DockHandler.IsActivated Then c.Add(d)
                        Next

                        If c.Count = 0 Then Exit Sub

                        Dim b As Boolean
                        Dim ee As System.Collections.IEnumerator
                        ee = c.GetEnumerator
                        ' Each item is matched on its exact runtime type, so subclasses of the
                        ' listed forms are not matched. Contents of any type not listed stay open.
                        ' b is always True, so each test reduces to the type comparison.
                        While ee.MoveNext
                            If Not ee.Current Is Nothing Then
                                b = True
                                If b = (ee.Current.GetType Is GetType(FormStartPage)) Then
                                    DirectCast(ee.Current, FormStartPage).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryDashboardSource)) Then
                                    DirectCast(ee.Current, FormQueryDashboardSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryDesignerSource)) Then
                                    DirectCast(ee.Current, FormQueryDesignerSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryPrintSource)) Then
                                    DirectCast(ee.Current, FormQueryPrintSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(SP2_ADOMD.QueryContextPrintSource)) Then
                                    DirectCast(ee.Current, SP2_ADOMD.QueryContextPrintSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryResultsSource)) Then
                                    DirectCast(ee.Current, FormQueryResultsSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryKPIResultsSource)) Then
                                    DirectCast(ee.Current, FormQueryKPIResultsSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryStaticReportSingleSource)) Then
                                    DirectCast(ee.Current, FormQueryStaticReportSingleSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryStaticReportMultiSource)) Then
                                    DirectCast(ee.Current, FormQueryStaticReportMultiSource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormABCAnalysisDesigner)) Then
                                    DirectCast(ee.Current, FormABCAnalysisDesigner).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormMDXQuerySource)) Then
                                    DirectCast(ee.Current, FormMDXQuerySource).OnClose(Nothing, EventArgs.Empty)
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryTableSubtotals1)) Then
                                    DirectCast(ee.Current, FormQueryTableSubtotals1).OnClose(Nothing, EventArgs.Empty)
                                    '<--ReportingServices Code Start-->
                                ElseIf b = (ee.Current.GetType Is GetType(FormReportViewer)) Then
                                    DirectCast(ee.Current, FormReportViewer).OnClose(Nothing, EventArgs.Empty)
                                    '<--ReportingServices Code End-->
                                    '<--Drill Through Code Start-->
                                ElseIf b = (ee.Current.GetType Is GetType(FormQueryDrillThrough)) Then
                                    DirectCast(ee.Current, FormQueryDrillThrough).OnClose(Nothing, EventArgs.Empty)
                                    '<--Drill Through Code End-->
                                End If
                            End If
                        End While

                        'activate this form
                        Me.DockHandler.Activate()
                    End If
                End If
            Catch ex As Exception
                'nothing to do
            End Try

        End Sub

#End Region

    End Class

End Namespace
