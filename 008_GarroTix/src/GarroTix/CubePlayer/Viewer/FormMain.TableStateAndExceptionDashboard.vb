' Keeps the main form's table ribbon in step with the active docked document, and builds temporary
' exception dashboards from a list of MDX statements. SetCheckedStateForTable clears every table
' display and results-mode button. It then reads both modes from whichever known query form is
' active and presses the matching menu items and icons. CreateExceptionDashboard asks for a layout
' direction and builds a one-group dashboard with up to three panels, pasting one MDX into each.
' When a measure is given, it renames the panels through GetValidName, then drops panels left with
' an empty MDX and registers the dashboard as temporary. The methods share no state beyond the
' form's controls and solution client.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
    Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
    Implements GarroTix.Orion.Applications.IApplication
    Implements GarroTix.Orion.Core.IParticle

    ''' <summary>
    ''' Both modes start at their sentinels, and only a recognised form with table display enabled
    ''' overwrites them, so every other path ends with both ribbon buttons disabled and nothing
    ''' pressed.
    ''' </summary>
    Friend Sub SetCheckedStateForTable()
        Dim MyDisplayMode As DisplayModeEnum = DisplayModeEnum.Undefined
        Dim MyGridResultsMode As GridResultsModeEnum = GridResultsModeEnum.gridresModeUnknown
        ' Guarded because the image list may be empty; indices 36 and 38 are the same ones the
        ' Simple and QueryResults branches choose later, so they serve as the default icons.
        If ImageList32.Images.Count > 0 Then
            Me.ToolButtonTableDisplay.LargeImage = ImageList32.Images(36)
            Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(38)
        End If
        ' Everything is reset before the early exits below, so switching to no document or an
        ' untagged one leaves the table buttons disabled and unpressed rather than showing the
        ' previous document's state.
        Me.ToolButtonTableDisplay.Enabled = False
        Me.ToolButtonTableShowAs.Enabled = False

        Me.MenuTableDisplaySimple.Pressed = False
        Me.MenuTableDisplayPartial.Pressed = False
        Me.MenuTableDisplayFull.Pressed = False
        Me.MenuTableResultsDisplayQueryResults.Pressed = False
        Me.MenuTableResultsDisplaySumsRight.Pressed = False
        Me.MenuTableResultsDisplaySumsBottom.Pressed = False
        Me.MenuTableResultsDisplaySumsBoth.Pressed = False
        Me.MenuTableResultsDisplayPercentSeries.Pressed = False
        Me.MenuTableResultsDisplayPercentSet.Pressed = False
        Me.MenuTableResultsDisplayMaxMin.Pressed = False
        Me.MenuTableResultsDisplayDifference.Pressed = False
        Me.MenuTableResultsDisplayAverage.Pressed = False
        Me.MenuTableResultsDisplayRank.Pressed = False
        Me.MenuTableResultsDisplayDissapation.Pressed = False
        Me.MenuTableResultsDisplayNormalSubTotal.Pressed = False

        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        ' An active form with no Tag is handled exactly like having no active document.
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If
        ' Dispatch is on the form's full type name as a string, so renaming or moving one of these
        ' classes silently drops it into the no-match path without any compile error.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType().FullName
            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                ' A form whose table display is switched off leaves both modes at their sentinels.
                If DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).IsTableDisplayEnabled Then
                    ' The dashboard, designer and results forms hold a CubePlayerTableSource whose
                    ' QueryTableResult carries both modes.
                    MyDisplayMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult.DisplayMode
                    MyGridResultsMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult.ResultsMode
                End If
                Exit Select
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                If DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).IsTableDisplayEnabled Then
                    MyDisplayMode = DirectCast(DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult).DisplayMode
                    MyGridResultsMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult.ResultsMode
                End If
                Exit Select
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                If DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).IsTableDisplayEnabled Then
                    MyDisplayMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult.DisplayMode
                    MyGridResultsMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).QueryTableResult.ResultsMode
                End If
                Exit Select

            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                If DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).IsTableDisplayEnabled Then
                    ' Static report forms expose their modes through QueryStaticResult on the
                    ' static-report base source instead of QueryTableResult.
                    MyDisplayMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.DisplayMode
                    MyGridResultsMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.ResultsMode
                End If
                Exit Select

            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                If DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).IsTableDisplayEnabled Then
                    MyDisplayMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.DisplayMode
                    MyGridResultsMode = DirectCast(DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportBaseSource).QueryStaticResult.ResultsMode
                End If
                Exit Select

            Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
                If DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDrillThrough).IsTableDisplayEnabled Then
                    ' Drill-through has no display mode, so only the Show As button can be enabled
                    ' for it, and the display icon keeps its default.
                    MyDisplayMode = DisplayModeEnum.Undefined
                    MyGridResultsMode = DirectCast(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDrillThrough).ControlDrillThrough.ResultsMode
                End If
                Exit Select
        End Select
        ' Each Pressed value is a plain comparison, so for Simple, Partial or Full exactly one of
        ' the three display items ends up pressed.
        If MyDisplayMode <> DisplayModeEnum.Undefined Then
            Me.ToolButtonTableDisplay.Enabled = True

            Me.MenuTableDisplaySimple.Pressed = (MyDisplayMode = DisplayModeEnum.Simple)
            Me.MenuTableDisplayPartial.Pressed = (MyDisplayMode = DisplayModeEnum.Partial)
            Me.MenuTableDisplayFull.Pressed = (MyDisplayMode = DisplayModeEnum.Full)
        End If
        If MyGridResultsMode <> GridResultsModeEnum.gridresModeUnknown Then
            ' At most one results item comes out pressed; a mode that matches none of the
            ' comparisons enables the button but presses nothing.
            Me.ToolButtonTableShowAs.Enabled = True
            ' A static report's plain view (_RegularSets, as it opens) is the view Normal draws.
            Me.MenuTableResultsDisplayQueryResults.Pressed = (MyGridResultsMode = GridResultsModeEnum.QueryResults OrElse MyGridResultsMode = GridResultsModeEnum._RegularSets)
            Me.MenuTableResultsDisplaySumsRight.Pressed = (MyGridResultsMode = GridResultsModeEnum.Sums_Right)
            Me.MenuTableResultsDisplaySumsBottom.Pressed = (MyGridResultsMode = GridResultsModeEnum.Sums_Bottom)
            Me.MenuTableResultsDisplaySumsBoth.Pressed = (MyGridResultsMode = GridResultsModeEnum.Sums_Both)
            Me.MenuTableResultsDisplayPercentSeries.Pressed = (MyGridResultsMode = GridResultsModeEnum.PercentSeries)
            Me.MenuTableResultsDisplayPercentSet.Pressed = (MyGridResultsMode = GridResultsModeEnum.PercentSet)
            Me.MenuTableResultsDisplayMaxMin.Pressed = (MyGridResultsMode = GridResultsModeEnum.MaxMin)
            Me.MenuTableResultsDisplayDifference.Pressed = (MyGridResultsMode = GridResultsModeEnum.Difference)
            Me.MenuTableResultsDisplayAverage.Pressed = (MyGridResultsMode = GridResultsModeEnum.Average)
            Me.MenuTableResultsDisplayRank.Pressed = (MyGridResultsMode = GridResultsModeEnum.Rank)
            Me.MenuTableResultsDisplayNormalSubTotal.Pressed = (MyGridResultsMode = GridResultsModeEnum.NormalSubtotal)
            ' The dispersion-in-set results mode is shown on the Dissapation button.
            Me.MenuTableResultsDisplayDissapation.Pressed = (MyGridResultsMode = GridResultsModeEnum.DispersionInSet)
        End If

        ' Icons change only for matched modes, and any other value keeps the default set at the
        ' top; that is how _RegularSets ends up with the QueryResults icon without a case of its
        ' own.
        If ImageList32.Images.Count > 0 Then
            Select Case MyDisplayMode
                Case DisplayModeEnum.Simple
                    Me.ToolButtonTableDisplay.LargeImage = ImageList32.Images(36)
                Case DisplayModeEnum.Partial
                    Me.ToolButtonTableDisplay.LargeImage = ImageList32.Images(35)
                Case DisplayModeEnum.Full
                    Me.ToolButtonTableDisplay.LargeImage = ImageList32.Images(37)
            End Select

            Select Case MyGridResultsMode
                Case GridResultsModeEnum.Average
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(44)
                Case GridResultsModeEnum.Difference
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(43)
                Case GridResultsModeEnum.MaxMin
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(42)
                Case GridResultsModeEnum.QueryResults
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(38)
                Case GridResultsModeEnum.PercentSeries
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(41)
                Case GridResultsModeEnum.PercentSet
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(40)
                Case GridResultsModeEnum.Rank
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(45)
                ' All three sums variants share one icon.
                Case GridResultsModeEnum.Sums_Both, GridResultsModeEnum.Sums_Right, GridResultsModeEnum.Sums_Bottom
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(39)
                Case GridResultsModeEnum.DispersionInSet
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(23)
                Case GridResultsModeEnum.NormalSubtotal
                    Me.ToolButtonTableShowAs.LargeImage = ImageList32.Images(47)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Strips some characters and turns others into underscores so a label can serve as a panel
    ''' name; characters not listed pass through unchanged, spaces included. Example: "Net Sales
    ''' (EU) - A/B" loses its brackets and slash, and its hyphen becomes "_", giving "Net Sales EU _
    ''' AB".
    ''' </summary>
    Friend Function GetValidName(ByVal MyName As String) As String

        Dim MyNewSubName As String = MyName
        ' Each replacement yields either nothing or "_", and "_" is never handled later, so the
        ' order of these steps does not change the result.
        MyNewSubName = Replace(MyNewSubName, "(", "")
        MyNewSubName = Replace(MyNewSubName, ")", "")
        MyNewSubName = Replace(MyNewSubName, "#", "")
        ' A minus sign is also a hyphen, so negative numbers in the suffixes built by
        ' CreateExceptionDashboard come out as "_".
        MyNewSubName = Replace(MyNewSubName, "-", "_")
        MyNewSubName = Replace(MyNewSubName, ".", "_")
        MyNewSubName = Replace(MyNewSubName, "\", "")
        MyNewSubName = Replace(MyNewSubName, "/", "")
        MyNewSubName = Replace(MyNewSubName, ":", "")
        MyNewSubName = Replace(MyNewSubName, "*", "")
        MyNewSubName = Replace(MyNewSubName, "?", "")
        MyNewSubName = Replace(MyNewSubName, """", "")
        MyNewSubName = Replace(MyNewSubName, "<", "")
        MyNewSubName = Replace(MyNewSubName, ">", "")
        MyNewSubName = Replace(MyNewSubName, "|", "")
        MyNewSubName = Replace(MyNewSubName, "+", "")
        MyNewSubName = Replace(MyNewSubName, "$", "")
        MyNewSubName = Replace(MyNewSubName, "÷", "")
        MyNewSubName = Replace(MyNewSubName, "&", "_")
        MyNewSubName = Replace(MyNewSubName, "%", "_")
        MyNewSubName = Replace(MyNewSubName, ";", "_")

        GetValidName = MyNewSubName
    End Function

    ''' <summary>
    ''' MyMdxs entries 0, 1 and 2 feed the high, middle and low panels in that order. MySuffix is
    ''' appended to the item name, and MyMeasure, when given, adds its rounded bounds to the panel
    ''' names.
    ''' </summary>
    Friend Sub CreateExceptionDashboard(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor, ByRef MyMdxs As GarroTix.Strings.StringCollection, Optional ByVal MySuffix As String = "", Optional ByVal MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing)
        ' A null or empty list ends the method before the direction dialog appears.
        If MyMdxs Is Nothing Then Exit Sub
        If MyMdxs.Count <= 0 Then Exit Sub

        Dim MyDirectionDialog As New GarroTix.CubePlayer.Viewer.DialogDocumentDirection
        Dim MyDirectionOK As Boolean = False
        Dim MyDirection As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDocumentDirection = QueryDocumentDirection.Horizontal

        ' The dialog is disposed as soon as its result is read; cancelling it ends the method
        ' without building anything.
        MyDirectionDialog.ShowDialog()
        If MyDirectionDialog.DialogOk Then
            MyDirectionOK = True
            MyDirection = MyDirectionDialog.Direction
        End If
        MyDirectionDialog.Close()
        MyDirectionDialog.Dispose()
        MyDirectionDialog = Nothing
        If MyDirectionOK = False Then Exit Sub

        Dim MyPath As String = ""
        Dim MyName As String = "DBex"
        Dim NewPanel1, NewPanel2, NewPanel3 As QueryDashBoardPanel
        Dim NewDashBoard As QueryDashBoard = Nothing
        Dim NewGroup As QueryDashBoardGroup
        Dim MyMessage As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing

        MyName = MyItem.ItemName
        MyName = MyName & MySuffix
        ' The file name is derived from the item name plus suffix inside the dashboard repository
        ' folder.
        MyPath = HelperClass.GetFileName(RepositoryDashBoardDirectory, MyName, ".dashboard-cfg", 100000)
        ' The chosen direction is swapped before it is stored: Vertical from the dialog becomes
        ' Horizontal on the dashboard and vice versa, while any other value is kept.
        Select Case MyDirection
            Case QueryDocumentDirection.Vertical
                MyDirection = QueryDocumentDirection.Horizontal
            Case QueryDocumentDirection.Horizontal
                MyDirection = QueryDocumentDirection.Vertical

        End Select
        ' The dashboard is tied to the form's solution client, which later holds it in
        ' TempQueryDashBoards.
        NewDashBoard = New QueryDashBoard(Me.SolutionClient)
        NewDashBoard.Direction = MyDirection
        NewDashBoard.ItemName = MyName
        NewDashBoard.ItemFile = MyPath
        NewDashBoard.ItemLocation = RepositoryDashBoardDirectory


        ' Everything goes into a single group, although the later loop still walks every group.
        NewGroup = New QueryDashBoardGroup(NewDashBoard)
        NewGroup.ItemName = "Group 1"
        NewDashBoard.QueryDashBoardGroups.Add(NewGroup)

        ' Creates one panel per MDX, up to three; a list of five still yields three panels, and
        ' the last two statements are never used.
        For I As Integer = 0 To MyMdxs.Count - 1
            Select Case I
                Case 0
                    NewPanel1 = New QueryDashBoardPanel(NewGroup)
                    NewPanel1.ItemName = My.Resources.CubePlayerLocalization.Z00056_EX_HIGH
                    NewGroup.QueryDashBoardPanels.Add(NewPanel1)
                Case 1
                    NewPanel2 = New QueryDashBoardPanel(NewGroup)
                    NewPanel2.ItemName = My.Resources.CubePlayerLocalization.Z00056_EX_MIDDLE
                    NewGroup.QueryDashBoardPanels.Add(NewPanel2)
                Case 2
                    NewPanel3 = New QueryDashBoardPanel(NewGroup)
                    NewPanel3.ItemName = My.Resources.CubePlayerLocalization.Z00056_EX_LOW
                    NewGroup.QueryDashBoardPanels.Add(NewPanel3)
            End Select
        Next

        Try
            ' The XML node is built before pasting. An invalid document leaves through Exit Sub
            ' inside the Try, so the dashboard is neither registered nor shown and no message
            ' appears.
            NewDashBoard.CreateXMLNode()
            If NewDashBoard.IsValidDocument = False Then Exit Sub
            Dim MyCollection As New ArrayList
            Dim MyCount As Integer = 0
            ' NewGroup and NewPanel1 are reused as loop variables here, and MyCount pairs the n-th
            ' panel with the n-th MDX.
            For Each NewGroup In NewDashBoard.QueryDashBoardGroups
                If NewGroup.QueryDashBoardPanels Is Nothing = False Then
                    If NewGroup.QueryDashBoardPanels.Count > 0 Then
                        For Each NewPanel1 In NewGroup.QueryDashBoardPanels
                            If MyCount <= MyMdxs.Count - 1 Then
                                If MyMdxs.Item(MyCount) Is Nothing = False Then
                                    If MyMdxs.Item(MyCount) <> "" Then
                                        NewPanel1.Paste(MyItem, MyMdxs.Item(MyCount), False)
                                        Select Case MyCount
                                            Case 0
                                                If MyMeasure Is Nothing = False Then
                                                    ' With a measure, names carry bounds rounded by
                                                    ' CInt, which rounds half to even. A maximum of
                                                    ' 1234.5 gives "_1234"; for the middle panel, a
                                                    ' minimum of -50.4 and maximum of 200.6 give
                                                    ' "_-50_201", which GetValidName turns into
                                                    ' "__50_201". A bound too large for Integer throws,
                                                    ' and the outer Catch reports it.
                                                    NewDashBoard.RenameQueryDocumentPanel(NewPanel1, Me.GetValidName(My.Resources.CubePlayerLocalization.Z00056_EX_HIGH & "_" & CInt(MyMeasure.MaximumValue).ToString), MyMessage, False)
                                                Else
                                                    ' Without a measure, the plain localized label is
                                                    ' applied without passing through GetValidName.
                                                    NewDashBoard.RenameQueryDocumentPanel(NewPanel1, My.Resources.CubePlayerLocalization.Z00056_EX_HIGH, MyMessage, False)
                                                End If
                                            Case 1
                                                If MyMeasure Is Nothing = False Then
                                                    NewDashBoard.RenameQueryDocumentPanel(NewPanel1, Me.GetValidName(My.Resources.CubePlayerLocalization.Z00056_EX_MIDDLE & "_" & CInt(MyMeasure.MinimumValue).ToString & "_" & CInt(MyMeasure.MaximumValue).ToString), MyMessage, False)
                                                Else
                                                    NewDashBoard.RenameQueryDocumentPanel(NewPanel1, My.Resources.CubePlayerLocalization.Z00056_EX_MIDDLE, MyMessage, False)
                                                End If
                                            Case 2
                                                If MyMeasure Is Nothing = False Then
                                                    NewDashBoard.RenameQueryDocumentPanel(NewPanel1, Me.GetValidName(My.Resources.CubePlayerLocalization.Z00056_EX_LOW & "_" & CInt(MyMeasure.MinimumValue).ToString), MyMessage, False)
                                                Else
                                                    NewDashBoard.RenameQueryDocumentPanel(NewPanel1, My.Resources.CubePlayerLocalization.Z00056_EX_LOW, MyMessage, False)
                                                End If
                                        End Select
                                    Else
                                        ' Panels whose MDX is an empty string are collected here
                                        ' and unregistered only after the walk over the group's
                                        ' panels has finished.
                                        MyCollection.Add(NewPanel1)
                                    End If
                                End If
                            End If
                            ' MyCount advances for every panel, pasted or not, so it stays aligned
                            ' with panel position.
                            MyCount += 1
                        Next
                        If MyCollection.Count > 0 Then
                            For Each MyObject As Object In MyCollection
                                ' This is an exact type check, so an instance of a derived panel
                                ' type would be skipped.
                                If MyObject.GetType() Is GetType(QueryDashBoardPanel) Then
                                    NewPanel1 = DirectCast(MyObject, QueryDashBoardPanel)
                                    Try
                                        MyMessage = Nothing
                                        ' Each removal starts with a cleared message. A failure
                                        ' while unregistering is swallowed, so the remaining
                                        ' panels and the registration still go ahead.
                                        NewGroup.UnRegisterQueryLayoutPanel(NewPanel1, MyMessage, True)
                                    Catch ex As Exception

                                    End Try

                                End If
                            Next
                        End If
                    End If

                End If
            Next
            ' The dashboard is marked temporary and added to the solution's temporary list before
            ' the workspace explorer shows it.
            NewDashBoard.Type = DashBoardType.Temporary
            NewDashBoard.FriendlyName = MyName
            Me.SolutionClient.TempQueryDashBoards.Add(NewDashBoard)

            Me.DCWorkspaceExplorer.DashBoardGeneratorControl.AddQueryDashBoard(NewDashBoard, True)
        Catch ex As Exception
            ' Any exception in the build shows its text in a box titled with the dashboard name,
            ' and no step after the failing one runs.
            System.Windows.Forms.MessageBox.Show(Me, ex.Message, MyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

        End Try

    End Sub
End Class
End Namespace
