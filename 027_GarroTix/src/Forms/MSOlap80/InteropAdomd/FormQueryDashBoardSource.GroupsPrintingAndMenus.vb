' Builds and removes the dashboard's panel groups, prints them, and handles the per-panel copy,
' grid and graph menu commands. Each group is a SmartPanelViewer held in
' MainPanelGroup.SmartPanelGroups and tagged with its QueryDashBoardGroup. Each SmartPanel in a
' viewer hosts a CubePlayerDashboardDataSource as its first control. The removal, printing and
' renaming methods all walk this viewer, panel and first-control structure and skip panels that
' hold no such source. The grid and graph menu handlers rewrite the panel type stored on the
' current panel's QueryDashBoardPanel, and the print methods read that stored type to choose
' between grid and chart.
#Region " Imports "

Imports GarroTix.Utility
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Orion.Core.ImportExport
Imports GarroTix.Orion.Windows.Forms

Imports System.Windows.Forms

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports C1.C1Preview
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid

Imports GarroTixAdomdConstants
Imports GarroTix.Controls.ControlBase.Common
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.MiniGraph
Imports GarroTix.Forms.ControlBase.Common
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

#End Region

Namespace Forms.MSOlap80.InteropAdomd

    Partial Public Class FormQueryDashBoardSource
        Inherits FormQueryMultiResultsSource


#Region " Form DashBoard only Members "



#End Region


#Region " Group 1 "

        ''' <summary>
        ''' Creates one viewer for the given group, registers it with MainPanelGroup and fills it
        ''' through AddPanels. A group with a null or empty panel list adds nothing, so no empty
        ''' viewer ever appears.
        ''' </summary>
        Public Overridable Sub AddQueryLayoutGroup1(ByRef MyQueryDocumentGroup As QueryDashBoardGroup)

            Const FUNCTION_NAME As String = "AddQueryLayoutGroup1"

            Dim MySmartPanelViewer As SmartPanelViewer

            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MyQueryDocumentGroup Is Nothing Then Exit Sub

            If MyQueryDocumentGroup.QueryDashBoardPanels Is Nothing Then Exit Sub
            If MyQueryDocumentGroup.QueryDashBoardPanels.Count <= 0 Then Exit Sub

            Try

                ' Repaints and pumps pending messages so the form is current before the new viewer
                ' is built.
                Refresh()
                System.Windows.Forms.Application.DoEvents()

                MySmartPanelViewer = New SmartPanelViewer
                MySmartPanelViewer.Name = MyQueryDocumentGroup.ItemName
                MySmartPanelViewer.SplitterBackColor = MainPanelGroup.SplitterBackColor

                ' The orientation comes from the whole dashboard, not from the group, so every
                ' group follows the same direction. Any other value leaves the viewer's default
                ' direction in place.
                Select Case mvarQueryDashBoard.Direction

                    Case QueryDocumentDirection.Horizontal
                        MySmartPanelViewer.PanelDirection = SmartPanelViewer.PanelDirectionEnum.Horizontal

                    Case QueryDocumentDirection.Vertical
                        MySmartPanelViewer.PanelDirection = SmartPanelViewer.PanelDirectionEnum.Vertical

                End Select

                ' The viewer is added to the collection before AddPanels runs. The Tag is the link
                ' that RemoveQueryLayoutGroup1 later uses to find this viewer by the group's
                ' ObjectID.
                MainPanelGroup.SmartPanelGroups.Add(MySmartPanelViewer)
                MySmartPanelViewer.Tag = MyQueryDocumentGroup

                AddPanels(MySmartPanelViewer)

                MessageBox.Show("Group Added successfully", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch objException As ApplicationException

                Refresh()
                System.Windows.Forms.Application.DoEvents()

            Catch objException As ArgumentNullException

                Refresh()
                System.Windows.Forms.Application.DoEvents()

            Catch objException As Exception

                Refresh()
                System.Windows.Forms.Application.DoEvents()

            End Try

        End Sub


        ''' <summary>
        ''' Finds the viewer whose tagged group has the same ObjectID as the given group. It
        ''' detaches and disposes every dashboard source in that viewer, then removes and disposes
        ''' the viewer itself. If no viewer matches, nothing changes.
        ''' </summary>
        Public Overridable Sub RemoveQueryLayoutGroup1(ByRef MyQueryDocumentGroup As QueryDashBoardGroup)

            Const FUNCTION_NAME As String = "RemoveQueryLayoutGroup1"

            Dim MyQueryDashBoardGroup As QueryDashBoardGroup
            Dim MySource As CubePlayerDashboardDataSource
            Dim MySmartPanelViewer As SmartPanelViewer
            Dim MySmartPanel As SmartPanel

            Try

                System.Windows.Forms.Application.DoEvents()
                Refresh()

                If MyQueryDocumentGroup Is Nothing Then Exit Sub
                If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

                Dim bIsExists As Boolean = False
                MySmartPanelViewer = Nothing

                For Each MySmartPanelViewer In MainPanelGroup.SmartPanelGroups

                    If MySmartPanelViewer.Tag Is Nothing Then Continue For

                    ' The comparison is on the exact full type name, so a tag of a subclass of
                    ' QueryDashBoardGroup is not matched.
                    If MySmartPanelViewer.Tag.GetType().FullName = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup" Then

                        MyQueryDashBoardGroup = CType(MySmartPanelViewer.Tag, QueryDashBoardGroup)
                        If MyQueryDashBoardGroup.ObjectID.Equals(MyQueryDocumentGroup.ObjectID) Then

                            bIsExists = True
                            Exit For

                        End If

                    End If

                Next

                ' This flag is required because a For Each that runs to its end without Exit For
                ' leaves the loop variable on the last viewer, which must not be removed.
                If bIsExists = False Then Exit Sub

                If MySmartPanelViewer Is Nothing Then Exit Sub

                For Each MySmartPanel In MySmartPanelViewer.SmartPanels

                    ' Only the first control of a panel is treated as its source; any other panel
                    ' is merely unhooked from drag and drop below.
                    If MySmartPanel.Controls.Count > 0 AndAlso Not MySmartPanel.Controls(0) Is Nothing Then

                        If TypeOf MySmartPanel.Controls(0) Is CubePlayerDashboardDataSource Then

                            MySource = CType(MySmartPanel.Controls(0), CubePlayerDashboardDataSource)

                            ' The handler is removed and the title menu items are cleared before
                            ' disposal, so the disposed source no longer raises PropertyChanged
                            ' into this form.
                            RemoveHandler MySource.PropertyChanged, AddressOf OnQueryDocumentDataSource
                            If Not MySource.SHTitle Is Nothing Then
                                If Not MySource.SHTitle.PopupMenu Is Nothing Then
                                    If Not MySource.SHTitle.PopupMenu.Items Is Nothing Then
                                        If Not MySource.SHTitle.PopupMenu.Items.Count <= 0 Then
                                            MySource.SHTitle.PopupMenu.Items.Clear()
                                        End If
                                    End If
                                End If
                            End If

                            If Not MySmartPanel.Controls(0) Is Nothing Then
                                MySmartPanel.Controls.Clear()
                            End If
                            MySource.Dispose()

                        End If
                    End If

                    ' Drag handlers are removed from every panel in the group, whether or not it
                    ' held a source.
                    RemoveHandler MySmartPanel.DragDrop, AddressOf OnSmartDragDrop
                    RemoveHandler MySmartPanel.DragOver, AddressOf OnSmartDragOver

                Next

                MainPanelGroup.SmartPanelGroups.Remove(MySmartPanelViewer)
                MySmartPanelViewer.Dispose()

                MessageBox.Show("Group deleted successfully", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' After removal, a ListPropertyChanged notification is raised through
                ' OnQueryDocumentDataSource for the source in FirstSmartPanel. This runs only when
                ' that panel exists and its first control is a dashboard source.
                If FirstSmartPanel Is Nothing Then Exit Sub
                If FirstSmartPanel.Controls.Count > 0 AndAlso TypeOf FirstSmartPanel.Controls(0) Is CubePlayerDashboardDataSource Then

                    MySource = CType(FirstSmartPanel.Controls(0), CubePlayerDashboardDataSource)
                    OnQueryDocumentDataSource(MySource, CubePlayerMultiResultsDataSource.PropertyEnum.ListPropertyChanged, -1, Nothing)

                End If

            Catch objException As ApplicationException

                ' Any failure is swallowed here and only triggers a repaint, so a failure after
                ' the viewer was removed leaves it removed.
                System.Windows.Forms.Application.DoEvents()
                Refresh()


            Catch objException As ArgumentNullException

                System.Windows.Forms.Application.DoEvents()
                Refresh()

            Catch objException As Exception

                System.Windows.Forms.Application.DoEvents()
                Refresh()

            End Try

        End Sub


#End Region


#Region " Working with Print Document Extensions "


        ''' <summary>
        ''' Fills the print metadata. Title, author and creator are set only when a dashboard is
        ''' loaded; otherwise they keep whatever values the DocumentInfo already had.
        ''' </summary>
        Protected Overrides Sub SetDocumentInfo(ByVal MyDocInfo As DocumentInfo)

            With MyDocInfo

                If Not QueryDashBoard Is Nothing Then
                    .Title = QueryDashBoard.ItemName
                    .Author = QueryDashBoard.Client.UserName
                    .Creator = QueryDashBoard.Client.UserName
                End If

                .Comment = ""
                .Company = GetBaseForm().CompanyName
                ' The creation time is the local time at the moment of printing.
                .CreationTime = Now

            End With

        End Sub


        ''' <summary>
        ''' Renders the whole dashboard into the print document. It produces a title page, optional
        ''' dashboard properties, then one section per dashboard source, walked group by group.
        ''' </summary>
        Protected Overrides Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As QueryContextPrintDocument)

            Const FUNCTION_NAME As String = "GeneratePrintDocumentContents"

            Dim nPanelCounter As Integer
            Dim mySmartPanel As SmartPanel
            Dim nSourceCounter As Integer
            Dim mySmartPanelViewer As SmartPanelViewer

            Dim mySource As CubePlayerDashboardDataSource
            Dim strCustomerID As String = ""

            Dim objPrintDocumentLineStyle As C1.C1Preview.Style = MyPrintDocument.Style.Children.Add()

            ' This flag is True once a source has been rendered, so every source after the first
            ' starts on a new page.
            Dim blnHasEffected As Boolean
            Dim MyList As New Microsoft.VisualBasic.Collection

            Dim intReportsCounter As Integer
            Dim dockCache As DockStyle

            ' With no groups the document is never started, so the caller receives it untouched.
            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            ' The heading style, a child of the document style, is set to 16 pt bold.
            objPrintDocumentLineStyle.Font = New Font(objPrintDocumentLineStyle.Font.FontFamily, 16.0, FontStyle.Bold)

            Try

                With MyPrintDocument

                    ' ---- Backup Main Layout handle to restore later . 
                    dockCache = MainPanelGroup.Dock

                    ' ---- SetDocumentInfo . 
                    SetDocumentInfo(.DocumentInfo)

                    ' Docking is switched off so the explicit size below takes effect. The saved
                    ' dock style is put back in the Finally block, even on failure.
                    MainPanelGroup.Dock = DockStyle.None

                    ' ---- Set the Main Container Layout Size . 
                    If Not PanelPane Is Nothing Then

                        ' The layout is sized to the pane minus five pixels on each axis. Without
                        ' a pane it falls back to the page dimensions.
                        MainPanelGroup.Left = PanelPane.Left
                        MainPanelGroup.Top = PanelPane.Top
                        MainPanelGroup.Width = PanelPane.Width - 5
                        MainPanelGroup.Height = PanelPane.Height - 5

                    Else

                        MainPanelGroup.Width = .PageLayout.PageSettings.Width.Value
                        MainPanelGroup.Height = .PageLayout.PageSettings.Height.Value

                    End If

                    ' ---- create ReportName, Filters. 
                    .ReportName = CType(Me.Tag, BaseObject).ItemName
                    Dim Filters As String = ""

                    ' ---- initialize ReportName, Filters into Documnet title
                    .Filters = Filters

                    ' StartDoc must come before any rendering call. EndDoc at the end of the With
                    ' block closes it on success.
                    .StartDoc()

                    ' ---- the document title . 
                    .DocumentInfo.Title = CType(Tag, BaseObject).ItemName

                    ' ---- Generate a Tiltle page . 
                    .GenerateTitlePage(.DocumentInfo.Title)

                    ' When object properties are included, the dashboard info fills the title page
                    ' and content starts on the next page.
                    If .PageSettingsExtended.IncludeObjectProperties = True Then

                        ' ---- insert the Query Dashboard info into title page . 
                        .InsertQueryDashBoardInfo(CType(Tag, QueryDashBoard), True, GetComments())
                        .NewPage()

                    End If

                    blnHasEffected = False

                    ' Group numbers start at 1 and advance only for groups that have panels. The
                    ' source number restarts at 1 in each group. For example, the third source in
                    ' the second non-empty group gets the heading "2.3. " followed by its title
                    ' text.
                    nPanelCounter = 1

                    For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups

                        ' This counter advances for every group, including empty ones.
                        intReportsCounter += 1

                        If mySmartPanelViewer.SmartPanels.Count <= 0 Then
                            Continue For
                        End If

                        nSourceCounter = 1

                        For Each mySmartPanel In mySmartPanelViewer.SmartPanels

                            If mySmartPanel.Controls.Count <= 0 Then
                                Continue For
                            End If

                            mySource = Nothing

                            ' This is an exact type test, unlike the TypeOf test used in removal,
                            ' so a subclass of the source type is not printed.
                            If mySmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then

                                mySource = CType(mySmartPanel.Controls(0), CubePlayerDashboardDataSource)

                            End If

                            ' Panels without a source consume no source number and add no page
                            ' break.
                            If mySource Is Nothing Then Continue For

                            If blnHasEffected Then
                                .NewPage()
                            End If

                            If .PageSettingsExtended.IncludeObjectProperties = True Then

                                ' Each source gets a numbered heading in the 16 pt style. If it
                                ' has results, their info follows and a page break comes after it.
                                .RenderBlockText(nPanelCounter.ToString & "." & nSourceCounter.ToString & ". " & mySource.SHTitle.Text, objPrintDocumentLineStyle)
                                .RenderBlockText(" ")

                                If Not mySource.QueryTableResult Is Nothing Then

                                    .InsertQueryTableResultInfo(mySource.QueryTableResult, "")
                                    .NewPage()

                                End If

                            End If

                            ' A source without a QueryTableResult still counts as rendered, so it
                            ' still takes a number and forces the next page break, but it prints
                            ' no grid or chart.
                            If Not mySource.QueryTableResult Is Nothing Then

                                If Not CubePlayerResultsTableSource Is Nothing Then
                                    .QueryTableResult = CubePlayerResultsTableSource.QueryTableResult
                                End If


                                ' The stored panel type decides whether the grid or the chart is
                                ' printed; a panel of no chosen type shows, and prints, its grid.
                                Select Case mySource.QueryDashBoardPanel.QueryDashBoardPanelType

                                    Case QueryPanelTypeEnum.Grid, QueryPanelTypeEnum.Unknown
                                        .InsertC1FlexGrid(mySource.CubePlayerResultsTableSource.GridQueryControl)

                                    Case QueryPanelTypeEnum.Graph2D
                                        .InsertC1Chart2D(mySource.CubePlayerResultsGraph2DSource.Chart2DControl)

                                End Select

                            End If

                            blnHasEffected = True

                            nSourceCounter = nSourceCounter + 1

                        Next

                        ' A group whose panels hold no sources still uses up a group number.
                        nPanelCounter = nPanelCounter + 1

                    Next

                    .EndDoc()

                End With

            Catch objException As Exception

                ' Errors are shown to the user and not rethrown. The inner exception's message is
                ' appended when one exists.
                If Not objException.InnerException Is Nothing Then

                    MessageBox.Show(objException.Message & "--" & objException.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Else

                    MessageBox.Show(objException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If

            Finally

                MainPanelGroup.Dock = dockCache

                ' If an exception escaped between StartDoc and EndDoc, the document is still open
                ' in start/end mode. It is closed here so it is not left generating.
                If MyPrintDocument.IsGenerating = True And MyPrintDocument.IsStartEndDocMode = True Then
                    MyPrintDocument.EndDoc()
                End If

            End Try

        End Sub


#End Region


        ''' <summary>
        ''' A shorter print pass over the same structure. It has no title page, headings, properties
        ''' or error handling, so exceptions reach the caller. A panel of Unknown type prints
        ''' nothing here but still triggers a page break before the next source.
        ''' </summary>
        Public Overridable Sub PrintSetup(ByRef MyPrintDocument As QueryContextPrintDocument)

            Const FUNCTION_NAME As String = "PrintSetup"

            Dim mySmartPanel As SmartPanel
            Dim mySmartPanelViewer As SmartPanelViewer
            Dim mySource As CubePlayerDashboardDataSource


            Dim MyPD As QueryContextPrintDocument
            Dim blnHasEffected As Boolean

            Dim PrinDocumentLineStyle As C1.C1Preview.Style

            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            ' The document is started and ended inside this method. The local reference is cleared
            ' afterwards, while the caller keeps its own reference.
            MyPD = MyPrintDocument

            MyPD.StartDoc()

            ' ----  The document Title . 
            MyPD.DocumentInfo.Title = QueryDashBoard.ItemName

            For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups

                If mySmartPanelViewer.SmartPanels.Count <= 0 Then
                    Continue For
                End If

                For Each mySmartPanel In mySmartPanelViewer.SmartPanels

                    If mySmartPanel.Controls.Count <= 0 Then
                        Continue For
                    End If

                    mySource = Nothing

                    If mySmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then

                        mySource = CType(mySmartPanel.Controls(0), CubePlayerDashboardDataSource)

                    End If

                    If mySource Is Nothing Then Continue For

                    ' Every rendered source after the first begins on a new page.
                    If blnHasEffected Then
                        MyPD.NewPage()
                    End If

                    Select Case mySource.QueryDashBoardPanel.QueryDashBoardPanelType

                        Case QueryPanelTypeEnum.Grid
                            MyPD.InsertC1FlexGrid(mySource.CubePlayerResultsTableSource.GridQueryControl)

                        Case QueryPanelTypeEnum.Graph2D
                            MyPD.InsertC1Chart2D(mySource.CubePlayerResultsGraph2DSource.Chart2DControl)

                    End Select

                    blnHasEffected = True

                Next

            Next

            MyPD.EndDoc()
            MyPD = Nothing

        End Sub


        ''' <summary>
        ''' Locates the source whose panel has the same name and the same group name as the given
        ''' panel, then asks it to refresh its displayed name. Both names are compared
        ''' case-insensitively through ToUpper, and the first match wins.
        ''' </summary>
        Public Overridable Sub OnQueryPanelNamedChanged(ByRef MyQDBPanel As QueryDashBoardPanel)

            Const FUNCTION_NAME As String = "OnQueryPanelNamedChanged"

            Dim bFound As Boolean

            Dim mySource As CubePlayerDashboardDataSource
            Dim mySmartPanel As SmartPanel
            Dim mySmartPanelViewer As SmartPanelViewer

            If MainPanelGroup Is Nothing Then Exit Sub

            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            bFound = False
            mySource = Nothing

            For Each mySmartPanelViewer In MainPanelGroup.SmartPanelGroups

                If mySmartPanelViewer.SmartPanels.Count > 0 Then

                    For Each mySmartPanel In mySmartPanelViewer.SmartPanels

                        If mySmartPanel.Controls.Count > 0 Then

                            If mySmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then

                                mySource = CType(mySmartPanel.Controls(0), CubePlayerDashboardDataSource)

                                If Not mySource Is Nothing Then

                                    If Not mySource.QueryDashBoardPanel Is Nothing Then

                                        ' Two panels named "Sales" and "SALES" in groups "East"
                                        ' and "east" are treated as the same panel.
                                        If (mySource.QueryDashBoardPanel.ItemName.ToUpper.Equals(MyQDBPanel.ItemName.ToUpper)) AndAlso _
                                            (mySource.QueryDashBoardPanel.QueryDashBoardGroup.ItemName.ToUpper.Equals( _
                                                MyQDBPanel.QueryDashBoardGroup.ItemName.ToUpper)) Then

                                            ' ---- Matching panel found . 
                                            bFound = True
                                            ' Exit For leaves only the inner panel loop; bFound is
                                            ' checked below to break out of the group loop.
                                            Exit For

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    Next

                    ' ----If Found exit for .
                    If bFound = True Then Exit For

                End If

            Next

            ' ---- If Not found Exit Sub . 
            If bFound = False Then Exit Sub

            ' The bFound check above matters because mySource can still hold the last source
            ' examined when no match was found.
            If mySource Is Nothing Then Exit Sub

            ' ---- Update PanelName in Chart Title . 
            mySource.OnPanelNameChanged()

        End Sub


#Region " Working with Menu Handler "


        ''' <summary>
        ''' Records the current panel and its source MDX in form fields (mvarMenuCopy.Tag and
        ''' mvarCopyMdx). The method returns early, leaving them unchanged, when there is no current
        ''' source, no result or no cell set.
        ''' </summary>
        Public Overrides Sub OnMenuCopy(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim myQueryDashboardPanel As QueryDashBoardPanel

            If mvarCurrentPanelSource Is Nothing Then Exit Sub

            ' The exception flag is read from the form's own results table source, not from the
            ' current panel source, both before and after the copy fields are set.
            mvarIsExceptionDefined = CubePlayerResultsTableSource.QueryTableResult.IsExceptionDefined()

            If mvarCurrentPanelSource.QueryTableResult Is Nothing Then Exit Sub
            If mvarCurrentPanelSource.QueryTableResult.CellSet Is Nothing Then Exit Sub

            If mvarCurrentPanelSource.QueryDashBoardPanel.IsExceptionDefined Then
                If (mvarCurrentPanelSource.QueryDashBoardPanel.QueryExceptions.Count > 0) Then
                    Dim IsExerptionDefined = 0
                End If
            End If

            myQueryDashboardPanel = mvarCurrentPanelSource.QueryDashBoardPanel
            mvarCopyMdx = mvarCurrentPanelSource.QueryTableResult.SourceMdx


            ' The menu item's Tag carries the panel, so code reading the copy menu later can reach
            ' it without the current-source field.
            mvarMenuCopy.Tag = myQueryDashboardPanel
            mvarIsExceptionDefined = CubePlayerResultsTableSource.QueryTableResult.IsExceptionDefined()


        End Sub


        ''' <summary>
        ''' Switches the current panel to a 2D chart. The type is stored on the panel first, so
        ''' later printing follows the displayed view. The method does nothing when the panel
        ''' already shows a chart.
        ''' </summary>
        Public Overrides Sub OnMenuGraph(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If mvarCurrentPanelSource Is Nothing Then Exit Sub

            If mvarCurrentPanelSource.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D Then Exit Sub

            mvarCurrentPanelSource.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D

            mvarCurrentPanelSource.ShowGraph2D()


        End Sub


        ''' <summary>
        ''' Switches the current panel to its grid, mirroring OnMenuGraph. An Unknown panel type is
        ''' also changed to Grid here, because only Grid triggers the early exit.
        ''' </summary>
        Public Overrides Sub OnMenuGrid(ByVal sender As System.Object, ByVal e As System.EventArgs)

            If mvarCurrentPanelSource Is Nothing Then Exit Sub

            If mvarCurrentPanelSource.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Grid Then Exit Sub

            mvarCurrentPanelSource.QueryDashBoardPanel.QueryDashBoardPanelType = QueryPanelTypeEnum.Grid

            mvarCurrentPanelSource.ShowGrid()

        End Sub


#End Region


    End Class

End Namespace
