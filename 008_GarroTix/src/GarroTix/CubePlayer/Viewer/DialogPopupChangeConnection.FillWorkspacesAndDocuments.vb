' Fills three list views in this dialog with the query designers, editors and dashboard panels
' whose server, database and cube names match the dialog's FindServer, FindDatabase and FindCube
' values, where a value of "*" matches anything. Each fill method sets its image list and clears
' its list, stops if its check box is unchecked, and then walks part of the object tree held by
' FormMain.MainForm.SolutionClient. A matched object becomes a ListViewItem whose Tag holds that
' object and whose text says where it was found. The Find values must be set before any fill runs.
' Any exception inside a fill ends it silently and leaves the items already added in place.
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Walks every solution of every project in SolutionClient.Projects and lists matches into
    ''' ListViewWorkspaces. Within one solution the designers come first, then the editors, then the
    ''' dashboard panels. They use image indexes 6, 7 and 108 of ImageList16.
    ''' </summary>
    Private Sub FillWorkspaces()

        ' The image list is assigned and the list is cleared before the check box test. Calling
        ' this with CheckBoxWorkspace unchecked therefore empties the list rather than leaving
        ' older matches in it.
        ListViewWorkspaces.SmallImageList = FormMain.MainForm.ImageList16
        ListViewWorkspaces.Items.Clear()

        If CheckBoxWorkspace.Checked = False Then Exit Sub

        ' The empty Catch below swallows any exception raised from here on. A failure part way
        ' through the walk leaves the items added so far and shows no message.
        Try

            ' A Nothing project collection and an empty one both end the fill with an empty list.
            If FormMain.MainForm.SolutionClient.Projects Is Nothing Then Exit Sub
            If FormMain.MainForm.SolutionClient.Projects.Count <= 0 Then Exit Sub

            ' A project is never matched against the Find values. Only its ItemName is used, in
            ' the text of the items found under it.
            For Each Current_Project As Project In FormMain.MainForm.SolutionClient.Projects

                ' Solutions, designers and editors that are Nothing or have a Count of 0 are
                ' skipped rather than treated as errors, and the walk goes on with the next one.
                If Not Current_Project.Solutions Is Nothing AndAlso Current_Project.Solutions.Count > 0 Then

                    For Each Current_Solution As Solution In Current_Project.Solutions

                        If Not Current_Solution.QueryDesigners Is Nothing AndAlso Current_Solution.QueryDesigners.Count > 0 Then

                            For Each Current_Designer As QueryDesigner In Current_Solution.QueryDesigners

                                Dim OK As Boolean = True

                                Dim _Newserver As String = Me.ReplaceServer
                                Dim _NewDatabase As String = Me.ReplaceDatabase
                                Dim _NewCube As String = Me.ReplaceCube
                                Dim _Server As Boolean = False
                                Dim _DataBase As Boolean = False
                                Dim _Cube As Boolean = False

                                ' Only a Find value of exactly "*" is a wildcard, and it matches
                                ' even a designer whose name is Nothing. Example: with FindServer
                                ' "*", FindDatabase "Sales" and FindCube "*", every designer whose
                                ' DatabaseName is "sales" in any case is listed, whatever its
                                ' server and cube.
                                If FindServer = "*" Then
                                    _Newserver = "*"
                                    _Server = True
                                Else
                                    ' ToUpper on both sides makes the match case-insensitive under
                                    ' the current culture, so "srv01" matches "SRV01". FindServer
                                    ' must not be Nothing here, or ToUpper throws and the Catch
                                    ' ends the fill. A Nothing ServerName never matches a name.
                                    If FindServer.ToUpper.Equals(If(Current_Designer.ServerName, String.Empty).ToUpper) Then
                                        _Server = True
                                    End If
                                End If

                                If FindDatabase = "*" Then
                                    _NewDatabase = "*"
                                    _DataBase = True
                                Else
                                    ' The same rule as for the server. A Nothing DatabaseName
                                    ' never matches a specific FindDatabase.
                                    If FindDatabase.ToUpper.Equals(If(Current_Designer.DatabaseName, String.Empty).ToUpper) Then
                                        _DataBase = True
                                    End If
                                End If

                                If FindCube = "*" Then
                                    _NewCube = "*"
                                    _Cube = True
                                Else
                                    If FindCube.ToUpper.Equals(If(Current_Designer.CubeName, String.Empty).ToUpper) Then
                                        _Cube = True
                                    End If
                                End If

                                ' All three parts must match. A designer with the right server and
                                ' database but a different cube stays out of the list.
                                If _Server AndAlso _DataBase AndAlso _Cube Then

                                    Dim dlistitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(Current_Designer.ItemName)
                                    ' Example: a designer "Sales" in project "P1" and solution
                                    ' "S1" shows as "Sales (Workspace : P1 ,Solution : S1)".
                                    dlistitem.Text = dlistitem.Text & " (Workspace : " & Current_Project.ItemName & " ,Solution : " & Current_Solution.ItemName & ")"
                                    dlistitem.ImageIndex = 6
                                    ' The Tag holds the designer object itself, so a selected item
                                    ' leads back to it without looking it up by name.
                                    dlistitem.Tag = Current_Designer
                                    ' Items are appended in walk order, by project, then solution,
                                    ' then designers, editors and panels.
                                    ListViewWorkspaces.Items.Add(dlistitem)

                                    OK = True

                                Else

                                    OK = False

                                End If

                            Next

                        End If

                        ' The editors of the same solution are checked after its designers. They
                        ' use the same matching and the same text, and differ only in type, Tag
                        ' and image index 7.
                        If Not Current_Solution.QueryEditors Is Nothing AndAlso Current_Solution.QueryEditors.Count > 0 Then

                            For Each Current_Editor As QueryEditor In Current_Solution.QueryEditors
                                Dim OK As Boolean = True

                                Dim _Newserver As String = Me.ReplaceServer
                                Dim _NewDatabase As String = Me.ReplaceDatabase
                                Dim _NewCube As String = Me.ReplaceCube
                                Dim _Server As Boolean = False
                                Dim _DataBase As Boolean = False
                                Dim _Cube As Boolean = False

                                ' The wildcard and case rules are the same as for designers. A
                                ' Nothing name on the editor only matches when the Find value is
                                ' "*".
                                If FindServer = "*" Then
                                    _Newserver = "*"
                                    _Server = True
                                Else
                                    If FindServer.ToUpper.Equals(If(Current_Editor.ServerName, String.Empty).ToUpper) Then
                                        _Server = True
                                    End If
                                End If

                                If FindDatabase = "*" Then
                                    _NewDatabase = "*"
                                    _DataBase = True
                                Else
                                    If FindDatabase.ToUpper.Equals(If(Current_Editor.DatabaseName, String.Empty).ToUpper) Then
                                        _DataBase = True
                                    End If
                                End If

                                If FindCube = "*" Then
                                    _NewCube = "*"
                                    _Cube = True
                                Else
                                    If FindCube.ToUpper.Equals(If(Current_Editor.CubeName, String.Empty).ToUpper) Then
                                        _Cube = True
                                    End If
                                End If

                                If _Server AndAlso _DataBase AndAlso _Cube Then

                                    Dim dlistitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(Current_Editor.ItemName)
                                    dlistitem.Text = dlistitem.Text & " (Workspace : " & Current_Project.ItemName & " ,Solution : " & Current_Solution.ItemName & ")"
                                    dlistitem.ImageIndex = 7
                                    dlistitem.Tag = Current_Editor
                                    ListViewWorkspaces.Items.Add(dlistitem)

                                    OK = True

                                Else

                                    OK = False

                                End If
                            Next

                        End If

                            ' Dashboards are walked for each solution, even one with no designers
                            ' or editors. QueryDashboards must not be Nothing here, or the For
                            ' Each throws and the Catch ends the whole fill.
                            For Each Current_Dashboard As QueryDashBoard In Current_Solution.QueryDashboards

                                If Not Current_Dashboard.QueryDashBoardGroups Is Nothing Then
                                    If Current_Dashboard.QueryDashBoardGroups.Count > 0 Then

                                        ' The CType needs the groups collection to be a List(Of
                                        ' QueryDashBoardGroup) at run time. Any other type raises
                                        ' an InvalidCastException, which the Catch swallows,
                                        ' ending the fill.
                                        For Each Current_DashBoardGroup As QueryDashBoardGroup In CType(Current_Dashboard.QueryDashBoardGroups, System.Collections.Generic.List(Of QueryDashBoardGroup))
                                            If Not Current_DashBoardGroup.QueryDashBoardPanels Is Nothing Then
                                                If Current_DashBoardGroup.QueryDashBoardPanels.Count > 0 Then
                                                    ' The panels collection has the same run-time type
                                                    ' requirement, List(Of QueryDashBoardPanel). Groups
                                                    ' whose panels are Nothing or empty are skipped.
                                                    For Each Current_DashBoardPanel As QueryDashBoardPanel In CType(Current_DashBoardGroup.QueryDashBoardPanels, System.Collections.Generic.List(Of QueryDashBoardPanel))
                                                        Dim OK As Boolean = True

                                                        Dim _Newserver As String = Me.ReplaceServer
                                                        Dim _NewDatabase As String = Me.ReplaceDatabase
                                                        Dim _NewCube As String = Me.ReplaceCube
                                                        Dim _Server As Boolean = False
                                                        Dim _DataBase As Boolean = False
                                                        Dim _Cube As Boolean = False

                                                        ' A panel is matched on its own server, database and
                                                        ' cube names, not on those of its dashboard or
                                                        ' solution.
                                                        If FindServer = "*" Then
                                                            _Newserver = "*"
                                                            _Server = True
                                                        Else
                                                            ' A panel with a Nothing ServerName never matches
                                                            ' a specific FindServer.
                                                            If FindServer.ToUpper.Equals(If(Current_DashBoardPanel.ServerName, String.Empty).ToUpper) Then
                                                                _Server = True
                                                            End If
                                                        End If

                                                        If FindDatabase = "*" Then
                                                            _NewDatabase = "*"
                                                            _DataBase = True
                                                        Else
                                                            If FindDatabase.ToUpper.Equals(If(Current_DashBoardPanel.DatabaseName, String.Empty).ToUpper) Then
                                                                _DataBase = True
                                                            End If
                                                        End If

                                                        If FindCube = "*" Then
                                                            _NewCube = "*"
                                                            _Cube = True
                                                        Else
                                                            If FindCube.ToUpper.Equals(If(Current_DashBoardPanel.CubeName, String.Empty).ToUpper) Then
                                                                _Cube = True
                                                            End If
                                                        End If

                                                        ' All three parts must match, as for designers and
                                                        ' editors.
                                                        If _Server AndAlso _DataBase AndAlso _Cube Then

                                                            Dim dlistitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(Current_DashBoardPanel.ItemName)
                                                            ' The text of a panel item names only its dashboard,
                                                            ' not the project or solution. Example: panel
                                                            ' "Top10" in dashboard "Sales" shows as "Top10
                                                            ' (Sales )", with a space before the closing
                                                            ' parenthesis.
                                                            dlistitem.Text = dlistitem.Text & " (" & Current_Dashboard.ItemName & " )"
                                                            dlistitem.ImageIndex = 108
                                                            ' Both ListViewDashboards and
                                                            ' ListViewDynamicDocuments use the same panel image
                                                            ' 108 and the same Tag form.
                                                            dlistitem.Tag = Current_DashBoardPanel
                                                            ListViewWorkspaces.Items.Add(dlistitem)

                                                            OK = True

                                                        Else

                                                            OK = False

                                                        End If
                                                    Next
                                                End If
                                            End If

                                        Next

                                    End If
                                End If

                            Next
                    Next
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Lists the matching panels of the dashboards held directly on SolutionClient.QueryDashBoards
    ''' into ListViewDashboards. No projects or solutions are read here. Matching, text, Tag and
    ''' image index follow the panel rules of FillWorkspaces.
    ''' </summary>
    Private Sub FillDashboards()

        ' As in FillWorkspaces, the list is cleared before the check box test, so an unchecked
        ' CheckBoxDashboard leaves it empty.
        ListViewDashboards.SmallImageList = FormMain.MainForm.ImageList16
        ListViewDashboards.Items.Clear()

        If CheckBoxDashboard.Checked = False Then Exit Sub

        ' The empty Catch ends the fill on any exception and keeps the items already added.
        Try

            ' A Nothing or empty top-level dashboard collection ends the fill. Further down,
            ' groups and panels that are Nothing or empty are only skipped.
            If FormMain.MainForm.SolutionClient.QueryDashBoards Is Nothing Then Exit Sub
            If FormMain.MainForm.SolutionClient.QueryDashBoards.Count <= 0 Then Exit Sub

            For Each Current_Dashboard As QueryDashBoard In FormMain.MainForm.SolutionClient.QueryDashBoards

                If Not Current_Dashboard.QueryDashBoardGroups Is Nothing Then
                    If Current_Dashboard.QueryDashBoardGroups.Count > 0 Then

                        ' The groups must be a List(Of QueryDashBoardGroup) at run time. Any other
                        ' type throws, and the Catch ends the fill.
                        For Each Current_DashBoardGroup As QueryDashBoardGroup In CType(Current_Dashboard.QueryDashBoardGroups, System.Collections.Generic.List(Of QueryDashBoardGroup))
                            If Not Current_DashBoardGroup.QueryDashBoardPanels Is Nothing Then
                                If Current_DashBoardGroup.QueryDashBoardPanels.Count > 0 Then
                                    ' The panels must likewise be a List(Of QueryDashBoardPanel)
                                    ' at run time.
                                    For Each Current_DashBoardPanel As QueryDashBoardPanel In CType(Current_DashBoardGroup.QueryDashBoardPanels, System.Collections.Generic.List(Of QueryDashBoardPanel))
                                        Dim OK As Boolean = True

                                        Dim _Newserver As String = Me.ReplaceServer
                                        Dim _NewDatabase As String = Me.ReplaceDatabase
                                        Dim _NewCube As String = Me.ReplaceCube
                                        Dim _Server As Boolean = False
                                        Dim _DataBase As Boolean = False
                                        Dim _Cube As Boolean = False

                                        If FindServer = "*" Then
                                            _Newserver = "*"
                                            _Server = True
                                        Else
                                            ' The match is case-insensitive. A Nothing ServerName
                                            ' on a panel never matches a specific FindServer.
                                            If FindServer.ToUpper.Equals(If(Current_DashBoardPanel.ServerName, String.Empty).ToUpper) Then
                                                _Server = True
                                            End If
                                        End If

                                        ' The database and cube parts follow the server rule. "*"
                                        ' matches anything. Any other value needs an equal name,
                                        ' ignoring case, and a Nothing name fails.
                                        If FindDatabase = "*" Then
                                            _NewDatabase = "*"
                                            _DataBase = True
                                        Else
                                            If FindDatabase.ToUpper.Equals(If(Current_DashBoardPanel.DatabaseName, String.Empty).ToUpper) Then
                                                _DataBase = True
                                            End If
                                        End If

                                        If FindCube = "*" Then
                                            _NewCube = "*"
                                            _Cube = True
                                        Else
                                            If FindCube.ToUpper.Equals(If(Current_DashBoardPanel.CubeName, String.Empty).ToUpper) Then
                                                _Cube = True
                                            End If
                                        End If

                                        ' A panel is listed only when its server, database and
                                        ' cube all match. Example: FindCube "Budget" leaves out a
                                        ' panel whose CubeName is "Finance", even when the server
                                        ' and database match.
                                        If _Server AndAlso _DataBase AndAlso _Cube Then

                                            Dim dlistitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(Current_DashBoardPanel.ItemName)
                                            ' The text is the same as for panels in
                                            ' FillWorkspaces, so "Top10" in dashboard "Sales"
                                            ' reads "Top10 (Sales )".
                                            dlistitem.Text = dlistitem.Text & " (" & Current_Dashboard.ItemName & " )"
                                            dlistitem.ImageIndex = 108
                                            dlistitem.Tag = Current_DashBoardPanel
                                            ListViewDashboards.Items.Add(dlistitem)

                                            OK = True

                                        Else

                                            OK = False

                                        End If
                                    Next
                                End If
                            End If

                        Next

                    End If
                End If

            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Lists the matching editors and dashboard panels from the solutions of
    ''' SolutionClient.DynamicProject into ListViewDynamicDocuments. Unlike FillWorkspaces it has no
    ''' project loop and checks no designers. Within one solution the editors come before the
    ''' panels.
    ''' </summary>
    Private Sub FillDynamicDocuments()

        ' Clearing before the check box test means an unchecked CheckBoxDynamicDocuments always
        ' leaves this list empty.
        ListViewDynamicDocuments.SmallImageList = FormMain.MainForm.ImageList16
        ListViewDynamicDocuments.Items.Clear()

        If CheckBoxDynamicDocuments.Checked = False Then Exit Sub

        ' Any exception from here on is swallowed by the empty Catch, and the items added so far
        ' stay in the list.
        Try

            ' A Nothing DynamicProject, a Nothing Solutions collection or an empty one each end
            ' the fill with an empty list. The checks run in this order so that a Nothing parent
            ' is caught before its member is read.
            If FormMain.MainForm.SolutionClient.DynamicProject Is Nothing Then Exit Sub
            If FormMain.MainForm.SolutionClient.DynamicProject.Solutions Is Nothing Then Exit Sub
            If FormMain.MainForm.SolutionClient.DynamicProject.Solutions.Count <= 0 Then Exit Sub

            For Each Current_Solution As Solution In FormMain.MainForm.SolutionClient.DynamicProject.Solutions

                ' A solution with Nothing or no editors skips straight to its dashboards.
                If Not Current_Solution.QueryEditors Is Nothing AndAlso Current_Solution.QueryEditors.Count > 0 Then

                    For Each Current_Editor As QueryEditor In Current_Solution.QueryEditors
                        Dim OK As Boolean = True

                        Dim _Newserver As String = Me.ReplaceServer
                        Dim _NewDatabase As String = Me.ReplaceDatabase
                        Dim _NewCube As String = Me.ReplaceCube
                        Dim _Server As Boolean = False
                        Dim _DataBase As Boolean = False
                        Dim _Cube As Boolean = False

                        ' The wildcard and case rules are the same as in the other fills.
                        If FindServer = "*" Then
                            _Newserver = "*"
                            _Server = True
                        Else
                            ' A Nothing ServerName on an editor never matches a specific
                            ' FindServer.
                            If FindServer.ToUpper.Equals(If(Current_Editor.ServerName, String.Empty).ToUpper) Then
                                _Server = True
                            End If
                        End If

                        ' The database and cube parts use the same rule. "*" matches anything,
                        ' otherwise the names must be equal ignoring case, and a Nothing name
                        ' fails.
                        If FindDatabase = "*" Then
                            _NewDatabase = "*"
                            _DataBase = True
                        Else
                            If FindDatabase.ToUpper.Equals(If(Current_Editor.DatabaseName, String.Empty).ToUpper) Then
                                _DataBase = True
                            End If
                        End If

                        If FindCube = "*" Then
                            _NewCube = "*"
                            _Cube = True
                        Else
                            If FindCube.ToUpper.Equals(If(Current_Editor.CubeName, String.Empty).ToUpper) Then
                                _Cube = True
                            End If
                        End If

                        ' The editor is listed only when all three parts match.
                        If _Server AndAlso _DataBase AndAlso _Cube Then

                            Dim dlistitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(Current_Editor.ItemName)
                            ' Example: editor "Q1" in dynamic solution "D1" shows as "Q1 (Dynamic
                            ' Document : D1)". No project name appears, since no project loop runs
                            ' here.
                            dlistitem.Text = dlistitem.Text & " (Dynamic Document : " & Current_Solution.ItemName & ")"
                            ' Editors here use image index 7, as the editors in FillWorkspaces do.
                            dlistitem.ImageIndex = 7
                            dlistitem.Tag = Current_Editor
                            ListViewDynamicDocuments.Items.Add(dlistitem)

                            OK = True

                        Else

                            OK = False

                        End If
                    Next

                End If

                ' This runs for every dynamic solution, even one without editors. As in
                ' FillWorkspaces, QueryDashboards must not be Nothing here, or the Catch ends the
                ' fill.
                For Each Current_Dashboard As QueryDashBoard In Current_Solution.QueryDashboards

                    If Not Current_Dashboard.QueryDashBoardGroups Is Nothing Then
                        If Current_Dashboard.QueryDashBoardGroups.Count > 0 Then

                            ' The groups and panels must be of run-time type List(Of
                            ' QueryDashBoardGroup) and List(Of QueryDashBoardPanel), or the CType
                            ' throws and the fill stops.
                            For Each Current_DashBoardGroup As QueryDashBoardGroup In CType(Current_Dashboard.QueryDashBoardGroups, System.Collections.Generic.List(Of QueryDashBoardGroup))
                                If Not Current_DashBoardGroup.QueryDashBoardPanels Is Nothing Then
                                    If Current_DashBoardGroup.QueryDashBoardPanels.Count > 0 Then
                                        For Each Current_DashBoardPanel As QueryDashBoardPanel In CType(Current_DashBoardGroup.QueryDashBoardPanels, System.Collections.Generic.List(Of QueryDashBoardPanel))
                                            Dim OK As Boolean = True

                                            Dim _Newserver As String = Me.ReplaceServer
                                            Dim _NewDatabase As String = Me.ReplaceDatabase
                                            Dim _NewCube As String = Me.ReplaceCube
                                            Dim _Server As Boolean = False
                                            Dim _DataBase As Boolean = False
                                            Dim _Cube As Boolean = False

                                            ' The panel matching is the same as in FillDashboards
                                            ' and uses the panel's own names.
                                            If FindServer = "*" Then
                                                _Newserver = "*"
                                                _Server = True
                                            Else
                                                If FindServer.ToUpper.Equals(If(Current_DashBoardPanel.ServerName, String.Empty).ToUpper) Then
                                                    _Server = True
                                                End If
                                            End If

                                            If FindDatabase = "*" Then
                                                _NewDatabase = "*"
                                                _DataBase = True
                                            Else
                                                If FindDatabase.ToUpper.Equals(If(Current_DashBoardPanel.DatabaseName, String.Empty).ToUpper) Then
                                                    _DataBase = True
                                                End If
                                            End If

                                            If FindCube = "*" Then
                                                _NewCube = "*"
                                                _Cube = True
                                            Else
                                                If FindCube.ToUpper.Equals(If(Current_DashBoardPanel.CubeName, String.Empty).ToUpper) Then
                                                    _Cube = True
                                                End If
                                            End If

                                            ' All three parts must match for the panel to be
                                            ' listed.
                                            If _Server AndAlso _DataBase AndAlso _Cube Then

                                                Dim dlistitem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(Current_DashBoardPanel.ItemName)
                                                ' The panel text and image are the same as in the
                                                ' other two fills. Only the target list differs.
                                                dlistitem.Text = dlistitem.Text & " (" & Current_Dashboard.ItemName & " )"
                                                dlistitem.ImageIndex = 108
                                                dlistitem.Tag = Current_DashBoardPanel
                                                ' Panels join ListViewDynamicDocuments after the
                                                ' editors of the same solution, so its items mix
                                                ' editors and panels in walk order.
                                                ListViewDynamicDocuments.Items.Add(dlistitem)

                                                OK = True

                                            Else

                                                OK = False

                                            End If
                                        Next
                                    End If
                                End If

                            Next

                        End If
                    End If

                Next

            Next

        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
