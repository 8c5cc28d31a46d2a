' Shows a report in a docked window, using the ReportViewer control either in remote mode against
' the report's server and catalog path or in local mode against a report file. The public
' constructor stores the Report that ExecuteReport, IsRunEnabled, Execute and the New Window menu
' all read. The Friend constructor leaves that field empty, so those members do nothing or return
' False. Every close path funnels into OnClose, and the tab context menu is rebuilt in
' InitialisePopupMenu. Exceptions are caught and dropped throughout, so failures leave the window
' as it was rather than reaching the caller.
Option Explicit On 
Option Strict On

Imports Microsoft.Reporting.WinForms

Imports GarroTix.ReportingServices.ObjectModel


Namespace GarroTix.CubePlayer.Viewer
Public Class FormReportViewer
    Inherits GarroTix.DockingManager.DockContent

#Region " Member Variables "

    ''' <summary>
    ''' Assigned only by the public constructor; with the Friend constructor it stays Nothing, which
    ''' makes ExecuteReport exit early, IsRunEnabled return False and the New Window menu stay
    ''' disabled.
    ''' </summary>
    Private mvarReport As Report
    ''' <summary>
    ''' Exposed only through LastTab and never read elsewhere in this class.
    ''' </summary>
    Private mvarLastTab As String = "RTDesigner" 'Starting Mode

#End Region

#Region " New "

    ''' <summary>
    ''' The parameter is ByRef but only read, so the caller's variable is never reassigned; the form
    ''' keeps the same Report reference.
    ''' </summary>
    Public Sub New(ByRef MyReport As Report)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarReport = MyReport

        ReportViewer.BackColor = Color.AliceBlue
        Try
            ' Walks the viewer's child controls by fixed index; if that layout differs, the index
            ' throws and the catch skips the remaining colour lines. Because each line depends on
            ' the one before, a failure here also leaves the next two unset.
            Me.ReportViewer.Controls.Item(0).Controls.Item(0).Controls.Item(0).BackColor = Color.AliceBlue
            Me.ReportViewer.Controls.Item(0).BackColor = Color.DarkBlue
            Me.ReportViewer.Controls.Item(0).Controls.Item(0).Controls.Item(0).Controls.Item(2).BackColor = Color.AliceBlue
        Catch ex As Exception

        End Try
        Try
            ' Kept in its own Try so a missing icon does not undo the colours set above.
            Me.Icon = FormMain.MainForm.GetReportIcon()
        Catch ex As Exception

        End Try

        ' Attaches this form's popup menu to its document tab; InitialisePopupMenu sets that
        ' menu's items.
        TabPageContextMenuStrip = Me.TabPagePopupMenu


    End Sub

    ''' <summary>
    ''' Builds the viewer without a report, for callers that only need ExecuteReport with a file
    ''' name. Colour and icon share one Try, so a failure on the colour also skips the icon.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            ReportViewer.BackColor = Color.AliceBlue
            Me.Icon = FormMain.MainForm.GetReportIcon()
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region " Public Property Procedures "

    Public Property LastTab() As String
        Get
            Return mvarLastTab
        End Get
        Set(ByVal Value As String)
            mvarLastTab = Value
        End Set
    End Property

    Public ReadOnly Property Report() As Report
        Get
            Return mvarReport
        End Get
    End Property
    ''' <summary>
    ''' True only when the report body holds at least one matrix, table or tablix; for example, zero
    ''' tables but two tablixes gives True. A missing report, a missing body, all three lists empty
    ''' or Nothing, or any exception gives False.
    ''' </summary>
    Public ReadOnly Property IsRunEnabled() As Boolean
        Get

            Try
                If Me.Report Is Nothing Then Return False
                If Me.Report.ReportBody Is Nothing Then Return False
                If (Me.Report.ReportBody.ReportItemsMatrixs IsNot Nothing AndAlso Me.Report.ReportBody.ReportItemsMatrixs.Count > 0) OrElse _
                    (Me.Report.ReportBody.ReportItemsTables IsNot Nothing AndAlso Me.Report.ReportBody.ReportItemsTables.Count > 0) OrElse _
                    (Me.Report.ReportBody.ReportItemsTablixes IsNot Nothing AndAlso Me.Report.ReportBody.ReportItemsTablixes.Count > 0) Then
                    Return True

                End If
            Catch ex As Exception

            End Try
            Return False

        End Get
    End Property
#End Region

#Region " Infrastructure Elements "


    Public Overloads Sub ExecuteReport()
        Try
            If Me.Report Is Nothing Then Exit Sub

            ' The viewer wants the report server root, not the web service endpoint, so a URL
            ' ending in .../ReportServer/ReportService2005.asmx becomes .../ReportServer. URLs
            ' without that suffix pass through unchanged.
            Dim rptUrl As String = Me.Report.ServerUrl
            If rptUrl.Contains("/ReportService2005.asmx") = True Then rptUrl = Replace(rptUrl, "/ReportService2005.asmx", "")


            FormMain.MainForm.SetPanelStatus("Executing the Report '" & Me.Report.Name & "'")

            With ReportViewer
                .ProcessingMode = ProcessingMode.Remote 'Need to be set before ReportPath
                .ServerReport.ReportServerUrl = New Uri(rptUrl)
                ' The catalog item's path selects which report on that server is rendered.
                .ServerReport.ReportPath = Me.Report.CatalogItem.Path
                .RefreshReport()
            End With
            Dim blnIsRunEnabled As Boolean = Me.IsRunEnabled
            ' Metadata is filled after the viewer has been pointed at the report; an exception in
            ' either step skips it.
            Me.Report.PopulateMetaData()
        Catch ex As Exception

        End Try
        ' Outside the Try, so menu state and the status bar are reset even when execution failed,
        ' unless the main form is in the middle of tab checking.
        If FormMain.MainForm.IsTabChecking = False Then FormMain.MainForm.InitialiseMenuState()
        FormMain.MainForm.SetPanelStatus("")
    End Sub
    Friend Sub Execute()
        ' The Run menu is always enabled, so this check is what stops reports whose body has no
        ' matrix, table or tablix from being handed to the explorer.
        If IsRunEnabled = False Then Exit Sub
        FormMain.MainForm.DCProjectExplorer.RSExplorer.Execute(Me.Report)
    End Sub
    Public Overloads Sub ExecuteReport(ByRef MyFileName As String)
        Dim stmReport As System.IO.FileStream = Nothing
        Try

            With ReportViewer
                ' Local mode reads the report definition straight from the given file; a bad path
                ' is swallowed by the catch.
                .ProcessingMode = ProcessingMode.Local
                .LocalReport.ReportPath = MyFileName

                .RefreshReport()
            End With

        Catch ex As Exception

        Finally
            If Not stmReport Is Nothing Then stmReport.Close()
        End Try
    End Sub

    Public Overrides Sub CloseContent()
        ' Lets the docking manager close this window through the same path as the Close menu.
        OnClose(Nothing, EventArgs.Empty)
    End Sub
    Public Overloads Sub OnClose(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

        Try

            ' The pane is captured first so that, after this window is hidden and closed, another
            ' document in the same pane can be activated.
            Dim pane As DockingManager.DockPane = Me.DockHandler.PanelPane

            Me.DockHandler.Hide()
            ' Close is skipped when hiding has already disposed the form.
            If Not Me.IsDisposed Then
                Me.DockHandler.Close()
            End If


            If pane Is Nothing Then Exit Sub
            ' Only a pane that is not in an auto-hide state gets its remaining active document
            ' activated, and only if it has one.
            If FormMain.MainForm.IsDockStateAutoHide(pane.DockState) = False AndAlso pane.ActiveContent IsNot Nothing Then
                pane.ActiveContent.DockHandler.Activate()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every item is disabled and relabelled from the localisation resources before being enabled
    ''' again, so an exception partway through leaves the rest disabled.
    ''' </summary>
    Public Overrides Sub InitialisePopupMenu()
        Try
            '------------------------------------------------ FILE MENU -----------------------------------------

            MenuNewWindow.Enabled = False
            MenuRun.Enabled = False
            MenuClose.Enabled = False

            MenuCloseAll.Enabled = False
            MenuCloseAllExceptMe.Enabled = False

            MenuNewWindow.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOWS_NEW_WINDOW
            MenuRun.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN
            MenuClose.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_CLOSE

            MenuCloseAll.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS
            MenuCloseAllExceptMe.Text = My.Resources.CubePlayerLocalization.ELEMENT_CLOSE_ALL_BUT_THIS

            ' New Window needs a report to open a second view of.
            MenuNewWindow.Enabled = (Not Me.Report Is Nothing)
            MenuRun.Enabled = Me.IsRunEnabled
            MenuRun.Enabled = True    'Always enabled, it will refresh the report 
            MenuClose.Enabled = True


            ' Counts only documents that are not hidden; for example, three contents with one
            ' hidden gives two, so both close-all items are enabled. A single visible document
            ' leaves them disabled.
            If Me.DockHandler.PanelPane IsNot Nothing AndAlso Me.DockHandler.PanelPane.Contents IsNot Nothing Then
                If Me.DockHandler.PanelPane.Contents.Count > 1 Then
                    Dim intNoContent As Integer = 0

                    For Each content As DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        If content.DockHandler.IsHidden = False Then
                            intNoContent += 1
                        End If
                    Next
                    Me.MenuCloseAll.Enabled = (intNoContent > 1)
                    Me.MenuCloseAllExceptMe.Enabled = (intNoContent > 1)
                End If
            End If

        Catch ex As Exception

        End Try


    End Sub

    Private Sub MenuNewWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNewWindow.Click
        Try
            If Me.Report Is Nothing Then Exit Sub

            ' Opening the second view is left to the explorer, which receives this window's
            ' Report.
            FormMain.MainForm.DCProjectExplorer.RSExplorer.OnNewWindow(Me.Report)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub MenuClose_Click(sender As System.Object, e As System.EventArgs) Handles MenuClose.Click
        OnClose(Nothing, EventArgs.Empty)
    End Sub
    Private Sub MenuCloseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCloseAll.Click
        Try
            ' The pane's contents are copied into a separate list first, so the list handed on
            ' does not change if closing removes contents from the pane. False is passed through
            ' as the second argument.
            If Me.DockHandler.PanelPane IsNot Nothing AndAlso Me.DockHandler.PanelPane.Contents IsNot Nothing Then

                If Me.DockHandler.PanelPane.Contents.Count > 0 Then

                    Dim listSourceAll As ArrayList = New ArrayList()
                    For Each content As DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        listSourceAll.Add(content)
                    Next
                    If listSourceAll.Count = 0 Then Exit Sub

                    FormMain.MainForm.CloseDocumentsForThisPanel(listSourceAll, False)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Collects every document in the pane that is not activated and closes each through its own
    ''' OnClose. The window running this command is treated as the activated one and kept open.
    ''' </summary>
    Private Sub MenuCloseAllExceptMe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCloseAllExceptMe.Click
        Try
            If Me.DockHandler.PanelPane IsNot Nothing AndAlso Me.DockHandler.PanelPane.Contents IsNot Nothing Then

                If Me.DockHandler.PanelPane.Contents.Count > 0 Then

                    Dim listSourceActual As ArrayList = New ArrayList()

                    For Each content As DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        If content.DockHandler.IsActivated = False Then listSourceActual.Add(content)
                    Next
                    If listSourceActual.Count = 0 Then Exit Sub

                    Dim objEnumerator As System.Collections.IEnumerator = listSourceActual.GetEnumerator

                    While objEnumerator.MoveNext
                        Dim i As Boolean = (Not objEnumerator.Current Is Nothing)

                        If i = True Then
                            Dim R1 As Boolean = True
                            ' R1 is always True, so each branch simply tests an exact runtime type
                            ' match. Subclasses do not match, and document types not listed here
                            ' are left open.
                            If R1 = (objEnumerator.Current().GetType() Is GetType(FormStartPage)) Then
                                CType(objEnumerator.Current(), FormStartPage).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryDashboardSource)) Then
                                CType(objEnumerator.Current(), FormQueryDashboardSource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryDesignerSource)) Then
                                CType(objEnumerator.Current(), FormQueryDesignerSource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryPrintSource)) Then
                                CType(objEnumerator.Current(), FormQueryPrintSource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource)) Then
                                CType(objEnumerator.Current(), GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryResultsSource)) Then
                                CType(objEnumerator.Current(), FormQueryResultsSource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryStaticReportSingleSource)) Then
                                CType(objEnumerator.Current(), FormQueryStaticReportSingleSource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryStaticReportMultiSource)) Then
                                CType(objEnumerator.Current(), FormQueryStaticReportMultiSource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormABCAnalysisDesigner)) Then
                                CType(objEnumerator.Current(), FormABCAnalysisDesigner).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormMDXQuerySource)) Then
                                CType(objEnumerator.Current(), FormMDXQuerySource).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryTableSubtotals1)) Then
                                CType(objEnumerator.Current(), FormQueryTableSubtotals1).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormReportViewer)) Then
                                CType(objEnumerator.Current(), FormReportViewer).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryDrillThrough)) Then
                                CType(objEnumerator.Current(), FormQueryDrillThrough).OnClose(Nothing, EventArgs.Empty)
                            ElseIf R1 = (objEnumerator.Current().GetType() Is GetType(FormQueryKPIResultsSource)) Then
                                CType(objEnumerator.Current(), FormQueryKPIResultsSource).OnClose(Nothing, EventArgs.Empty)
                            End If

                        End If

                    End While
                    ' Brings this window back to the front once the others have been closed.
                    Me.DockHandler.Activate()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    Private Sub OnMenuRun(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRun.Click
        ' Runs through Execute, so the IsRunEnabled check applies even though the menu item itself
        ' is always enabled.
        Me.Execute()
    End Sub

#End Region

End Class
End Namespace
