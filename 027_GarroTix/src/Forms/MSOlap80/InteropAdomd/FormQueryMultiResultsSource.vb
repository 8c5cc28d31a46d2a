' Provides the shared base behaviour for a docked form that hosts groups of smart panels showing
' multidimensional query results as tables and 2D charts. The table menu commands pass the call on
' to the results table source, but only after checking that a result with a cell set and axes
' exists. The Is...Enabled properties repeat the same checks, so a menu can turn each command on
' or off to match. Printing either walks every group and panel in MainPanelGroup to build a print
' document or takes one picture of the whole panel group, and the output is shown in a new docked
' print tab. A language change is mapped to a culture, applied to the localization resources and
' passed down to each hosted results source, while most other hooks are empty overridable members.
Imports GarroTix.Forms.MSOlap80.AdomdControlBase

Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.DockingManager

Imports GarroTix.Connectors.MSOlap80.Constants

Namespace Forms.MSOlap80.InteropAdomd
    Partial Public Class FormQueryMultiResultsSource
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization

#Region " - Variables Declarations "

        ''' <summary>
        ''' Menu items are declared WithEvents so that the Handles clauses on the OnMenu... handlers
        ''' near the end of the class can wire their Click events. Those handlers are empty in this
        ''' class, so a click does nothing until a handler is overridden.
        ''' </summary>
        Protected WithEvents mvarMenuCopy As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuPaste As System.Windows.Forms.ToolStripMenuItem

        Protected WithEvents mvarMenuGrid As System.Windows.Forms.ToolStripMenuItem

        Protected WithEvents mvarMenuGraph As System.Windows.Forms.ToolStripMenuItem

        Protected WithEvents mvarMenuRefresh As System.Windows.Forms.ToolStripMenuItem

        Protected WithEvents mvarMenuProperties As System.Windows.Forms.ToolStripMenuItem

        Protected WithEvents mvarMenuNewWindow As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuAddToDocument As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuAddToStaticReport As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuExportToExcel As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuExportToPDF As System.Windows.Forms.ToolStripMenuItem

        Protected WithEvents mvarMenuPasteMember As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuPasteSpecialComplete As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuPasteSpecialColumn As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuPasteSpecialRow As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuPasteSpecialFilter As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuPasteSpecial As System.Windows.Forms.ToolStripMenuItem

        Protected WithEvents mvarMenuUnion As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuIntersect As System.Windows.Forms.ToolStripMenuItem
        Protected WithEvents mvarMenuDifference As System.Windows.Forms.ToolStripMenuItem

        ' What a form fills into the paste special, union, intersect and difference menus above.
        Protected Overridable Sub PrepareSpecialMenus()
        End Sub
        Protected Overridable Sub PrepareUnionMenus()
        End Sub
        Protected Overridable Sub PrepareIntersectMenus()
        End Sub
        Protected Overridable Sub PrepareDifferenceMenus()
        End Sub
        Protected Overridable Sub SetPasteSpecialName()
        End Sub



        Protected mvarFormatString As String

        ''' <summary>
        ''' Title bar colours for the inactive state. The constructor gives them default values and
        ''' the TitleStartColor1, TitleStartColor2 and TitleForeColor properties expose them.
        ''' </summary>
        Protected mvarTitleStartColor1 As System.Drawing.Color
        Protected mvarTitleStartColor2 As System.Drawing.Color
        Protected mvarTitleForeColor As System.Drawing.Color

        ''' <summary>
        ''' The same three colours for the active state. The constructor sets the text colour to
        ''' white by default.
        ''' </summary>
        Protected mvarActiveTitleStartColor1 As Drawing.Color
        Protected mvarActiveTitleStartColor2 As Drawing.Color
        Protected mvarActiveTitleForeColor As Drawing.Color

        ''' <summary>
        ''' The constructor starts this at the simple header style.
        ''' </summary>
        Protected mvarSuperHeaderType As SuperHeaderTypeEnum


        Protected mvarIsPanelNameChanged As Boolean

        Protected mvarQueryClipBoardMember As QueryClipBoardMember

        ''' <summary>
        ''' Starts at English, so the SelectedLanguage setter ignores a first assignment of English
        ''' and leaves the constructor's culture in place.
        ''' </summary>
        Protected mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
        ''' <summary>
        ''' This culture is written into My.Resources.CubePlayerLocalization.Culture by the
        ''' constructor and by ResetLocalization, so it decides which language the localized
        ''' resource strings come from.
        ''' </summary>
        Protected mvarCulture As System.Globalization.CultureInfo

#End Region

#Region " Constructors "

        ''' <summary>
        ''' InitializeComponent runs first so that the designer-created controls exist before
        ''' anything else happens. The colour and header defaults follow, and last of all the
        ''' culture is applied to the localization resources.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            InitializeComponent()


            '''''' Initialize Colors

            mvarTitleStartColor1 = Color.FromArgb(122, 150, 223)
            mvarTitleStartColor2 = Color.FromArgb(216, 228, 248)
            mvarTitleForeColor = Color.Black

            mvarActiveTitleStartColor1 = Color.FromArgb(59, 128, 237)
            mvarActiveTitleStartColor2 = Color.FromArgb(49, 106, 197)
            mvarActiveTitleForeColor = Color.White

            '''''' Initialize Colors

            mvarSuperHeaderType = SuperHeaderTypeEnum.SuperHeaderSimple


            ' Initialize the current UI Culture
            If mvarCulture Is Nothing Then
                mvarCulture = Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                ' The generated resource class exposes Culture as a shared property, so this
                ' assignment affects every lookup through it, not only the lookups made by this
                ' form.
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If

        End Sub

#End Region

#Region " Protected Functions and Subs "

        ''' <summary>
        ''' Returns True only when the trimmed name contains none of the nine characters listed
        ''' below; in any other case the function result keeps its default of False. Example: "Sales
        ''' East" passes, while "East/West" fails on the slash. Leading and trailing spaces are
        ''' removed before the test, so they never cause a failure.
        ''' </summary>
        Protected Overridable Function CheckItemName(ByVal MyName As String) As Boolean

            'When setting the name, you can use any character expect forowing characters:
            '< > : " / \ | * ?

            Dim MyLocalName As String = MyName.Trim()
            ' In VB the 8 is the upper bound, not the length, so the array has nine slots, indexes
            ' 0 to 8, and each one is filled below.
            Dim InvalidCharacters As Char() = New [Char](8) {}
            InvalidCharacters(0) = "\"c
            InvalidCharacters(1) = "/"c
            InvalidCharacters(2) = ":"c
            InvalidCharacters(3) = "*"c
            InvalidCharacters(4) = "?"c
            InvalidCharacters(5) = """"c
            InvalidCharacters(6) = "<"c
            InvalidCharacters(7) = ">"c
            InvalidCharacters(8) = "|"c

            ' IndexOfAny returns -1 when none of the characters occur. There is no Else branch, so
            ' any match leaves the result False.
            If MyLocalName.IndexOfAny(InvalidCharacters) = -1 Then CheckItemName = True

        End Function

        ''' <summary>
        ''' Does nothing in this class.
        ''' </summary>
        Protected Overridable Sub InitailiseControlState()
        End Sub

        ''' <summary>
        ''' The panel-building hooks AddPanelViewers, AddPanels and AddPanelSource add nothing
        ''' unless they are overridden.
        ''' </summary>
        Protected Overridable Sub AddPanelViewers()
        End Sub

        Protected Overridable Sub AddPanels(ByRef MyPanelViewer As SmartPanelViewer)
        End Sub

        Protected Overridable Sub AddPanelSource(ByRef MySmartPanel As GarroTix.Controls.SmartPanel.SmartPanel)

        End Sub

        ''' <summary>
        ''' Has no Return statement, so it yields False unless overridden.
        ''' </summary>
        Protected Overridable Function CheckFolderExists(ByVal MyItemLocation As String) As Boolean

        End Function

        ''' <summary>
        ''' Returns an empty string unless overridden and leaves the ByRef item name unchanged.
        ''' </summary>
        Protected Overridable Function CheckFileExists(ByVal MyItemLocation As String, ByRef MyItemName As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' Yields Nothing unless overridden and leaves MyErrorInfo untouched.
        ''' </summary>
        Protected Overridable Function CreateQueryFile(ByRef MySolution As Solution, ByVal MyFilename As String, ByVal MyItemName As String, ByRef MyErrorInfo As VirtualErrorInfoBase) As QueryEditor
        End Function

        ''' <summary>
        ''' Empty hook. MyFireEvent is both Optional and ByRef, and it defaults to True.
        ''' </summary>
        Protected Overridable Sub DropItemOnSmartPanel(ByVal MyDataObject As System.Object, Optional ByRef MyFireEvent As Boolean = True)
        End Sub

#End Region

#Region " Overridable Functions and Subs "

        ''' <summary>
        ''' The status and object change notifications are both empty hooks.
        ''' </summary>
        Protected Overridable Sub OnStatusChanged(ByVal MyStatusInfo As String)
        End Sub

        Protected Overridable Sub OnObjectChanged()
        End Sub

        ''' <summary>
        ''' Three overloads open a new window from nothing, from a solution or from an editor; all
        ''' of them are empty here.
        ''' </summary>
        Protected Overridable Sub CreateNewWindow()
        End Sub

        Protected Overridable Sub CreateNewWindow(ByRef MySolution As Solution)
        End Sub

        Protected Overridable Sub CreateNewWindow(ByRef MyEditor As QueryEditor)
        End Sub

        ''' <summary>
        ''' Yields Nothing unless overridden. SetDocumentInfo reads Client.UserName from the
        ''' returned solution, so this value matters to every print path.
        ''' </summary>
        Protected Overridable Function GetSolution() As Solution

        End Function

        ''' <summary>
        ''' Hooks for the document and static report generators, in solution, editor and whole-form
        ''' variants; none of them does anything in this class.
        ''' </summary>
        Protected Overridable Sub AddtoDocumentGenerator(ByRef MySolution As Solution)
        End Sub

        Protected Overridable Sub AddPanelstoDocumentGenerator(ByRef MySolution As Solution)
        End Sub

        Public Overridable Sub AddAllPanelstoDocumentGenerator()
        End Sub

        Public Overridable Sub AddAllPanelstoStaticGenerator()

        End Sub

        Protected Overridable Sub AddPaneltoDocumentGenerator(ByRef MyEditor As QueryEditor)
        End Sub

        Protected Overridable Sub AddtoDocumentGenerator(ByRef MyEditor As QueryEditor)
        End Sub

        Public Overridable Sub AddtoDocumentGenerator()
        End Sub

        Public Overridable Sub AddtoStaticReportGenerator()
        End Sub

        ''' <summary>
        ''' Calls the table source's member-organizing handler with no sender. It exits quietly when
        ''' there is no table source, and in this class that is always the case because
        ''' CubePlayerResultsTableSource returns Nothing.
        ''' </summary>
        Public Overridable Sub OnTableOrganizeMembers()
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub

            CubePlayerResultsTableSource.OnOrganizeMembers(Nothing, EventArgs.Empty)
        End Sub


        ''' <summary>
        ''' Empty here. OnRefresh calls it, so overriding it also changes what a refresh does.
        ''' </summary>
        Public Overridable Sub ExecuteQuery()

        End Sub

        Public Overridable Sub OnRefresh(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            ExecuteQuery()
        End Sub

        Public Overridable Sub OnProperties(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

        End Sub

        Public Overridable Sub OnFind(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
        End Sub

        ''' <summary>
        ''' Opens a print preview tab whose content is a single picture of the panel group;
        ''' GeneratePrintDocumentContentsAsImage is passed to the new tab as a delegate. Nothing
        ''' happens unless there is an active document whose form has a non-null Tag, and the new
        ''' tab takes that document's Tag rather than this form's. Any error is shown in a message
        ''' box titled with this form's text.
        ''' </summary>
        Public Overridable Sub OnPrintPicture(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

            ' The tab name starts with "PP" and gets "_" plus the item name appended when this
            ' form's Tag derives from BaseObject.
            Dim MyNameForTab As String = "PP"


            Try

                If GetBaseForm.DockingPanel.ActiveDocument Is Nothing Then Exit Sub
                If GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub


                Dim myselectedform As QueryContextPrintSource

                myselectedform = New QueryContextPrintSource(AddressOf GeneratePrintDocumentContentsAsImage)


                If Not Me.Tag Is Nothing Then
                    ' IsSubclassOf is False for BaseObject itself, so a Tag of exactly that type
                    ' adds no item name.
                    If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) = True Then
                        MyNameForTab = MyNameForTab + "_" + CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                    End If
                End If

                ' A name longer than 35 characters is cut to its first 35 characters and given
                ' "..." at the end. For example, a 40-character name becomes 38 characters, and a
                ' name of exactly 35 characters is kept whole.
                If MyNameForTab.Length > 35 Then
                    myselectedform.Text = MyNameForTab.Substring(0, System.Math.Min(35, MyNameForTab.Length)) & "..."
                Else : myselectedform.Text = MyNameForTab
                End If


                myselectedform.TabText = myselectedform.Text

                ' All docking settings are applied before Show, so the form opens directly as a
                ' closable document tab in the base form's docking panel.
                myselectedform.DockAreas = DockAreas.Document
                myselectedform.DockPadding.All = 2
                myselectedform.CloseButton = True
                myselectedform.HideOnClose = False
                myselectedform.DockPanel = GetBaseForm.DockingPanel
                myselectedform.Tag = GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag
                myselectedform.DockState = DockState.Document
                myselectedform.PanelPane = (Me.PanelPane)
                myselectedform.Show(GetBaseForm.DockingPanel)


                ' DisplayDocument is called only after Show, once the tab is part of the docking
                ' panel.
                myselectedform.DisplayDocument()


            Catch ex As Exception
                ' When an inner exception exists, its message is appended after "--", so a wrapped
                ' error shows both texts.
                If ex.InnerException IsNot Nothing Then
                    MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Fills a print document with a title page followed by one landscape page that holds a
        ''' bitmap of MainPanelGroup. The group is undocked so it can be resized, either to the
        ''' panel pane or, when there is no pane, to the page size. It is then drawn to a bitmap of
        ''' that size, and the Finally block docks it back with Fill whether or not an error
        ''' occurred, without regard to its earlier dock style.
        ''' </summary>
        Private Sub GeneratePrintDocumentContentsAsImage(ByVal MyPrintDocument As QueryContextPrintDocument)

            Try

                With MyPrintDocument
                    ' Orientation, document info and the default unit are all set before StartDoc
                    ' opens the document body.
                    .PageLayouts.Default.PageSettings.Landscape = True
                    Me.SetDocumentInfo(.DocumentInfo)
                    .DefaultUnit = C1.C1Preview.UnitTypeEnum.Inch
                    .StartDoc()

                    ' Repeats the title choice made in SetDocumentInfo, now after StartDoc, and
                    ' only in the same BaseObject case.
                    If Not Me.Tag Is Nothing Then
                        If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) = True Then
                            .DocumentInfo.Title = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                        End If
                    End If

                    .GenerateTitlePage(.DocumentInfo.Title)

                    ' Dock must be set to None first. While the group is docked with Fill, its
                    ' parent's layout controls the size and the size assignments below would not
                    ' hold.
                    Me.MainPanelGroup.Dock = DockStyle.None
                    If Not Me.PanelPane Is Nothing Then
                        Me.MainPanelGroup.Left = Me.PanelPane.Left
                        Me.MainPanelGroup.Top = Me.PanelPane.Top
                        ' Example: a pane of 800 by 600 gives a group, and therefore a bitmap, of
                        ' 795 by 595.
                        Me.MainPanelGroup.Width = Me.PanelPane.Width - 5
                        Me.MainPanelGroup.Height = Me.PanelPane.Height - 5
                    Else
                        ' Without a pane, the size comes from the page settings' width and height
                        ' values, converted to whole numbers.
                        Me.MainPanelGroup.Width = CInt(.PageLayout.PageSettings.Width.Value)
                        Me.MainPanelGroup.Height = CInt(.PageLayout.PageSettings.Height.Value)

                    End If



                    ' The Graphics object serves only to give the bitmap the screen's resolution
                    ' and is disposed at once. DrawToBitmap then paints the group and all its
                    ' child controls into the bitmap.
                    Dim tempGraphics As System.Drawing.Graphics = Me.MainPanelGroup.CreateGraphics
                    Dim tempBitMap As New System.Drawing.Bitmap(Me.MainPanelGroup.Width, Me.MainPanelGroup.Height, tempGraphics)
                    tempGraphics.Dispose()
                    Me.MainPanelGroup.DrawToBitmap(tempBitMap, New System.Drawing.Rectangle(0, 0, Me.MainPanelGroup.Width, Me.MainPanelGroup.Height))

                    ' Best fit with the aspect ratio kept and horizontal centring lets the picture
                    ' shrink or grow to fill the 100% by 100% block without distortion.
                    Dim myImageAlign As New C1.C1Preview.ImageAlign

                    With myImageAlign
                        .BestFit = True
                        .AlignHorz = C1.C1Preview.ImageAlignHorzEnum.Center
                        .KeepAspectRatio = True
                    End With

                    .RenderBlockImage(tempBitMap, "100%", "100%", myImageAlign)

                    .EndDoc()

                End With

            Catch ex As Exception
                If ex.InnerException IsNot Nothing Then
                    MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Me.MainPanelGroup.Dock = DockStyle.Fill
            Finally
                ' This runs on both success and failure, so the group always returns to Fill after
                ' the snapshot.
                Me.MainPanelGroup.Dock = DockStyle.Fill
            End Try

        End Sub

        ''' <summary>
        ''' Builds the full multi-panel print document and sends it straight to the printer, using
        ''' the printer settings from the document's own page layout. The wait cursor is shown only
        ''' while the content is generated. The cursor is restored before Print is called, because
        ''' GeneratePrintDocumentContents catches its own errors and returns normally.
        ''' </summary>
        Public Overridable Sub OnPrint(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Try

                Dim MyPrintDocument As New QueryContextPrintDocument
                Dim MyOldCursor As Cursor = Me.GetBaseForm.Cursor
                Me.GetBaseForm.Cursor = Cursors.WaitCursor

                Me.GeneratePrintDocumentContents(MyPrintDocument)
                Me.GetBaseForm.Cursor = MyOldCursor


                MyPrintDocument.Print(MyPrintDocument.PageLayout.PageSettings.ToPageSettings.PrinterSettings, True)

            Catch ex As System.ComponentModel.Win32Exception

                ' A Win32 error with this code is reported with the printer-not-found message. Any
                ' other Win32 error, and any other exception, gets the unknown-printing-error text
                ' followed by the exception message. The Win32 Catch comes first because VB uses
                ' the first Catch whose type matches.
                If ex.ErrorCode = -2147467259 Then
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Else
                    MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN + " " + ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Catch ex As Exception
                MessageBox.Show(My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_UNKNOWN + " " + ex.Message, My.Resources.CubePlayerLocalization.Z00001_PRINTING_ERROR_MESSAGE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Returns an empty string unless overridden.
        ''' </summary>
        Protected Overridable Function GetComments() As String

            Return ""

        End Function


        ''' <summary>
        ''' Writes the multi-panel print document: a title page, an optional properties section for
        ''' the whole dashboard, and then an entry for each dashboard data source panel. Each entry
        ''' has an optional numbered heading with its query properties, followed by its grid or
        ''' chart. The panel group's dock style is saved, set to None while rendering, and restored
        ''' in Finally, which also calls EndDoc.
        ''' </summary>
        Protected Overridable Sub GeneratePrintDocumentContents(ByVal MyPrintDocument As QueryContextPrintDocument)

            Dim ctr As Integer

            Dim AllSmartPanels As Collection = New Collection

            Dim myDashBoardSource As CubePlayerDashboardDataSource

            Dim myCommentsString As String = ""

            Dim myIsPanelNameChanged As Boolean

            ' These exits come before StartDoc, so nothing at all is written for a form without
            ' panel groups.
            If MainPanelGroup Is Nothing Then Exit Sub

            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            ' The heading style is added as a child of the document's style with a bold 16-point
            ' font, and it is used for the numbered panel titles.
            Dim myHeadingStyle As C1.C1Preview.Style = MyPrintDocument.Style.Children.Add()
            With myHeadingStyle
                .Font = New System.Drawing.Font(.Font.FontFamily, 16, FontStyle.Bold)
            End With

            ' The dock style is saved before the Try so that Finally can restore it even if an
            ' error happens before the second save inside the block.
            Dim myDockingStyle As DockStyle = Me.MainPanelGroup.Dock

            Try

                With MyPrintDocument


                    Me.SetDocumentInfo(.DocumentInfo)

                    myDockingStyle = Me.MainPanelGroup.Dock
                    Me.MainPanelGroup.Dock = DockStyle.None

                    .StartDoc()

                    .DocumentInfo.Title = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName

                    .GenerateTitlePage(.DocumentInfo.Title)

                    ' When object properties are included, the dashboard's own properties come
                    ' first on a page of their own. This branch casts the Tag to QueryDashBoard.
                    If .PageSettingsExtended.IncludeObjectProperties = True Then
                        .InsertQueryDashBoardInfo(CType(Me.Tag, QueryDashBoard), True, "")
                        .NewPage()
                    End If

                    Dim ctr2 As Integer

                    ' ctr numbers the groups and ctr3 numbers the panels within a group, both
                    ' starting from 1. Both advance for every group or panel, even ones that
                    ' render nothing, so the numbering can skip. Example: in the second group, a
                    ' dashboard panel that follows one non-dashboard panel is headed "2.2.".
                    ctr = 1
                    For Each MySmartPanelViewer As SmartPanelViewer In MainPanelGroup.SmartPanelGroups
                        ctr2 += 1
                        If MySmartPanelViewer.SmartPanels.Count > 0 Then

                            Dim ctr3 As Integer = 1
                            For Each MySmartPanel As SmartPanel In MySmartPanelViewer.SmartPanels
                                ' Only the first control of each panel is inspected.
                                If MySmartPanel.Controls.Count > 0 Then

                                    myDashBoardSource = Nothing

                                    ' This is an exact type match using Is, so a control of a type
                                    ' derived from CubePlayerDashboardDataSource is not printed.
                                    ' That differs from the IsSubclassOf tests elsewhere in this
                                    ' class, which match only derived types.
                                    If MySmartPanel.Controls(0).GetType Is GetType(Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                        myDashBoardSource = CType(MySmartPanel.Controls(0), Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                                    End If

                                    If Not myDashBoardSource Is Nothing Then

                                        ' The flag stays False until the first dashboard panel has
                                        ' been rendered. As a result, every dashboard panel after
                                        ' the first starts on a new page, while the first one
                                        ' follows the title or properties page directly.
                                        If myIsPanelNameChanged = True Then
                                            .NewPage()
                                        End If

                                        If .PageSettingsExtended.IncludeObjectProperties = True Then
                                            ' The heading is the group number, a dot and the panel
                                            ' number, followed by the panel's super header text,
                                            ' for example "1.3. " plus that text; a blank line
                                            ' comes after it.
                                            .RenderBlockText(ctr.ToString + "." + ctr3.ToString + ". " + CType(myDashBoardSource.SHTitle, SuperComponent).Text, myHeadingStyle)
                                            .RenderBlockText(" ")
                                            ' The panel's query result properties get a page of
                                            ' their own after the heading.
                                            If Not myDashBoardSource.QueryTableResult Is Nothing Then
                                                .InsertQueryTableResultInfo(myDashBoardSource.QueryTableResult, "")
                                                .NewPage()
                                            End If
                                        End If

                                        ' What is printed depends on the panel type: the table
                                        ' grid for table results and the 2D chart for graphs. For
                                        ' any other panel type, only the heading is printed, if
                                        ' headings are on.
                                        If Not myDashBoardSource.QueryTableResult Is Nothing Then
                                            Select Case myDashBoardSource.QueryDashBoardPanel.QueryDashBoardPanelType
                                                Case QueryPanelTypeEnum.QueryTableResults
                                                    .InsertC1FlexGrid(myDashBoardSource.CubePlayerResultsTableSource.GridQueryControl)
                                                Case QueryPanelTypeEnum.QueryGraph2D
                                                    .InsertC1Chart2D(CType(myDashBoardSource.CubePlayerResultsGraph2DSource.Chart2DControl, C1.Win.C1Chart.C1Chart))
                                            End Select

                                        End If

                                        myIsPanelNameChanged = True

                                    End If

                                End If
                                ctr3 = ctr3 + 1

                            Next


                        End If
                        ctr = ctr + 1
                    Next

                    .EndDoc()

                End With


            Catch ex As Exception

                If ex.InnerException IsNot Nothing Then
                    MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Finally
                ' Runs on both success and failure, so the panel group always gets its saved dock
                ' style back.
                Me.MainPanelGroup.Dock = myDockingStyle
                MyPrintDocument.EndDoc()
            End Try
        End Sub

        ''' <summary>
        ''' Opens a print preview tab for the full multi-panel document produced by
        ''' GeneratePrintDocumentContents, which is passed as a delegate. It has the same
        ''' preconditions and docking settings as OnPrintPicture, but the tab text is the item name
        ''' alone, with the same 35-character cut. That text stays empty when the Tag does not
        ''' derive from BaseObject.
        ''' </summary>
        Public Overridable Sub OnPrintSetup(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Dim MyNameForTab As String

            Dim MyForm As QueryContextPrintSource = Nothing


            MyNameForTab = ""

            Try
                If GetBaseForm.DockingPanel.ActiveDocument Is Nothing Then Exit Sub
                If GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub


                MyForm = New QueryContextPrintSource(AddressOf GeneratePrintDocumentContents)


                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) = True Then
                        MyNameForTab = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                    End If
                End If

                If MyNameForTab.Length > 35 Then
                    MyForm.Text = MyNameForTab.Substring(0, System.Math.Min(35, MyNameForTab.Length)) & "..."
                Else : MyForm.Text = MyNameForTab
                End If


                MyForm.TabText = MyForm.Text

                MyForm.DockAreas = DockAreas.Document
                MyForm.DockPadding.All = 2
                MyForm.CloseButton = True
                MyForm.HideOnClose = False
                MyForm.DockPanel = GetBaseForm.DockingPanel
                MyForm.Tag = GetBaseForm.DockingPanel.ActiveDocument.DockHandler.Form.Tag
                MyForm.PanelPane = Me.PanelPane


                MyForm.DockState = DockState.Document
                MyForm.Show(GetBaseForm.DockingPanel)


                MyForm.DisplayDocument()


            Catch ex As Exception
                ' On failure, the partly built tab is closed and focus returns to this form before
                ' the message appears, so no preview tab is left behind.
                If Not MyForm Is Nothing Then
                    MyForm.Close()
                End If
                Me.Activate()

                If ex.InnerException IsNot Nothing Then
                    MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Casts ParentForm to MainFormBase. The result is Nothing when the form has no parent
        ''' form, and CType throws when the parent is of another type. Every printing path reaches
        ''' the docking panel, the cursor and the company name through this function.
        ''' </summary>
        Protected Function GetBaseForm() As MainFormBase
            Return CType(Me.ParentForm, MainFormBase)
        End Function

        ''' <summary>
        ''' Fills the document properties. The title comes from the Tag's item name when the Tag
        ''' derives from BaseObject, and author and creator come from the solution client's user
        ''' name. The company comes from the base form, and the creation time is the current time.
        ''' GetSolution is called separately for each of the two user name fields.
        ''' </summary>
        Protected Overridable Sub SetDocumentInfo(ByVal MyDocInfo As C1.C1Preview.DocumentInfo)
            With MyDocInfo
                If Not Me.Tag Is Nothing Then
                    If Me.Tag.GetType.IsSubclassOf(GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject)) = True Then
                        .Title = CType(Me.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BaseObject).ItemName
                    End If
                End If

                .Author = GetSolution().Client.UserName
                .Creator = GetSolution().Client.UserName
                .Comment = ""
                .Company = Me.GetBaseForm.CompanyName
                .CreationTime = Now()
            End With
        End Sub

        ''' <summary>
        ''' Hides the form rather than closing it, so the form and its state remain available.
        ''' </summary>
        Public Overridable Sub OnClose(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            Hide()
        End Sub

        ''' <summary>
        ''' The save hooks are empty here.
        ''' </summary>
        Public Overridable Sub OnSave(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

        End Sub
        Public Overridable Sub OnSaveAsStaticReport()

        End Sub

#End Region

        Public Overridable Sub OnUpdateTabMenus()
        End Sub


#Region " Table Results Panel Menu Commands "

        ''' <summary>
        ''' Like most table commands below, this returns silently unless there is a table source, a
        ''' result, a cell set and at least one axis. Because CubePlayerResultsTableSource returns
        ''' Nothing in this class, these commands act only when that property is overridden.
        ''' </summary>
        Public Overridable Sub OnAddCubeDimensions(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            CubePlayerResultsTableSource.AddDimension(Nothing, EventArgs.Empty)
        End Sub

        Public Overridable Sub OnTableDisplaySimple(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            ' IsItChangedView is True only while the display call runs and is cleared straight
            ' afterwards.
            CubePlayerResultsTableSource.IsItChangedView = True
            CubePlayerResultsTableSource.OnMenuTableDisplaySimple(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.IsItChangedView = False
        End Sub


        Public Overridable Sub OnTableDisplayPartial(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            CubePlayerResultsTableSource.IsItChangedView = True
            CubePlayerResultsTableSource.OnMenuTableDisplayPartial(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.IsItChangedView = False
        End Sub

        Public Overridable Sub OnTableDisplayFull(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            CubePlayerResultsTableSource.IsItChangedView = True
            CubePlayerResultsTableSource.OnMenuTableDisplayFull(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.IsItChangedView = False
        End Sub

        ''' <summary>
        ''' Like the other show-as commands, this first leaves the normal plus subtotal view: if
        ''' that view is on, it is turned off and the previous-view flag is set. The flag is cleared
        ''' again after the display call. Example: with subtotals on, the call runs with
        ''' IsNormalPlusSubTotalView False and IsNormalPlusSubTotalView_PreviousView True, and
        ''' afterwards both are False.
        ''' </summary>
        Public Overridable Sub OnTableShowAsAverage(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub


            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If


            CubePlayerResultsTableSource.OnMenuTableResultsDisplayAverage(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False

        End Sub


        ''' <summary>
        ''' This is the reverse case: it switches the normal plus subtotal view on before the
        ''' display call and afterwards clears only the previous-view flag, so the subtotal view
        ''' stays on.
        ''' </summary>
        Public Overridable Sub OnTableShowAsNormalSubtotal(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True

            CubePlayerResultsTableSource.OnMenuTableResultsDisplayNormalSubTotal(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False


        End Sub

        ''' <summary>
        ''' Uses the same flag handling as OnTableShowAsAverage, but calls the difference display.
        ''' </summary>
        Public Overridable Sub OnTableShowAsDifference(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplayDifference(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False

        End Sub

        ''' <summary>
        ''' Uses the same flag handling as OnTableShowAsAverage, but calls the max/min display.
        ''' </summary>
        Public Overridable Sub OnTableShowAsMaxMin(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplayMaxMin(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False

        End Sub

        ''' <summary>
        ''' Unlike the other show-as commands, this one leaves both subtotal flags as they are.
        ''' </summary>
        Public Overridable Sub OnTableShowAsDissipationInSet(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            CubePlayerResultsTableSource.OnMenuTableResultsDisplayDissipationInSet(Nothing, EventArgs.Empty)


        End Sub

        ''' <summary>
        ''' Uses the same flag handling as OnTableShowAsAverage, but calls the percent-of-series
        ''' display.
        ''' </summary>
        Public Overridable Sub OnTableShowAsPercentSeries(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplayPercentSeries(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False


        End Sub

        ''' <summary>
        ''' Uses the same flag handling as OnTableShowAsAverage, but calls the percent-of-set
        ''' display.
        ''' </summary>
        Public Overridable Sub OnTableShowAsPercentSet(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If


            CubePlayerResultsTableSource.OnMenuTableResultsDisplayPercentSet(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False

        End Sub

        ''' <summary>
        ''' The three sums commands (right, bottom and both) share the flag handling of
        ''' OnTableShowAsAverage and differ only in the display method they call.
        ''' </summary>
        Public Overridable Sub OnTableShowAsSumsRight(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplaySumsRight(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

        Public Overridable Sub OnTableShowAsSumsBottom(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplaySumsBottom(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

        Public Overridable Sub OnTableShowAsSumsBoth(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplaySumsBoth(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

        ''' <summary>
        ''' Returns to the plain query results display, with the same flag handling as the other
        ''' show-as commands.
        ''' </summary>
        Public Overridable Sub OnTableShowAsNormal(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplayQueryResults(Nothing, EventArgs.Empty)

            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub


        ''' <summary>
        ''' Uses the same flag handling as OnTableShowAsAverage, but calls the rank display.
        ''' </summary>
        Public Overridable Sub OnTableShowAsRank(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <= 0 Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = True Then
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView = False
                CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = True
            End If

            CubePlayerResultsTableSource.OnMenuTableResultsDisplayRank(Nothing, EventArgs.Empty)
            CubePlayerResultsTableSource.QueryTableResult.IsNormalPlusSubTotalView_PreviousView = False
        End Sub

        ''' <summary>
        ''' These parameterless show-as hooks do nothing here.
        ''' </summary>
        Public Overridable Sub OnTableShowAsABC()

        End Sub

        Public Overridable Sub OnTableShowAsDistribution()
        End Sub

        Public Overridable Sub OnTableShowAsRangeAnalysis()
        End Sub


        ''' <summary>
        ''' The exceptions, filter, enumeration and axis commands check only that a table source
        ''' exists, not that a result, cell set or axis is present.
        ''' </summary>
        Public Overridable Sub OnTableExceptions(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            CubePlayerResultsTableSource.OnMenuTableDefineExceptions(Nothing, EventArgs.Empty)

        End Sub

        Public Overridable Sub OnTableFilter(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub

            CubePlayerResultsTableSource.OnFilterMemberMoreOptions(Nothing, EventArgs.Empty)

        End Sub

        Public Overridable Sub OnTableEnumerateBoth()
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            CubePlayerResultsTableSource.OnEnumerateBoth()

        End Sub

        Public Overridable Sub OnTableEnumerateRow()
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            CubePlayerResultsTableSource.OnEnumerateRow()

        End Sub

        Public Overridable Sub OnTableEnumerateColumn()
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            CubePlayerResultsTableSource.OnEnumerateColumn()

        End Sub

        ''' <summary>
        ''' IsTableChangeAxesEnabled applies stricter conditions than this handler does.
        ''' </summary>
        Public Overridable Sub OnTableChangeAxes(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            CubePlayerResultsTableSource.OnMenuTableChangeAxis(Nothing, EventArgs.Empty)

        End Sub


#End Region

#Region " Graph 2D Panel Menu Commands "
        ''' <summary>
        ''' Runs only the guards, which require exactly two axes, and then does nothing in this
        ''' class.
        ''' </summary>
        Public Overridable Sub OnShowGraph2D(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Sub
            If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Sub

            If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <> 2 Then Exit Sub

        End Sub
#End Region





#Region " Export Menu Commands "

        ''' <summary>
        ''' The export hooks are empty here.
        ''' </summary>
        Public Overridable Sub ExportToExcel()
        End Sub


        Public Overridable Sub ExportToPDF()
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Each colour setter assigns only when the value differs. No event or repaint follows in
        ''' this class, so a change takes effect only where the colour is next read.
        ''' </summary>
        Public Property TitleStartColor1() As Color
            Get
                Return mvarTitleStartColor1
            End Get
            Set(ByVal Value As Color)
                'Gets or sets the color used for the first part of the title.
                If Not mvarTitleStartColor1.Equals(Value) Then mvarTitleStartColor1 = Value
            End Set
        End Property

        Public Property TitleStartColor2() As Color
            Get
                Return mvarTitleStartColor2
            End Get
            Set(ByVal Value As Color)
                'Gets or sets the color used for the second part of the title.
                If Not mvarTitleStartColor2.Equals(Value) Then mvarTitleStartColor2 = Value
            End Set
        End Property

        Public Property TitleForeColor() As Color
            Get
                Return mvarTitleForeColor
            End Get
            Set(ByVal Value As Color)
                'Gets or sets the color used for the title text.
                If Not mvarTitleForeColor.Equals(Value) Then mvarTitleForeColor = Value
            End Set
        End Property

        Public Property ActiveTitleStartColor1() As Color
            Get
                Return mvarActiveTitleStartColor1
            End Get
            Set(ByVal Value As Color)
                'Gets or sets the color used for the first part of the title.
                If Not mvarActiveTitleStartColor1.Equals(Value) Then mvarActiveTitleStartColor1 = Value
            End Set
        End Property

        Public Property ActiveTitleStartColor2() As Color
            Get
                Return mvarActiveTitleStartColor2
            End Get
            Set(ByVal Value As Color)
                'Gets or sets the color used for the second part of the title.
                If Not mvarActiveTitleStartColor2.Equals(Value) Then mvarActiveTitleStartColor2 = Value
            End Set
        End Property

        Public Property ActiveTitleForeColor() As Color
            Get
                Return mvarActiveTitleForeColor
            End Get
            Set(ByVal Value As Color)
                'Gets or sets the color used for the title text.
                If Not mvarActiveTitleForeColor.Equals(Value) Then mvarActiveTitleForeColor = Value
            End Set
        End Property
#End Region

#Region " - Public Properties - "

        ''' <summary>
        ''' Returns the first panel of the first group, or Nothing when the main group, its group
        ''' list, the first group or that group's panels are missing or empty.
        ''' </summary>
        Public Overridable ReadOnly Property FirstSmartPanel() As SmartPanel
            Get
                Dim MyGroup As SmartPanelViewer

                If MainPanelGroup Is Nothing Then Return Nothing
                If MainPanelGroup.SmartPanelGroups Is Nothing Then Return Nothing
                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Return Nothing

                MyGroup = MainPanelGroup.SmartPanelGroups.Item(0)

                If MyGroup Is Nothing Then Return Nothing
                If MyGroup.SmartPanels Is Nothing Then Return Nothing
                If MyGroup.SmartPanels.Count <= 0 Then Return Nothing
                Return MyGroup.SmartPanels.Item(0)
            End Get
        End Property

        ''' <summary>
        ''' Always Nothing in this class. The table commands and most of the enable checks depend on
        ''' an override that returns the active results table source.
        ''' </summary>
        Public Overridable ReadOnly Property CubePlayerResultsTableSource() As CubePlayerResultsTableSource
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' True only for a result with exactly two axes that is not a mixed table; a result with
        ''' one axis or with three gives False.
        ''' </summary>
        Public Overridable ReadOnly Property IsTableChangeAxesEnabled() As Boolean
            Get

                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count <> 2 Then Return False

                If CubePlayerResultsTableSource.QueryTableResult.IsMixedTable = True Then Return False

                Return True
            End Get
        End Property

        ''' <summary>
        ''' Requires one or two axes and at least one numeric measure, and the loop returns at the
        ''' first numeric one it finds. Example: with measures of text then number, the result is
        ''' True at the second; if all measures are text, it is False.
        ''' </summary>
        Public Overridable ReadOnly Property IsGraph2DEnabled() As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Return False

                If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count > 2 _
                   Or CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count < 1 Then Return False

                If CubePlayerResultsTableSource.QueryTableResult.QueryMeasures Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Count <= 0 Then Return False

                Dim MyMeasure As QueryMeasure
                For Each MyMeasure In CubePlayerResultsTableSource.QueryTableResult.QueryMeasures
                    If MyMeasure.IsNumeric = True Then Return True
                Next

                Return False
            End Get
        End Property


        ''' <summary>
        ''' Yields False unless overridden.
        ''' </summary>
        Public Overridable Function IsGraphPanelPresent() As Boolean


        End Function

        ''' <summary>
        ''' True when the result has a cell set with any axes. The exception, filter and show-as
        ''' checks below reuse this property.
        ''' </summary>
        Public Overridable ReadOnly Property IsTableDisplayEnabled() As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Return False

                If CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count = 0 Then Return False

                Return True
            End Get
        End Property


        ''' <summary>
        ''' Requires a result but not a cell set.
        ''' </summary>
        Public Overridable ReadOnly Property IsEditEnabled() As Boolean
            Get
                If CubePlayerResultsTableSource Is Nothing Then Return False
                If CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Return False
                Return True
            End Get
        End Property


        Public Overridable ReadOnly Property IsTableExceptionEnabled() As Boolean
            Get
                Return IsTableDisplayEnabled
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableFilterEnabled() As Boolean
            Get
                Return IsTableDisplayEnabled
            End Get
        End Property

        Public Overridable ReadOnly Property IsTableShowAsEnabled() As Boolean
            Get
                Return IsTableDisplayEnabled
            End Get
        End Property

        ''' <summary>
        ''' Scans every panel of every group and returns True at the first panel whose first control
        ''' is of a type derived from CubePlayerMultiResultsDataSource and has a table source with a
        ''' result and a cell set. Unlike the table checks, it does not use this form's own
        ''' CubePlayerResultsTableSource, so it can be True in this class.
        ''' </summary>
        Public Overridable ReadOnly Property IsPrintPreviewEnabled() As Boolean
            Get
                If MainPanelGroup Is Nothing Then Return False
                If MainPanelGroup.SmartPanelGroups Is Nothing Then Return False
                If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Return False


                Dim MyMainSmartPanel As SmartPanel
                Dim MyMainSmartPanelGroup As SmartPanelViewer
                Dim tmpDataSource As CubePlayerMultiResultsDataSource

                For Each MyMainSmartPanelGroup In MainPanelGroup.SmartPanelGroups
                    If MyMainSmartPanelGroup.SmartPanels.Count > 0 Then
                        For Each MyMainSmartPanel In MyMainSmartPanelGroup.SmartPanels
                            If MyMainSmartPanel.Controls.Count > 0 Then
                                If MyMainSmartPanel.Controls(0).GetType.IsSubclassOf(GetType(CubePlayerMultiResultsDataSource)) = True Then
                                    tmpDataSource = CType(MyMainSmartPanel.Controls(0), CubePlayerMultiResultsDataSource)
                                    If Not tmpDataSource.CubePlayerResultsTableSource Is Nothing Then
                                        If Not tmpDataSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then
                                            If Not tmpDataSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Return True
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Print and page setup share the print preview test.
        ''' </summary>
        Public Overridable ReadOnly Property IsPrintEnabled() As Boolean
            Get
                Return IsPrintPreviewEnabled
            End Get
        End Property

        Public Overridable ReadOnly Property IsPageSetupEnabled As Boolean
            Get
                Return IsPrintPreviewEnabled
            End Get
        End Property

        ''' <summary>
        ''' The add and remove checks for groups and panels have empty getters, so they yield False
        ''' unless overridden.
        ''' </summary>
        Public Overridable ReadOnly Property IsAddGroupEnabled() As Boolean
            Get
            End Get
        End Property
        Public Overridable ReadOnly Property IsRemoveGroupEnabled() As Boolean
            Get
            End Get
        End Property
        Public Overridable ReadOnly Property IsAddPanelEnabled() As Boolean
            Get

            End Get
        End Property
        Public Overridable ReadOnly Property IsRemovePanelEnabled() As Boolean
            Get
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Callbacks for property notifications from the table and 2D graph sources; both are empty
        ''' here.
        ''' </summary>
        Protected Overridable Sub OnQueryResultsTableSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)
        End Sub

        Protected Overridable Sub OnQueryResultsGraph2DSource(ByRef MySender As CubePlayerBaseSource, ByVal MyProperty As CubePlayerBaseSource.PropertyEnum, ByRef MyData As Object)

        End Sub

        ''' <summary>
        ''' Click handlers for the menu items declared above, wired by their Handles clauses; all of
        ''' them are empty here.
        ''' </summary>
        Public Overridable Sub OnMenuCopy(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuCopy.Click

        End Sub

        Public Overridable Sub OnMenuGraph(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuGraph.Click

        End Sub

        Public Overridable Sub OnMenuGrid(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuGrid.Click

        End Sub

        Public Overridable Sub OnMenuPaste(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuPaste.Click

        End Sub

        Public Overridable Sub OnMenuProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuProperties.Click

        End Sub

        Public Overridable Sub OnMenuRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuRefresh.Click

        End Sub

        Public Overridable Sub OnMenuNewWindow(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuNewWindow.Click
        End Sub

        Public Overridable Sub OnMenuAddtoDocumentGenerator(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuAddToDocument.Click
        End Sub

        Public Overridable Sub OnMenuAddToStaticReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuAddToStaticReport.Click
        End Sub

        Public Overridable Sub OnMenuExportToExcel(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuExportToExcel.Click

        End Sub

        Public Overridable Sub OnMenuExportToPDF(ByVal sender As Object, ByVal e As System.EventArgs) Handles mvarMenuExportToPDF.Click

        End Sub

        ''' <summary>
        ''' Applies the stored culture to the localization resources. It then walks every panel and
        ''' sets SelectedLanguage on each first control derived from
        ''' CubePlayerMultiResultsDataSource, so the hosted sources follow this form's language. The
        ''' culture is applied even when there are no panel groups; only the passing down of the
        ''' language is skipped.
        ''' </summary>
        Public Overridable Sub ResetLocalization() Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.ResetLocalization


            If Not mvarCulture Is Nothing Then
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If


            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            Dim MySmartPanels As SmartPanel
            Dim MySmartGroup As SmartPanelViewer

            Dim MyMultiResultsSource As CubePlayerMultiResultsDataSource

            For Each MySmartGroup In MainPanelGroup.SmartPanelGroups
                If MySmartGroup.SmartPanels.Count > 0 Then

                    For Each MySmartPanels In MySmartGroup.SmartPanels
                        If MySmartPanels.Controls.Count > 0 Then

                            If MySmartPanels.Controls(0).GetType.IsSubclassOf(GetType(CubePlayerMultiResultsDataSource)) = True Then
                                MyMultiResultsSource = MySmartPanels.Controls(0)
                                MyMultiResultsSource.SelectedLanguage = Me.SelectedLanguage
                            End If
                        End If
                    Next

                End If
            Next

        End Sub

        ''' <summary>
        ''' The setter acts only on a change: it stores the language, chooses the matching culture
        ''' and then calls ResetLocalization. Example: switching from English to German selects the
        ''' de-DE culture and passes German on to every multi-results source. A language outside the
        ''' five cases below keeps the previous culture.
        ''' </summary>
        Public Overridable Property SelectedLanguage() As LanguageEnum Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization.SelectedLanguage
            Get
                Return mvarSelectedLanguage
            End Get
            Set(ByVal value As LanguageEnum)
                If mvarSelectedLanguage <> value Then

                    mvarSelectedLanguage = value

                    If mvarCulture Is Nothing Then
                        mvarCulture = Globalization.CultureInfo.CurrentCulture
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    End If


                    Select Case mvarSelectedLanguage

                        Case LanguageEnum.English
                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")

                        Case LanguageEnum.Croatian

                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")

                        Case LanguageEnum.French

                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")

                        Case LanguageEnum.German

                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")

                        Case LanguageEnum.Spanish

                            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")

                    End Select

                    ' Runs after the culture has been chosen, so the resources switch culture
                    ' before the hosted sources receive the new language.
                    ResetLocalization()
                End If
            End Set

        End Property

    End Class


End Namespace
