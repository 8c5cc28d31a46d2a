' Gives the ABC analysis designer window its tab context menu and its save behaviour as a savable
' document. InitialisePopupMenu sets the captions, always enables Close, and enables the two
' bulk-close entries only when the pane shows more than one visible document. The click handlers
' then close this window, hand a snapshot of the pane's documents to the main form, or close every
' non-active document through that document's own OnClose. Save sends Excel export to this form
' and every other format to the main form, and the connection properties are read from the
' analysis tree's parameter object.
Imports GarroTix.CubePlayer.DataModel
Imports GarroTix.CP3.Expressions.IMDBExpressionBuilder
Imports GarroTix.Common.Licensing
Imports GarroTix.BIAnalysis.ABCCOMMONS
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.CubePlayer.InteropAdomd.Core
Imports GarroTix.CubePlayer.ABCAnalysis.Wizard
Imports GarroTix.Orion.Core
Imports GarroTix.CubePlayer.Schema
Imports GarroTix.CubePlayer.Counters
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Orion
Imports GarroTix.Utility.Management
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormABCAnalysisDesigner
    Inherits ABCAnalysisResultSource
    Implements GarroTix.Utility.Documents.ISavableDocument

#Region "ABCAnalysisResultSource overrides"
    ''' <summary>
    ''' Every entry is first disabled and relabelled from the localisation resources, so a failure
    ''' part way through leaves the bulk-close entries off.
    ''' </summary>
    Public Overrides Sub InitialisePopupMenu()
        Try
            Me.MenuClose.Enabled = False
            Me.MenuCloseAll.Enabled = False
            Me.MenuCloseAllExceptMe.Enabled = False
            MenuClose.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_CLOSE
            MenuCloseAll.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS
            MenuCloseAllExceptMe.Text = My.Resources.CubePlayerLocalization.ELEMENT_CLOSE_ALL_BUT_THIS

            Me.MenuClose.Enabled = True

            ' Hidden documents still sit in the pane's contents, so they are not counted. With
            ' three contents of which one is hidden, n is 2 and both bulk-close entries are
            ' enabled; with one visible document, or no pane, they stay disabled.
            If Not Me.DockHandler.PanelPane Is Nothing AndAlso Not Me.DockHandler.PanelPane.Contents Is Nothing Then
                If Me.DockHandler.PanelPane.Contents.Count > 1 Then
                    Dim n As Integer = 0
                    For Each content As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        If Not content.DockHandler.IsHidden Then n += 1
                    Next
                    Me.MenuCloseAll.Enabled = n > 1
                    Me.MenuCloseAllExceptMe.Enabled = n > 1
                End If
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' As the other documents close (File > Close, the tab menu, close all documents): the window
    ''' leaves its pane, and the pane's next document is activated unless the pane auto-hides.
    ''' </summary>
    Public Overrides Sub OnClose(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
        Try
            ' The pane is read before the window is hidden and closed, so the document activated
            ' afterwards comes from the pane this window sat in.
            Dim p As GarroTix.DockingManager.DockPane = Me.DockHandler.PanelPane
            Me.DockHandler.Hide()
            ' Close is only called if the window has not been disposed by this point.
            If Not Me.IsDisposed Then Me.DockHandler.Close()
            If p Is Nothing Then Exit Sub
            ' An auto-hide pane is left as it is. In any other pane, the content it now reports as
            ' active is activated, so focus does not stay on the closed window.
            If Not FormMain.MainForm.IsDockStateAutoHide(p.DockState) AndAlso p.ActiveContent IsNot Nothing Then p.ActiveContent.DockHandler.Activate()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "popup menu"
    Private Sub MenuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        ' Takes the same path as File > Close; sender is passed as Nothing, and OnClose does not
        ' read it.
        OnClose(Nothing, System.EventArgs.Empty)
    End Sub

    Private Sub MenuCloseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCloseAll.Click
        Try
            If Not Me.DockHandler.PanelPane Is Nothing AndAlso Not Me.DockHandler.PanelPane.Contents Is Nothing Then
                If Me.DockHandler.PanelPane.Contents.Count > 0 Then
                    ' The pane's contents are copied into a separate list first, so the main form
                    ' closes documents from a fixed snapshot while the pane's own collection
                    ' changes.
                    Dim contents As New System.Collections.ArrayList
                    For Each content As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        contents.Add(content)
                    Next
                    If contents.Count = 0 Then Exit Sub
                    FormMain.MainForm.CloseDocumentsForThisPanel(contents, False)
                End If
            End If
        Catch ex As Exception
            ' Any failure ends the command without a message.
            Exit Sub
        End Try


    End Sub

    Private Sub MenuCloseAllExceptMe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCloseAllExceptMe.Click
        Try
            If Not Me.DockHandler.PanelPane Is Nothing AndAlso Not Me.DockHandler.PanelPane.Contents Is Nothing Then
                If Me.DockHandler.PanelPane.Contents.Count > 0 Then
                    Dim contents As New System.Collections.ArrayList
                    For Each content As GarroTix.DockingManager.IDockContent In Me.DockHandler.PanelPane.Contents
                        ' The activated document, normally this one since its tab menu was used,
                        ' is left out of the snapshot; every other document, hidden or not, is
                        ' collected.
                        If Not content.DockHandler.IsActivated Then contents.Add(content)
                    Next
                    If contents.Count = 0 Then Exit Sub
                    For Each contentObject As Object In contents
                        If contentObject Is Nothing Then Continue For
                        Dim okToClose As Boolean = True
                        ' okToClose is always True, so each test only asks whether the content's
                        ' runtime type is exactly one of the listed forms. A subclass or any
                        ' unlisted type matches no branch and stays open; each matched form closes
                        ' through its own OnClose.
                        If okToClose = (GetType(FormStartPage) Is contentObject.GetType) Then
                            CType(contentObject, FormStartPage).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryDashboardSource) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryDashboardSource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryDesignerSource) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryDesignerSource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryPrintSource) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryPrintSource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource) Is contentObject.GetType) Then
                            CType(contentObject, GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryResultsSource) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryResultsSource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryStaticReportSingleSource) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryStaticReportSingleSource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryStaticReportMultiSource) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryStaticReportMultiSource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormABCAnalysisDesigner) Is contentObject.GetType) Then
                            CType(contentObject, FormABCAnalysisDesigner).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormMDXQuerySource) Is contentObject.GetType) Then
                            CType(contentObject, FormMDXQuerySource).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryTableSubtotals1) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryTableSubtotals1).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormReportViewer) Is contentObject.GetType) Then
                            CType(contentObject, FormReportViewer).OnClose(Nothing, System.EventArgs.Empty)
                        ElseIf okToClose = (GetType(FormQueryDrillThrough) Is contentObject.GetType) Then
                            CType(contentObject, FormQueryDrillThrough).OnClose(Nothing, System.EventArgs.Empty)
                        End If
                    Next
                    ' Closing forms may activate other documents, as OnClose above does, so this
                    ' window is activated again once all the others are closed.
                    Me.DockHandler.Activate()
                End If
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

#End Region



#Region "Save document"


    ''' <summary>
    ''' Excel output is produced by this form's ExportToExcel, and every other document type is
    ''' passed to the main form with this window as the document. True is returned in both branches,
    ''' whatever the save did.
    ''' </summary>
    Public Function Save(ByVal type As DocumentType) As Boolean Implements Utility.Documents.ISavableDocument.Save
        Select Case type
            Case Utility.Management.DocumentType.XLSX
                ExportToExcel()
            Case Else
                FormMain.MainForm.Save(Me, type)
        End Select
        Return True
    End Function

    Public ReadOnly Property ServerName() As String Implements Utility.Documents.ISavableDocument.ServerName
        Get
            ' The server, database and cube names all come from the ABCAnalysisTree's parameter
            ' object, so that tree and its parameter must be set before any of them is read.
            Return Me.ABCAnalysisTree.ABCAnalysisParameter.ServerName
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String Implements Utility.Documents.ISavableDocument.DatabaseName
        Get
            Return Me.ABCAnalysisTree.ABCAnalysisParameter.DatabaseName
        End Get
    End Property

    Public ReadOnly Property CubeName() As String Implements Utility.Documents.ISavableDocument.CubeName
        Get
            Return Me.ABCAnalysisTree.ABCAnalysisParameter.CubeName
        End Get
    End Property

    Public Property MultidimensionalExpression() As String Implements Utility.Documents.ISavableDocument.MultidimensionalExpression
        Get
            Throw New Exception("get_MultidimensionalExpression() is not implemented")
        End Get
        Set(ByVal value As String)
            Throw New Exception("set_MultidimensionalExpression() is not implemented")
        End Set
    End Property

    ''' <summary>
    ''' The analysis is kept in the ABC analysis client's document, which the result source writes.
    ''' </summary>
    Public Overrides Sub OnSave(ByVal MySender As Object, ByVal MyEvent As EventArgs) Implements Utility.Documents.ISavableDocument.OnSave
        ' A window whose Tag is Nothing returns without saving; only a tagged window reaches the
        ' base class's save.
        If Me.Tag Is Nothing Then Exit Sub
        MyBase.OnSave(MySender, MyEvent)
    End Sub

#End Region
End Class
End Namespace
