' Lists the static report panels whose server, database and cube match the dialog's find criteria,
' decides whether the scan and folder buttons are enabled, and provides tree-node and server-name
' helpers. FillStaticReports walks every static report, then its groups and panels, and adds one
' list row per matching panel, reading the FindServer, FindDatabase and FindCube members.
' UpdateButtonStatus reads the find/replace text boxes and the option check boxes, so it should be
' called again whenever any of them changes. CheckNodeSelected reports its result only through the
' shared mvarIsNodeChecked flag, so a caller must reset that flag to False before each check.
Imports GarroTix.CubePlayer.Core
Imports GarroTix.Licensing
Imports GarroTix.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Rebuilds ListViewStaticReports from FormMain.MainForm.SolutionClient.StaticReports. A report
    ''' can produce several rows, one for each of its panels that passes the server, database and
    ''' cube test.
    ''' </summary>
    Private Sub FillStaticReports()

        ' The image list is assigned and the list cleared before the check box test, so unticking
        ' Static reports leaves the list empty.
        Me.ListViewStaticReports.SmallImageList = FormMain.MainForm.ImageList16
        Me.ListViewStaticReports.Items.Clear()

        If Not CheckBoxStaticReports.Checked Then Exit Sub

        Dim MyException As System.Exception
        ' Any exception in the walk is caught and dropped below, so the list keeps only the rows
        ' added before the failure.
        Try
            If FormMain.MainForm.SolutionClient.StaticReports Is Nothing Then
                Exit Sub
            End If

            ' A missing or empty report collection leaves the list empty without raising an error.
            If FormMain.MainForm.SolutionClient.StaticReports.Count <= 0 Then
                Exit Sub
            End If

            Dim item As ListViewItem
            Dim MyQueryStaticReport As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport
            Dim MyStaticReportBase As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport

            Dim MyQueryStaticReportGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportGroup
            Dim MyQueryStaticReportPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel
            Dim ChangeServer As Boolean
            Dim ChangeDatabase As Boolean
            Dim ChangeCube As Boolean
            Dim FindServerMatched As Boolean
            Dim FindChangeServer As String
            Dim FindChangeDatabase As String
            Dim FindChangeCube As String

            Dim AdjustChangeServer As Boolean
            Dim AdjustChangeDatabase As Boolean
            Dim AdjustChangeCube As Boolean
            Dim ReplaceChangeServer As String
            Dim ReplaceChangeDatabase As String
            Dim ReplaceChangeCube As String

            Dim CountMatchedDocuments As Integer

            For Each MyStaticReportBase In FormMain.MainForm.SolutionClient.StaticReports

                If Not MyStaticReportBase.QueryStaticReports Is Nothing Then
                    If MyStaticReportBase.QueryStaticReports.Count > 0 Then

                        For Each MyQueryStaticReport In MyStaticReportBase.QueryStaticReports

                            ' The panel count is reset for each report. It counts panels across
                            ' all of that report's groups and picks the branch of the Select Case
                            ' below.
                            CountMatchedDocuments = 0
                            MyQueryStaticReportPanel = Nothing
                            ' Only a valid document has its panels counted. An invalid one keeps a
                            ' count of 0 and adds no rows.
                            If CType(MyQueryStaticReport, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport).IsValidDocument Then
                                For Each MyQueryStaticReportGroup In MyQueryStaticReport.QueryStaticReportGroups

                                    If Not MyQueryStaticReportGroup.QueryStaticReportPanels Is Nothing Then
                                        If MyQueryStaticReportGroup.QueryStaticReportPanels.Count > 0 Then
                                            For Each MyQueryStaticReportPanel In MyQueryStaticReportGroup.QueryStaticReportPanels
                                                CountMatchedDocuments = CountMatchedDocuments + 1
                                            Next
                                        End If
                                    End If

                                Next
                            End If

                            ' Zero panels adds nothing. Exactly one panel and more than one panel
                            ' both run the same per-panel match test on every panel of the report.
                            Select Case CountMatchedDocuments
                                Case 0
                                    'Do Nothing
                                Case 1
                                    If MyQueryStaticReport.IsValidDocument Then
                                        For Each MyQueryStaticReportGroup In MyQueryStaticReport.QueryStaticReportGroups

                                            If Not MyQueryStaticReportGroup.QueryStaticReportPanels Is Nothing Then
                                                If MyQueryStaticReportGroup.QueryStaticReportPanels.Count > 0 Then
                                                    For Each MyQueryStaticReportPanel In MyQueryStaticReportGroup.QueryStaticReportPanels

                                                        FindServerMatched = True
                                                        ReplaceChangeServer = ReplaceServer
                                                        ReplaceChangeDatabase = ReplaceDatabase
                                                        ReplaceChangeCube = ReplaceCube
                                                        ChangeServer = False
                                                        ChangeDatabase = False
                                                        ChangeCube = False

                                                        ' A find value of "*" matches any server. Any other
                                                        ' value is compared without regard to case through
                                                        ' ToUpper, so "olap1" matches a panel server of
                                                        ' "OLAP1". A panel name of Nothing throws here, and
                                                        ' the outer Catch ends the fill.
                                                        If FindServer = "*" Then
                                                            ReplaceChangeServer = "*"
                                                            ChangeServer = True
                                                        Else
                                                            If FindServer.ToUpper.Equals(MyQueryStaticReportPanel.ServerName.ToUpper) Then
                                                                ChangeServer = True
                                                            End If
                                                        End If

                                                        ' The database test follows the same rule as the
                                                        ' server test: "*" matches anything, otherwise the
                                                        ' names are compared without regard to case.
                                                        If FindDatabase = "*" Then
                                                            ReplaceChangeDatabase = "*"
                                                            ChangeDatabase = True
                                                        Else
                                                            If FindDatabase.ToUpper.Equals(MyQueryStaticReportPanel.DatabaseName.ToUpper) Then
                                                                ChangeDatabase = True
                                                            End If
                                                        End If

                                                        ' The cube test uses the same "*" wildcard and
                                                        ' case-insensitive comparison.
                                                        If FindCube = "*" Then
                                                            ReplaceChangeCube = "*"
                                                            ChangeCube = True
                                                        Else
                                                            If FindCube.ToUpper.Equals(MyQueryStaticReportPanel.CubeName.ToUpper) Then
                                                                ChangeCube = True
                                                            End If
                                                        End If

                                                        ' A row is added only when all three tests pass. The
                                                        ' row shows the report's ItemName with image 111
                                                        ' from ImageList16, and its Tag keeps the matched
                                                        ' panel object.
                                                        If ChangeServer AndAlso ChangeDatabase AndAlso ChangeCube Then
                                                            item = New ListViewItem(MyQueryStaticReport.ItemName)
                                                            item.ImageIndex = 111
                                                            item.Tag = MyQueryStaticReportPanel
                                                            ListViewStaticReports.Items.Add(item)
                                                            FindServerMatched = True
                                                        Else
                                                            FindServerMatched = False
                                                        End If

                                                    Next
                                                End If
                                            End If

                                        Next
                                    End If

                                ' This branch applies when the report has two or more panels. Each
                                ' panel gets its own row when it matches, so a report with three
                                ' matching panels shows its name three times.
                                Case Is > 1
                                    If MyQueryStaticReport.IsValidDocument Then
                                        For Each MyQueryStaticReportGroup In MyQueryStaticReport.QueryStaticReportGroups

                                            If Not MyQueryStaticReportGroup.QueryStaticReportPanels Is Nothing Then
                                                If MyQueryStaticReportGroup.QueryStaticReportPanels.Count > 0 Then
                                                    For Each MyQueryStaticReportPanel In MyQueryStaticReportGroup.QueryStaticReportPanels

                                                        FindServerMatched = True
                                                        FindChangeServer = ReplaceServer
                                                        FindChangeDatabase = ReplaceDatabase
                                                        FindChangeCube = ReplaceCube
                                                        AdjustChangeServer = False
                                                        AdjustChangeDatabase = False
                                                        AdjustChangeCube = False

                                                        ' Same wildcard and case-insensitive server test as
                                                        ' in the single-panel branch.
                                                        If FindServer = "*" Then
                                                            FindChangeServer = "*"
                                                            AdjustChangeServer = True
                                                        Else
                                                            If FindServer.ToUpper.Equals(MyQueryStaticReportPanel.ServerName.ToUpper) Then
                                                                AdjustChangeServer = True
                                                            End If
                                                        End If

                                                        If FindDatabase = "*" Then
                                                            FindChangeDatabase = "*"
                                                            AdjustChangeDatabase = True
                                                        Else
                                                            If FindDatabase.ToUpper.Equals(MyQueryStaticReportPanel.DatabaseName.ToUpper) Then
                                                                AdjustChangeDatabase = True
                                                            End If
                                                        End If

                                                        If FindCube = "*" Then
                                                            FindChangeCube = "*"
                                                            AdjustChangeCube = True
                                                        Else
                                                            If FindCube.ToUpper.Equals(MyQueryStaticReportPanel.CubeName.ToUpper) Then
                                                                AdjustChangeCube = True
                                                            End If
                                                        End If

                                                        ' A panel is added only when server, database and
                                                        ' cube all match, with the same text, image and Tag
                                                        ' as a single-panel match.
                                                        If AdjustChangeServer AndAlso AdjustChangeDatabase AndAlso AdjustChangeCube Then
                                                            item = New ListViewItem(MyQueryStaticReport.ItemName)
                                                            item.ImageIndex = 111
                                                            item.Tag = MyQueryStaticReportPanel
                                                            ListViewStaticReports.Items.Add(item)
                                                            FindServerMatched = True
                                                        Else
                                                            FindServerMatched = False
                                                        End If

                                                    Next
                                                End If
                                            End If

                                        Next
                                    End If

                            End Select

                        Next

                    End If
                End If

            Next

        Catch ex As System.Exception
            MyException = ex
            'Do Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Enables ButtonScan and ButtonSelectFolder from the current text box and check box states.
    ''' Surrounding spaces in the text boxes are ignored through Trim.
    ''' </summary>
    Private Sub UpdateButtonStatus()

        Dim MyBooleanControl As Boolean = TextBoxFindServer.Text.Trim.Length > 0

        MyBooleanControl = MyBooleanControl OrElse TextBoxReplaceServer.Text.Trim.Length > 0
        MyBooleanControl = MyBooleanControl OrElse TextBoxFindDatabase.Text.Trim.Length > 0
        MyBooleanControl = MyBooleanControl OrElse TextBoxReplaceDatabase.Text.Trim.Length > 0
        MyBooleanControl = MyBooleanControl OrElse TextBoxFindCube.Text.Trim.Length > 0
        MyBooleanControl = MyBooleanControl OrElse TextBoxReplaceCube.Text.Trim.Length > 0

        MyBooleanControl = False

        ' From here the flag becomes True only when at least one find/replace pair has both boxes
        ' non-blank. For example, find server "A" with a blank replace server gives False, but
        ' adding find cube "X" and replace cube "Y" gives True.
        If TextBoxFindServer.Text.Trim.Length > 0 Then
            If TextBoxReplaceServer.Text.Trim.Length > 0 Then MyBooleanControl = True
        End If

        If TextBoxReplaceServer.Text.Trim.Length > 0 Then
            If TextBoxFindServer.Text.Trim.Length > 0 Then MyBooleanControl = True
        End If

        If TextBoxFindDatabase.Text.Trim.Length > 0 Then
            If TextBoxReplaceDatabase.Text.Trim.Length > 0 Then MyBooleanControl = True
        End If

        If TextBoxReplaceDatabase.Text.Trim.Length > 0 Then
            If TextBoxFindDatabase.Text.Trim.Length > 0 Then MyBooleanControl = True
        End If

        If TextBoxFindCube.Text.Trim.Length > 0 Then
            If TextBoxReplaceCube.Text.Trim.Length > 0 Then MyBooleanControl = True
        End If

        If TextBoxReplaceCube.Text.Trim.Length > 0 Then
            If TextBoxFindCube.Text.Trim.Length > 0 Then MyBooleanControl = True
        End If

        ' Only the first ticked option, in the order Workspace, Dashboard, Dynamic documents,
        ' Static reports, Local files, Selected folders, ABC analysis, decides ButtonScan.Enabled.
        ' If none is ticked, the button is disabled.
        Select Case True
            Case CheckBoxWorkspace.CheckState = CheckState.Checked
                ButtonScan.Enabled = MyBooleanControl AndAlso CheckBoxWorkspace.CheckState = CheckState.Checked
            Case CheckBoxDashboard.CheckState = CheckState.Checked
                ButtonScan.Enabled = MyBooleanControl AndAlso CheckBoxDashboard.CheckState = CheckState.Checked
            Case CheckBoxDynamicDocuments.CheckState = CheckState.Checked
                ButtonScan.Enabled = MyBooleanControl AndAlso CheckBoxDynamicDocuments.CheckState = CheckState.Checked
            Case CheckBoxStaticReports.CheckState = CheckState.Checked
                ButtonScan.Enabled = MyBooleanControl AndAlso CheckBoxStaticReports.CheckState = CheckState.Checked
            Case CheckBoxLocalFiles.CheckState = CheckState.Checked
                ButtonScan.Enabled = MyBooleanControl AndAlso CheckBoxLocalFiles.CheckState = CheckState.Checked
            Case CheckBoxSelectedFolders.CheckState = CheckState.Checked
                ButtonScan.Enabled = MyBooleanControl AndAlso CheckBoxSelectedFolders.CheckState = CheckState.Checked
            Case CheckBoxABCAnalysis.CheckState = CheckState.Checked
                ButtonScan.Enabled = MyBooleanControl AndAlso CheckBoxABCAnalysis.CheckState = CheckState.Checked
            Case Else
                ButtonScan.Enabled = False
        End Select

        ' The folder button follows only the Selected folders check box. It does not depend on the
        ' text boxes.
        ButtonSelectFolder.Enabled = (CheckBoxSelectedFolders.CheckState = CheckState.Checked)

    End Sub

    ''' <summary>
    ''' Searches the descendants of MyTreeNode depth-first, without testing the node itself, and
    ''' sets mvarIsNodeChecked to True at the first checked one. Once the flag is True, every
    ''' further call, including pending recursive ones, exits at once.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyTreeNode As TreeNode)

        If mvarIsNodeChecked Then Exit Sub

        Dim MySubTreeNode As TreeNode
        For Each MySubTreeNode In MyTreeNode.Nodes

            ' A checked child ends this call. An unchecked child is searched through its own
            ' subtree before the loop moves to the next sibling.
            If MySubTreeNode.Checked Then
                mvarIsNodeChecked = True
                Exit Sub
            Else

                If MySubTreeNode.Nodes.Count > 0 Then
                    CheckNodeSelected(MySubTreeNode)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns the part of a server name before the first backslash, so "HOST\INST" gives "HOST". A
    ''' name without a backslash is returned whole.
    ''' </summary>
    Private Function GetServerNameOnly(ByVal MyFullServerName As String) As String

        Try
            ' A blank or all-space name is returned unchanged. Because VB's Trim turns Nothing
            ' into "", a Nothing input is also returned as Nothing.
            If Len(Trim(MyFullServerName)) = 0 Then
                GetServerNameOnly = MyFullServerName
                Exit Function
            End If

            Dim FirstDash As Integer
            ' InStr is 1-based, so Left takes FirstDash - 1 characters. For "HOST\INST", FirstDash
            ' is 5 and Left returns 4 characters. An input that starts with "\" gives "".
            FirstDash = InStr(1, MyFullServerName, "\")
            If FirstDash > 0 Then
                GetServerNameOnly = Microsoft.VisualBasic.Strings.Left(MyFullServerName, FirstDash - 1)
            Else
                GetServerNameOnly = MyFullServerName
            End If

        Catch ex As System.Exception
            GetServerNameOnly = MyFullServerName
        End Try

    End Function

    ''' <summary>
    ''' Returns the part of a server name after the first backslash, so "HOST\INST" gives "INST" and
    ''' "A\B\C" gives "B\C". Blank input and input without a backslash both give String.Empty.
    ''' </summary>
    Private Function GetInstanceNameOnly(ByVal MyFullServerName As String) As String

        Try
            If Len(Trim(MyFullServerName)) = 0 Then
                GetInstanceNameOnly = String.Empty
                Exit Function
            End If

            Dim FirstDash As Integer
            FirstDash = InStr(1, MyFullServerName, "\")
            If FirstDash > 0 Then
                ' Mid starts one character past the backslash and takes everything to the end of
                ' the string. A name ending in "\" gives "".
                GetInstanceNameOnly = Mid(MyFullServerName, FirstDash + 1)
            Else
                GetInstanceNameOnly = String.Empty
            End If

        Catch ex As System.Exception
            ' If anything fails, the whole input is returned rather than an empty string.
            GetInstanceNameOnly = MyFullServerName
        End Try

    End Function

    ''' <summary>
    ''' Unchecks every ancestor of ParentNode up to the root, leaving ParentNode itself unchanged. A
    ''' node without a parent does nothing.
    ''' </summary>
    Private Sub UnCheckParentNodes(ByVal ParentNode As TreeNode)

        Try
            Dim MyNode As TreeNode
            MyNode = ParentNode.Parent
            Do While Not MyNode Is Nothing
                ' Setting Checked through code still raises the TreeView's BeforeCheck and
                ' AfterCheck events for each ancestor whose state changes. Any exception from that
                ' is swallowed, and the walk stops at that point.
                MyNode.Checked = False
                MyNode = MyNode.Parent
            Loop
        Catch ex As System.Exception
            'Do Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets every descendant of MyTreeNode, at all depths, to nodeChecked, visiting each parent
    ''' before its children. MyTreeNode's own state is left as it is.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByVal MyTreeNode As TreeNode, ByVal nodeChecked As Boolean)

        Dim MyNode As TreeNode
        For Each MyNode In MyTreeNode.Nodes

            MyNode.Checked = nodeChecked

            If MyNode.Nodes.Count > 0 Then
                Me.CheckAllChildNodes(MyNode, nodeChecked)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Runs a non-empty MDX string through QueryMDXParser.ChangeCubeName with the given cube name
    ''' and returns the parser's result.
    ''' </summary>
    Private Function GetChangeCubeName(ByVal MyMdx As String, ByVal MyCubeName As String) As String

        Dim ChangedMdx As String = ""
        ' Nothing or an empty MDX string skips the parser, and the function returns "" rather than
        ' Nothing.
        If Not MyMdx Is Nothing AndAlso MyMdx <> "" Then
            Dim MyQueryMDXParser As New QueryMDXParser(MyMdx)
            ChangedMdx = MyQueryMDXParser.ChangeCubeName(MyCubeName)
        End If

        GetChangeCubeName = ChangedMdx

    End Function

End Class
End Namespace
