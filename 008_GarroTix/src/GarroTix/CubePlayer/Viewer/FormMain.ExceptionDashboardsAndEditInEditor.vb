' Builds a dashboard of up to three panels from a list of MDX statements, and opens the active
' document's query in the workspace explorer's editor, as part of the main form. Both
' CreateExceptionDashboard overloads take the same path: ask for a layout direction in a modal
' dialog, build an in-memory dashboard with one group and one panel per statement, generate its
' XML, paste each statement into its panel and rename it, drop panels whose statement is empty,
' then register the result in SolutionClient.TempQueryDashBoards and with the explorer's dashboard
' generator. The two overloads differ only in the source item type passed to Paste and the flag
' given with it. OnMenuEditInEditor and IsEditInEditorEnabled both branch on the same three docked
' form types, reading DockingManager and QueryResult from the form.
Imports System

Imports GarroTix.CubePlayer.Viewer.FormQueryDashboard
Imports GarroTix.CubePlayer.Viewer.FormQueryDesigner
Imports GarroTix.CubePlayer.Viewer.FormQueryMultiResults
Imports GarroTix.CubePlayer.Viewer.FormQueryResults

Imports GarroTix.CubePlayer.Viewer.DialogDocumentDirection

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    'Do not modify it using the code editor.

#End Region

    ''' <summary>
    ''' Turns an MDX list taken from a query designer into a dynamic dashboard. Only the first three
    ''' entries get panels, named High, Middle and Low by position, and any further entries are
    ''' ignored. Nothing is registered, and no message is shown, in these cases: the list is missing
    ''' or empty, the user cancels the direction dialog, or the generated XML is not a valid
    ''' document.
    ''' </summary>
    Friend Sub CreateExceptionDashboard(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner, ByRef MyMdxs As Strings.StringCollection, Optional ByVal MySuffix As String = "", Optional ByVal MyMeasure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing)
        ' A null or empty list returns before the dialog opens, so the user is not asked for a
        ' direction that would go unused.
        If MyMdxs Is Nothing Then Exit Sub
        If MyMdxs.Count <= 0 Then Exit Sub
        Dim MyDialog As New GarroTix.CubePlayer.Viewer.DialogDocumentDirection
        Dim MyWorking As Boolean = False
        ' Starts at zero; the dialog's Direction replaces it whenever the method gets past the
        ' cancel check.
        Dim MyDirection As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection = 0
        ' The dialog is modal, so the method blocks here. Its result is copied into locals first,
        ' because the dialog is closed and disposed before any of that result is used.
        MyDialog.ShowDialog()
        If MyDialog.DialogOk = True Then
            MyWorking = True
            MyDirection = MyDialog.Direction
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing
        ' Cancelling ends the method before any dashboard object exists.
        If MyWorking = False Then Exit Sub
        'code here to create a dashboard with 3 sections with mymdx: first
        Dim MyItemFile As String = ""
        Dim MyItemName As String = "Dashboard"
        Dim MyDashboard As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = Nothing
        Dim MyError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        ' The name is the source item's name plus the optional suffix. For example, ItemName Sales
        ' with suffix _Exceptions gives Sales_Exceptions, which replaces the Dashboard default and
        ' is reused as the friendly name.
        MyItemName = MyItem.ItemName & MySuffix
        ' The file name is resolved inside RepositoryDashBoardDirectory from the name and the
        ' .dashboard-cfg extension, and the result is stored as ItemFile.
        MyItemFile = HelperClass.GetFileName(RepositoryDashBoardDirectory, MyItemName, ".dashboard-cfg", 100000)
        ' The chosen direction is inverted before it is stored: Horizontal becomes Vertical and
        ' Vertical becomes Horizontal, while any other value passes through unchanged.
        Select Case MyDirection
            Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Horizontal
                MyDirection = Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
            Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
                MyDirection = Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Horizontal
        End Select
        ' The dashboard is tied to SolutionClient, the same client whose TempQueryDashBoards list
        ' receives it at the end.
        MyDashboard = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard(SolutionClient)
        MyDashboard.Direction = MyDirection
        MyDashboard.ItemName = MyItemName
        MyDashboard.ItemFile = MyItemFile
        MyDashboard.ItemLocation = RepositoryDashBoardDirectory
        ' All panels go into this single group, so the later loop over groups sees exactly one.
        Dim MyGroup As New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup(MyDashboard)
        MyGroup.ItemName = "Group 1"
        MyDashboard.QueryDashBoardGroups.Add(MyGroup)
        Dim MyPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel
        ' Creates one panel per statement, capped at three. A list of five statements still yields
        ' only High, Middle and Low, and statements four and five are never pasted. A list of two
        ' yields High and Middle.
        For x As Integer = 0 To MyMdxs.Count - 1
            Select Case x
                Case 0
                    MyPanel = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel(MyGroup)
                    MyPanel.ItemName = "High"
                    MyGroup.QueryDashBoardPanels.Add(MyPanel)
                Case 1
                    MyPanel = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel(MyGroup)
                    MyPanel.ItemName = "Middle"
                    MyGroup.QueryDashBoardPanels.Add(MyPanel)
                Case 2
                    MyPanel = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel(MyGroup)
                    MyPanel.ItemName = "Low"
                    MyGroup.QueryDashBoardPanels.Add(MyPanel)
            End Select
        Next
        Try
            ' The XML node is generated before any statement is pasted. The validity check that
            ' follows ends the method silently and leaves the dashboard unregistered.
            MyDashboard.CreateXMLNode()
            If MyDashboard.IsValidDocument = False Then Exit Sub
            Dim MyList As New ArrayList
            Dim MyCount As Integer = 0
            ' MyCount runs across the panels in creation order, so the first panel gets statement
            ' 0 and the second gets statement 1, matching the High, Middle, Low order in which
            ' they were added.
            For Each MyGroup In MyDashboard.QueryDashBoardGroups
                If Not MyGroup.QueryDashBoardPanels Is Nothing Then
                    If MyGroup.QueryDashBoardPanels.Count > 0 Then
                        For Each MyPanel In MyGroup.QueryDashBoardPanels
                            'paste the mdx here
                            If Not MyCount > MyMdxs.Count - 1 Then
                                ' A null entry leaves its panel in place with nothing pasted. An
                                ' empty string sends the panel to MyList for removal.
                                If Not MyMdxs(MyCount) Is Nothing Then
                                    If Not MyMdxs(MyCount) = "" Then
                                        ' Pastes the statement into the panel with the designer
                                        ' item as its source and True as the flag; the panel
                                        ' overload passes False here.
                                        MyPanel.Paste(MyItem, MyMdxs(MyCount), True)

                                        Dim MyMax As Integer
                                        Dim MyMin As Integer
                                        ' The panel is renamed by its position, not by the
                                        ' statement. With a measure whose MaximumValue is 900 and
                                        ' MinimumValue is 100, the names given to GetValidName are
                                        ' High_900, Middle_100_900 and Low_100. Without a measure,
                                        ' the plain names are reused. MyError is shared by all
                                        ' three renames and is not read afterwards.
                                        Select Case MyCount
                                            Case 0
                                                If Not MyMeasure Is Nothing Then
                                                    ' The measure bounds are converted to Integer. A
                                                    ' value outside the Integer range throws, and the
                                                    ' outer Catch shows the message and skips
                                                    ' registration.
                                                    MyMax = CType(MyMeasure.MaximumValue, Integer)
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, GetValidName("High_" & MyMax.ToString), MyError, False)
                                                Else
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, "High", MyError, False)
                                                End If

                                            Case 1
                                                If Not MyMeasure Is Nothing Then
                                                    MyMin = CType(MyMeasure.MinimumValue, Integer)
                                                    MyMax = CType(MyMeasure.MaximumValue, Integer)
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, GetValidName("Middle_" & MyMin.ToString & "_" & MyMax.ToString), MyError, False)
                                                Else
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, "Middle", MyError, False)
                                                End If
                                            Case 2
                                                If Not MyMeasure Is Nothing Then
                                                    MyMin = CType(MyMeasure.MinimumValue, Integer)
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, GetValidName("Low_" & MyMin.ToString), MyError, False)
                                                Else
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, "Low", MyError, False)
                                                End If
                                        End Select
                                    Else
                                        ' Panels are only collected here, because removing them
                                        ' inside this For Each would change the collection being
                                        ' enumerated.
                                        MyList.Add(MyPanel)
                                    End If
                                End If
                            End If
                            ' Advances for every panel, including skipped ones, so the index stays
                            ' aligned with panel position.
                            MyCount += 1
                        Next
                        ' Removal runs only after the panel loop has finished.
                        If MyList.Count > 0 Then
                            For Each MyItemPanel As Object In MyList
                                ' GetType Is compares exact types, so only objects of exactly
                                ' QueryDashBoardPanel are unregistered.
                                If MyItemPanel.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel) Then
                                    MyPanel = CType(MyItemPanel, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)
                                    Try
                                        MyError = Nothing
                                        ' MyError is reset before each call. Any exception from
                                        ' unregistering is swallowed, so one failed removal
                                        ' neither stops the others nor prevents registration of
                                        ' the dashboard.
                                        MyGroup.UnRegisterQueryLayoutPanel(MyPanel, MyError, True)
                                    Catch exc As Exception
                                    End Try
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            ' The dashboard is added to TempQueryDashBoards before the explorer is told about it.
            ' An exception in either step is shown to the user in a message box.
            MyDashboard.Type = Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.Dynamic
            ' The friendly name equals the combined item name built above, such as
            ' Sales_Exceptions.
            MyDashboard.FriendlyName = MyItemName
            SolutionClient.TempQueryDashBoards.Add(MyDashboard)
            DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryDashBoard(MyDashboard, True)
        Catch exc As Exception
            ' Only the exception message is shown. A failure inside AddQueryDashBoard leaves the
            ' dashboard already in TempQueryDashBoards.
            System.Windows.Forms.MessageBox.Show(exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as the designer overload, but the source item is an existing dashboard
    ''' panel and Paste receives False as its flag. Naming, the three-panel cap, removal of empty
    ''' entries and registration are identical.
    ''' </summary>
    Friend Sub CreateExceptionDashboard(ByRef MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel, ByRef MyMdxs As Strings.StringCollection, Optional ByVal MySuffix As String = "", Optional ByVal MyMeasure As Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing)
        If MyMdxs Is Nothing Then Exit Sub
        If MyMdxs.Count <= 0 Then Exit Sub
        Dim MyDialog As New GarroTix.CubePlayer.Viewer.DialogDocumentDirection
        Dim MyWorking As Boolean = False
        Dim MyDirection As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection = 0
        ' Cancelling this modal dialog exits at the check below, before a dashboard is built.
        MyDialog.ShowDialog()
        If MyDialog.DialogOk = True Then
            MyWorking = True
            MyDirection = MyDialog.Direction
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing
        If MyWorking = False Then Exit Sub
        'code here to create a dashboard with 3 sections with mymdx: first
        Dim MyItemFile As String = ""
        Dim MyItemName As String = "Dashboard"
        Dim MyDashboard As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = Nothing
        Dim MyError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        ' For a panel named Region with suffix _Low, the dashboard name and friendly name become
        ' Region_Low.
        MyItemName = MyItem.ItemName & MySuffix
        MyItemFile = HelperClass.GetFileName(RepositoryDashBoardDirectory, MyItemName, ".dashboard-cfg", 100000)
        ' Inverts Horizontal and Vertical, as the other overload does.
        Select Case MyDirection
            Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Horizontal
                MyDirection = Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
            Case Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Vertical
                MyDirection = Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection.Horizontal
        End Select
        MyDashboard = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard(SolutionClient)
        MyDashboard.Direction = MyDirection
        MyDashboard.ItemName = MyItemName
        MyDashboard.ItemFile = MyItemFile
        MyDashboard.ItemLocation = RepositoryDashBoardDirectory
        Dim MyGroup As New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup(MyDashboard)
        MyGroup.ItemName = "Group 1"
        MyDashboard.QueryDashBoardGroups.Add(MyGroup)
        Dim MyPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel
        For x As Integer = 0 To MyMdxs.Count - 1
            Select Case x
                Case 0
                    MyPanel = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel(MyGroup)
                    MyPanel.ItemName = "High"
                    MyGroup.QueryDashBoardPanels.Add(MyPanel)
                Case 1
                    MyPanel = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel(MyGroup)
                    MyPanel.ItemName = "Middle"
                    MyGroup.QueryDashBoardPanels.Add(MyPanel)
                Case 2
                    MyPanel = New Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel(MyGroup)
                    MyPanel.ItemName = "Low"
                    MyGroup.QueryDashBoardPanels.Add(MyPanel)
            End Select
        Next
        Try
            ' As in the other overload, an invalid generated document returns without a message
            ' and nothing is registered.
            MyDashboard.CreateXMLNode()
            If MyDashboard.IsValidDocument = False Then Exit Sub
            Dim MyList As New ArrayList
            Dim MyCount As Integer = 0
            For Each MyGroup In MyDashboard.QueryDashBoardGroups
                If Not MyGroup.QueryDashBoardPanels Is Nothing Then
                    If MyGroup.QueryDashBoardPanels.Count > 0 Then
                        For Each MyPanel In MyGroup.QueryDashBoardPanels
                            'paste the mdx here
                            If Not MyCount > MyMdxs.Count - 1 Then
                                If Not MyMdxs(MyCount) Is Nothing Then
                                    If Not MyMdxs(MyCount) = "" Then
                                        ' Passing False here, against True in the designer
                                        ' overload, is the only difference in how the two
                                        ' overloads paste.
                                        MyPanel.Paste(MyItem, MyMdxs(MyCount), False)
                                        Dim MyMax As Integer
                                        Dim MyMin As Integer
                                        ' Renames by position. For example, MinimumValue 10 and
                                        ' MaximumValue 50 give High_10? No: they give High_50,
                                        ' Middle_10_50 and Low_10 before GetValidName. Without a
                                        ' measure, the plain High, Middle and Low names are used.
                                        Select Case MyCount
                                            Case 0
                                                If Not MyMeasure Is Nothing Then
                                                    MyMax = CType(MyMeasure.MaximumValue, Integer)
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, GetValidName("High_" & MyMax.ToString), MyError, False)
                                                Else
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, "High", MyError, False)
                                                End If

                                            Case 1
                                                If Not MyMeasure Is Nothing Then
                                                    MyMin = CType(MyMeasure.MinimumValue, Integer)
                                                    MyMax = CType(MyMeasure.MaximumValue, Integer)
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, GetValidName("Middle_" & MyMin.ToString & "_" & MyMax.ToString), MyError, False)
                                                Else
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, "Middle", MyError, False)
                                                End If
                                            Case 2
                                                If Not MyMeasure Is Nothing Then
                                                    MyMin = CType(MyMeasure.MinimumValue, Integer)
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, GetValidName("Low_" & MyMin.ToString), MyError, False)
                                                Else
                                                    MyDashboard.RenameQueryDocumentPanel(MyPanel, "Low", MyError, False)
                                                End If
                                        End Select
                                    Else
                                        ' An empty statement marks its panel for removal once the
                                        ' panel loop ends.
                                        MyList.Add(MyPanel)
                                    End If
                                End If
                            End If
                            MyCount += 1
                        Next
                        If MyList.Count > 0 Then
                            For Each MyItemPanel As Object In MyList
                                If MyItemPanel.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel) Then
                                    MyPanel = CType(MyItemPanel, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel)
                                    Try
                                        MyError = Nothing
                                        ' Exceptions are swallowed so the remaining panels are
                                        ' still unregistered and the dashboard still gets
                                        ' registered.
                                        MyGroup.UnRegisterQueryLayoutPanel(MyPanel, MyError, True)
                                    Catch exc As Exception
                                    End Try
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            MyDashboard.Type = Connectors.MSOlap80.AdomdInterop.Solutions.DashBoardType.Dynamic
            MyDashboard.FriendlyName = MyItemName
            SolutionClient.TempQueryDashBoards.Add(MyDashboard)
            ' Registration order matches the designer overload: the temporary list first, then the
            ' explorer.
            DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryDashBoard(MyDashboard, True)
        Catch exc As Exception
            System.Windows.Forms.MessageBox.Show(exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the query behind the active docked document in the workspace explorer's editor. The
    ''' document's form type picks the branch, and its Tag must be exactly the matching item type,
    ''' checked with GetType Is so subclasses are rejected. Any failed check returns without a
    ''' message.
    ''' </summary>
    Friend Sub OnMenuEditInEditor(ByVal sender As Object, ByVal e As EventArgs) Handles MenuEditInEditor.Click
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub
        ' For a dashboard source, the panel currently selected in the source view is edited with
        ' QueryResult's source MDX, so nothing happens until a result exists.
        If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource) Then
            If Not Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard) Then Exit Sub
            Dim MySource As GarroTix.CubePlayer.Viewer.FormQueryDashboardSource = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource)
            Dim MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard = MySource.QueryDashBoard
            If MyItem Is Nothing Then Exit Sub
            If MySource.CurrentPanelSource Is Nothing Then Exit Sub
            If MySource.CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Exit Sub
            If Not QueryResult Is Nothing Then
                Me.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(MySource.CurrentPanelSource.QueryDashBoardPanel, QueryResult.SourceMdx)
            End If
        ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) Then
            ' For a designer source, the designer's own MdxCommand is used, and an empty command
            ' skips the edit.
            If Not Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner) Then Exit Sub
            Dim MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner = Nothing
            Dim MySource As GarroTix.CubePlayer.Viewer.FormQueryDesignerSource = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource)
            MyItem = MySource.QueryDesigner
            If Not MyItem Is Nothing AndAlso Not MyItem.MdxCommand = "" Then
                Me.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(MyItem, MyItem.MdxCommand)
            End If
        ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource) Then
            ' For a results source, the QueryEditor is read from the form's Tag and edited with
            ' QueryResult's source MDX, which again must exist.
            If Not Me.DockingManager.ActiveDocument.DockHandler.Form.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor) Then Exit Sub
            Dim MyItem As Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor = Nothing
            Dim MySource As GarroTix.CubePlayer.Viewer.FormQueryResultsSource = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource)
            MyItem = CType(Me.DockingManager.ActiveDocument.DockHandler.Form.Tag, Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
            If Not MyItem Is Nothing AndAlso Not QueryResult Is Nothing Then
                Me.DCWorkspaceExplorer.WorkspaceExplorerControl.EditItem(MyItem, QueryResult.SourceMdx)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether the edit command applies to the active document, delegating to the
    ''' IsEditEnabled of the matching form. Types are matched by their full name as a string, so
    ''' renaming or moving one of these forms requires changing these cases too. Unlike
    ''' OnMenuEditInEditor, this method checks only that the Tag is present, not its type.
    ''' </summary>
    Private Function IsEditInEditorEnabled() As Boolean
        If Me.DockingManager.ActiveDocument Is Nothing Then Return False
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return False
        Dim MyType As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
        Select Case MyType
            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                Return CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).IsEditEnabled
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                Return CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).IsEditEnabled
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                Return CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).IsEditEnabled
            ' Any other document type disables the command.
            Case Else
                Return False
        End Select
    End Function

End Class
End Namespace
