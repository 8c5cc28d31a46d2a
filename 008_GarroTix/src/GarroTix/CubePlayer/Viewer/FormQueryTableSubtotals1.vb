' Shows a subtotals query table as a dockable document window and exposes it to the main
' application through ISavableDocument. The constructor takes the icon, image lists and language
' from MainForm. Saving goes one of two ways: an Excel export of the grid through
' QueryContextExcelBook, or the main form's generic save. GetMailExcelFile writes the same grid
' into a new GUID-named folder under the workspace mail directory and returns the path to its
' caller. The tab popup menu can close this window, every window in its pane, or every window
' except the active one.
Imports GarroTix.Forms.Subtotals
Imports GarroTix.Utility.Management
Imports System.IO
Imports GarroTix.Utility.Documents
Imports GarroTix.DockingManager
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports GarroTix.Controls.MSOlap80.InteropAdomd


Namespace GarroTix.CubePlayer.Viewer
Public Class FormQueryTableSubtotals1
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryTableSubtotals
    Implements ISavableDocument

    ''' <summary>
    ''' Name given to the mail workbook's file and sheet. When it is empty, GetMailExcelFile falls
    ''' back to "Subtotals".
    ''' </summary>
    Private mvarSourceName As String

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            ' A failure to load the icon is swallowed, so the form is still built without it.
            Me.Icon = MainForm.GetSubtotalsIcon
        Catch ex As Exception
        End Try

        ' These values are assigned before InitialiseControls, so they are already in place when
        ' that call runs.
        Me.ImageList16 = MainForm.ImageList16
        Me.ImageList16Olap = MainForm.ImageList16Olap
        Me.SelectedLanguage = MainForm.SelectedLanguage
        mvarSourceName = ""

        InitialiseControls()

        ' Attaches the close popup to the tabs. InitialisePopupMenu sets the enabled state and
        ' text of its entries.
        Me.TabPageContextMenuStrip = Me.TabPagePopupMenu

    End Sub


    ''' <summary>
    ''' Read by GetMailExcelFile to name the exported file and its sheet.
    ''' </summary>
    Public Property SourceName() As String
        Get
            Return mvarSourceName
        End Get
        Set(ByVal Value As String)
            mvarSourceName = Value
        End Set
    End Property

    'Return the path to the excel file
    Friend Function GetMailExcelFile(ByRef MyItemName As String) As String
        Dim myPath As String = ""
        Dim myFileName As String = ""
        Dim myDirectoryInfoDestination As IO.DirectoryInfo

        Try
            If Not Me.IsTableDisplayEnabled Then
                Return myFileName
            End If

            'Create a new unique directory in Tremp for the file
            If mvarSourceName <> "" Then
                MyItemName = mvarSourceName
            Else
                MyItemName = "Subtotals"
            End If
            ' The folder name is a new GUID, so each call writes to its own folder. For example,
            ' with mail directory D and source name Sales, the file is D\<guid>\Sales.xls.
            myPath = MainForm.DCWorkspaceExplorer.MailDirectory.FullName & "\" & GarroTix.Strings.GuidHelper.GetGUID(False, True)
            myFileName = myPath + "\" + MyItemName + ".xls"
            If myFileName = "" Then
                Return ""
            End If
            myDirectoryInfoDestination = New IO.DirectoryInfo(myPath)
            ' If a folder of that name already exists, it is deleted with its contents and then
            ' recreated, so the workbook is written into an empty folder.
            If myDirectoryInfoDestination.Exists Then
                myDirectoryInfoDestination.Delete(True)
            End If
            myDirectoryInfoDestination.Create()

            ' The wait cursor and the status text are reset on the success path and in the catch.
            ' The reset after the Try covers any path that reaches the end of the block.
            MainForm.Cursor = Cursors.WaitCursor
            MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

            'Export the datagridgview to excel
            Dim myQueryContextExcelBook As New QueryContextExcelBook
            ' The sheet takes the same name as the file.
            If MyItemName <> "" Then
                myQueryContextExcelBook.SaveSheet(Me, QueryTableSource.GridQueryControl, MyItemName, False, Nothing)
            Else
                myQueryContextExcelBook.SaveSheet(Me, QueryTableSource.GridQueryControl, "Mysheet", False, Nothing)
            End If
            myQueryContextExcelBook.Save(myFileName)

            MainForm.Cursor = Cursors.Default
            MainForm.SetPanelStatus("")

            Return myFileName
        Catch ex As Exception
            MainForm.Cursor = Cursors.Default
            MainForm.SetPanelStatus("")
        End Try

        MainForm.Cursor = Cursors.Default
        MainForm.SetPanelStatus("")

        Return ""
    End Function

    ''' <summary>
    ''' Lets the user pick a target file in a dialog that allows overwriting. If the dialog is
    ''' cancelled or returns an empty name, nothing is written. Unlike the mail export, the sheet
    ''' here is always named "Mysheet".
    ''' </summary>
    Public Overrides Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myQueryContextExcelBook As QueryContextExcelBook
        Dim myFileName As String = ""
        Dim myDialogFileLocation As DialogFileLocation
        Dim myAutoOpenDocument As Boolean
        If Not Me.IsTableDisplayEnabled Then
            Exit Sub
        End If

        Try
            myDialogFileLocation = New DialogFileLocation(DialogFileLocation.FileTypeEnum.Excel, Nothing)
            myDialogFileLocation.AllowReplacing = True
            myDialogFileLocation.ShowDialog(Me)
            If myDialogFileLocation.DialogOk Then
                myFileName = myDialogFileLocation.ItemFile
                myAutoOpenDocument = myDialogFileLocation.OpenDocument
            End If
            ' The dialog was shown with this form as owner. It is detached and disposed before the
            ' export starts, on both the OK and the cancel paths.
            Me.RemoveOwnedForm(myDialogFileLocation)
            myDialogFileLocation.Dispose()
            If myFileName = "" Then
                Exit Sub
            End If

            MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_GENERATING_OBJECT)

            'Export the datagridgview to excel
            myQueryContextExcelBook = New QueryContextExcelBook
            myQueryContextExcelBook.SaveSheet(Me, QueryTableSource.GridQueryControl, "Mysheet", False, Nothing)
            myQueryContextExcelBook.Save(myFileName)
            If myAutoOpenDocument Then
                ' Process.Start on a file path opens the file in the application the shell
                ' associates with its extension.
                System.Diagnostics.Process.Start(myFileName)
            End If
        Catch ex As Exception
            MainForm.SetPanelStatus("")
            ' Error text appears in a message box owned by this form, so the box stays in front of
            ' it.
            MessageBox.Show(Me, ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' The status is cleared on every path. Exceptions are reported to the user in a message box.
        MainForm.SetPanelStatus("")
    End Sub

    ''' <summary>
    ''' Closing from the docking framework uses the same path as the Close menu entry.
    ''' </summary>
    Public Overrides Sub CloseContent()
        OnClose(Nothing, EventArgs.Empty)
    End Sub

    Public Sub OnClose(ByVal MySender As Object, ByVal MyEvent As EventArgs)

        Try
            ' The pane is captured before the window is hidden and closed, so it can still be used
            ' afterwards to activate the pane's next content.
            Dim dp As DockPane = DockHandler.PanelPane

            DockHandler.Hide()

            ' Close is called only while the form is not yet disposed.
            If Not IsDisposed Then
                DockHandler.Close()
            End If

            If dp Is Nothing Then
                Exit Sub
            End If

            ' Focus passes to another document only when the pane is not in an auto-hide state and
            ' still has active content.
            If Not MainForm.IsDockStateAutoHide(dp.DockState) AndAlso dp.ActiveContent IsNot Nothing Then
                dp.ActiveContent.DockHandler.Activate()
            End If

        Catch ex As Exception

            ' Errors go only to debug output, so a close request never throws to its caller.
            Debug.WriteLine(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' All three entries start disabled and are relabelled from localized resources. Close is then
    ''' enabled. The two bulk entries are enabled only when the pane holds more than one visible
    ''' content. For example, three contents with one hidden count as 2, so both are enabled; two
    ''' contents with one hidden count as 1, so both stay disabled.
    ''' </summary>
    Public Overrides Sub InitialisePopupMenu()

        Try

            MenuClose.Enabled = False
            MenuCloseAll.Enabled = False
            MenuCloseAllExceptMe.Enabled = False
            MenuClose.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_CLOSE
            MenuCloseAll.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS
            MenuCloseAllExceptMe.Text = My.Resources.CubePlayerLocalization.ELEMENT_CLOSE_ALL_BUT_THIS

            MenuClose.Enabled = True

            If DockHandler.PanelPane IsNot Nothing AndAlso DockHandler.PanelPane.Contents IsNot Nothing Then
                If DockHandler.PanelPane.Contents.Count > 1 Then
                    Dim myCount As Integer = 0

                    For Each dc As IDockContent In DockHandler.PanelPane.Contents
                        If Not dc.DockHandler.IsHidden Then
                            myCount += 1
                        End If
                    Next

                    ' A hidden content does not count toward the total, even though it is still in
                    ' the pane.
                    MenuCloseAll.Enabled = myCount > 1
                    MenuCloseAllExceptMe.Enabled = myCount > 1
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub MenuClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuClose.Click

        OnClose(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' The pane's contents, hidden ones included, are copied into a separate list first. This way
    ''' the pane's own collection is not enumerated while MainForm removes documents from it.
    ''' </summary>
    Private Sub MenuCloseAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCloseAll.Click
        Dim myDocumentsToBeRemoved As ArrayList

        Try

            If DockHandler.PanelPane IsNot Nothing AndAlso DockHandler.PanelPane.Contents IsNot Nothing Then
                If DockHandler.PanelPane.Contents.Count > 0 Then
                    myDocumentsToBeRemoved = New ArrayList
                    For Each dc As IDockContent In DockHandler.PanelPane.Contents
                        myDocumentsToBeRemoved.Add(dc)
                    Next
                    If myDocumentsToBeRemoved.Count = 0 Then
                        Exit Sub
                    End If

                    'Close the panel contents without asking the user if he wants to save each item
                    'Because all items of this pane are closed            
                    MainForm.CloseDocumentsForThisPanel(myDocumentsToBeRemoved, False)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Collects every content in the pane that is not activated and closes each one through its own
    ''' OnClose. Afterwards this window is activated again. If every content is activated, nothing
    ''' is closed.
    ''' </summary>
    Private Sub MenuCloseAllExceptMe_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuCloseAllExceptMe.Click
        Dim myDocumentsToBeRemoved As ArrayList

        Try
            Dim myProcessed As Boolean = False
            If DockHandler.PanelPane IsNot Nothing AndAlso DockHandler.PanelPane.Contents IsNot Nothing Then
                If DockHandler.PanelPane.Contents.Count > 0 Then
                    myDocumentsToBeRemoved = New ArrayList
                    For Each dc As IDockContent In DockHandler.PanelPane.Contents
                        If Not dc.DockHandler.IsActivated Then
                            myDocumentsToBeRemoved.Add(dc)
                        End If
                    Next
                    If myDocumentsToBeRemoved.Count = 0 Then
                        Exit Sub
                    End If

                    Dim myIsType As Boolean
                    For Each dc As IDockContent In myDocumentsToBeRemoved
                        If dc IsNot Nothing Then
                            myIsType = True
                            ' myIsType is always True, so each branch simply tests whether the
                            ' runtime type matches exactly. Because the test uses exact types, a
                            ' content of any other type, including a subclass of a listed type,
                            ' stays open.
                            If myIsType = (dc.GetType Is GetType(FormStartPage)) Then
                                Dim myForm As FormStartPage = CType(dc, FormStartPage)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryDashboardSource)) Then
                                Dim myForm As FormQueryDashboardSource = CType(dc, FormQueryDashboardSource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryDesignerSource)) Then
                                Dim myForm As FormQueryDesignerSource = CType(dc, FormQueryDesignerSource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryPrintSource)) Then
                                Dim myForm As FormQueryPrintSource = CType(dc, FormQueryPrintSource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(QueryContextPrintSource)) Then
                                Dim myForm As QueryContextPrintSource = CType(dc, QueryContextPrintSource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryResultsSource)) Then
                                Dim myForm As FormQueryResultsSource = CType(dc, FormQueryResultsSource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryStaticReportSingleSource)) Then
                                Dim myForm As FormQueryStaticReportSingleSource = CType(dc, FormQueryStaticReportSingleSource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryStaticReportMultiSource)) Then
                                Dim myForm As FormQueryStaticReportMultiSource = CType(dc, FormQueryStaticReportMultiSource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormABCAnalysisDesigner)) Then
                                Dim myForm As FormABCAnalysisDesigner = CType(dc, FormABCAnalysisDesigner)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormMDXQuerySource)) Then
                                Dim myForm As FormMDXQuerySource = CType(dc, FormMDXQuerySource)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryTableSubtotals1)) Then
                                Dim myForm As FormQueryTableSubtotals1 = CType(dc, FormQueryTableSubtotals1)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormReportViewer)) Then
                                Dim myForm As FormReportViewer = CType(dc, FormReportViewer)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            ElseIf myIsType = (dc.GetType Is GetType(FormQueryDrillThrough)) Then
                                Dim myForm As FormQueryDrillThrough = CType(dc, FormQueryDrillThrough)
                                myForm.OnClose(Nothing, EventArgs.Empty)
                            End If
                        End If
                    Next
                    DockHandler.Activate()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' A table result takes precedence over a static result. If neither is present, or reading
    ''' either one throws, the property returns "". DatabaseName and CubeName below follow the same
    ''' order.
    ''' </summary>
    Public ReadOnly Property ServerName() As String Implements GarroTix.Utility.Documents.ISavableDocument.ServerName
        Get
            Try
                Select Case True
                    Case Not QueryTableSource.QueryTableResult Is Nothing
                        ' The table result is cast to QueryContext.QueryResult to reach its
                        ' selected cube. If the cast fails, the exception is caught and "" is
                        ' returned.
                        Return CType((QueryTableSource.QueryTableResult), QueryContext.QueryResult).SelectedCube.Server.NetworkName
                    Case Not QueryTableSource.QueryStaticResult Is Nothing
                        Return QueryTableSource.QueryStaticResult.QueryStaticReportPanel.ServerName
                End Select
            Catch ex As Exception
            End Try
            Return ""
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements GarroTix.Utility.Documents.ISavableDocument.DatabaseName
        Get
            Try
                Select Case True
                    Case Not QueryTableSource.QueryTableResult Is Nothing
                        ' The database comes from the selected cube of the table result, or from
                        ' the static report panel otherwise.
                        Return CType((QueryTableSource.QueryTableResult), QueryContext.QueryResult).SelectedCube.Database.Name
                    Case Not QueryTableSource.QueryStaticResult Is Nothing
                        Return QueryTableSource.QueryStaticResult.QueryStaticReportPanel.DatabaseName
                End Select
            Catch ex As Exception
            End Try
            Return ""
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements GarroTix.Utility.Documents.ISavableDocument.CubeName
        Get
            Try
                Select Case True
                    Case Not QueryTableSource.QueryTableResult Is Nothing
                        ' The cube name is read the same way as ServerName and DatabaseName, with
                        ' "" on any failure.
                        Return CType((QueryTableSource.QueryTableResult), QueryContext.QueryResult).SelectedCube.Name
                    Case Not QueryTableSource.QueryStaticResult Is Nothing
                        Return QueryTableSource.QueryStaticResult.QueryStaticReportPanel.CubeName
                End Select
            Catch ex As Exception
            End Try
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' ExportExcel is handled in this form through the file dialog. Every other document type is
    ''' passed to MainForm.Save together with this document.
    ''' </summary>
    Public Overloads Function Save(ByVal Type As Utility.Management.DocumentType) As Boolean Implements Utility.Documents.ISavableDocument.Save
        Select Case Type
            Case DocumentType.ExportExcel
                OnMenuExportToExcel(Nothing, EventArgs.Empty)
            Case Else
                MainForm.Save(Me, Type)
        End Select

    End Function

    Private mvarLastTab As String

    ''' <summary>
    ''' Holds whatever value callers set through ISavableDocument. No code in this class reads it.
    ''' </summary>
    Public Property LastTab() As String Implements Utility.Documents.ISavableDocument.LastTab
        Get
            Return mvarLastTab
        End Get
        Set(ByVal value As String)
            mvarLastTab = value
        End Set
    End Property

    ''' <summary>
    ''' Subtotals are saved as an Excel export, as Save does for ExportExcel.
    ''' </summary>
    Public Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs) Implements Utility.Documents.ISavableDocument.OnSave
        Save(DocumentType.ExportExcel)
    End Sub

    Public Property MultidimensionalExpression() As String Implements Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            Throw New Exception("get_MultidimensionalExpression() is not implemented")
        End Get
        Set(ByVal value As String)
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property


End Class

End Namespace
