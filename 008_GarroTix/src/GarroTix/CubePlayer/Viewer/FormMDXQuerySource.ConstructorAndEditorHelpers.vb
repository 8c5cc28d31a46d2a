Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMDXQuerySource

    ''' <summary>
    ''' Opens a query editor: the text of its MDX, the cube browser (standard, time, measure and
    ''' named set pages) and the editor's own event handlers.
    ''' </summary>
    Public Sub New(ByRef MyQueryEditor As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor)
        MyBase.New()
        InitializeComponent()
        mvarQueryEditor = MyQueryEditor
        Me.Tag = MyQueryEditor
        BatchJobSeparator = "CPGO"
        mvarFindString = ""
        mvarReplaceString = ""
        intelEnabled = True
        Me.MdxQueryEditor.Text = MyQueryEditor.MdxCommand
        mvarOldMdx = Me.MdxQueryEditor.Text
        InitialiseDimensionBrowser()
        AddHandler MdxQueryEditor.ActiveTextAreaControl.TextArea.MouseUp, New MouseEventHandler(AddressOf OnActiveTextAreaMouseUp)
        AddHandler MdxQueryEditor.ActiveTextAreaControl.TextArea.KeyUp, New KeyEventHandler(AddressOf OnActiveTextAreaKeyUp)
        AddHandler MdxQueryEditor.ActiveTextAreaControl.TextArea.KeyDown, New KeyEventHandler(AddressOf OnActiveTextAreaKeyDown)
        AddHandler MdxQueryEditor.ActiveTextAreaControl.TextArea.Click, New EventHandler(AddressOf OnActiveTextAreaClick)
        AddHandler MdxQueryEditor.ActiveTextAreaControl.TextArea.DragDrop, New DragEventHandler(AddressOf OnSecondaryTextAreaDragDrop)
        AddHandler MdxQueryEditor.ActiveTextAreaControl.TextArea.DragOver, New DragEventHandler(AddressOf OnSecondaryTextAreaDragOver)
        MdxQueryEditor.ActiveTextAreaControl.TextArea.AllowDrop = True
        Me.TabPageContextMenuStrip = TabPagePopupMenu
        AddHandler MdxQueryEditor.ActiveTextAreaControl.TextArea.MouseDown, New MouseEventHandler(AddressOf OnActiveTextAreaMouseDown)
        AddHandler MdxQueryEditor.ActiveTextAreaControl.Caret.PositionChanged, AddressOf OnCaretPositionChanged
        AddHandler MdxQueryEditor.ActiveTextAreaControl.Caret.CaretModeChanged, AddressOf OnCaretModeChanged
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing
        Try
            MyCube = MyQueryEditor.Cube
        Catch ex As Exception
        End Try
        mvarIntelliSenseForm = New FormMdxIntelliSense(MdxQueryEditor, MyCube, BatchJobSeparator)
        ' The editor's measure lists are the popup's, which a new calculated measure refills.
        mjere = mvarIntelliSenseForm.measures
        kalkuliraneMjere = mvarIntelliSenseForm.calculatedMeasures
        If FormMain.MainForm IsNot Nothing Then mvarIntelliSenseForm.ListViewControl.SmallImageList = FormMain.MainForm.ImageList16Olap
        AddHandler mvarIntelliSenseForm.ProcessingStarted, AddressOf OnIntellisenseStart
        InitialiseEditorMenu()
    End Sub

    ''' <summary>
    ''' The editor's own popup menu: edit, find, create and insert commands, and the layout and
    ''' syntax tools. The items' Handles clauses join their commands.
    ''' </summary>
    Private Sub InitialiseEditorMenu()
        MenuUndo = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_UNDO)
        MenuRedo = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_REDO)
        MenuCut = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_CUT)
        MenuCopy = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_COPY)
        MenuPaste = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_PASTE)
        MenuSelectAll = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_SELECT_ALL)
        MenuFind = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MAIN_MENU_EDIT_FIND) With {.ShortcutKeyDisplayString = "Ctrl+F"}
        MenuGoto = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_GOTO_LINE)
        MenuFont = New ToolStripMenuItem("Font...")
        MenuCreateSet = New ToolStripMenuItem("Set...")
        MenuCreateMember = New ToolStripMenuItem("Member...")
        MenuCreateNamedSet = New ToolStripMenuItem("Named set...")
        MenuCreateInnerQuery = New ToolStripMenuItem("Inner query...")
        MenuCreate = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_CREATE, Nothing, New ToolStripItem() {MenuCreateSet, MenuCreateMember, MenuCreateNamedSet, MenuCreateInnerQuery})
        MenuInsertWithMember = New ToolStripMenuItem("WITH MEMBER...")
        MenuInsertWithSet = New ToolStripMenuItem("WITH SET...")
        MenuInsertMdxFunction = New ToolStripMenuItem("MDX function...")
        MenuInsertFormat = New ToolStripMenuItem("Format...") With {.ShortcutKeyDisplayString = "F2"}
        MenuInsert = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_INSERT, Nothing, New ToolStripItem() {MenuInsertWithMember, MenuInsertWithSet, MenuInsertMdxFunction, MenuInsertFormat})
        MenuOptimize = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_OPTIMIZE) With {.ShortcutKeyDisplayString = "F12"}
        MenuComment = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_COMMENT_UNCOMMENT) With {.ShortcutKeyDisplayString = "F11"}
        MenuFolding = New ToolStripMenuItem("Folding") With {.ShortcutKeyDisplayString = "F10"}
        MenuSplit = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_SPLIT_UNSPLIT) With {.ShortcutKeyDisplayString = "F9"}
        MenuCheckSyntax = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00032_CHECK_SYNTAX)
        Dim MyMenu As New ContextMenuStrip(components)
        MyMenu.Items.AddRange(New ToolStripItem() {MenuUndo, MenuRedo, New ToolStripSeparator(), MenuCut, MenuCopy, MenuPaste, MenuSelectAll, New ToolStripSeparator(), _
            MenuFind, MenuGoto, MenuFont, New ToolStripSeparator(), MenuCreate, MenuInsert, New ToolStripSeparator(), MenuOptimize, MenuComment, MenuFolding, MenuSplit, MenuCheckSyntax})
        MdxQueryEditor.PopupMenu = MyMenu
    End Sub

    Private Sub InitialiseDimensionBrowser()
        Dim MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing
        Try
            MyCube = mvarQueryEditor.Cube
        Catch ex As Exception
        End Try
        mvarTabDimensionBrowser = New SuperTabStandard
        mvarTabDimensionBrowser.Dock = DockStyle.Fill
        mvarPageStandardDimensions = New SuperTabPage
        mvarPageTimeDimensions = New SuperTabPage
        mvarPageMeasures = New SuperTabPage
        mvarPageNamedSets = New SuperTabPage
        mvarPageStandardDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION
        mvarPageTimeDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
        mvarPageMeasures.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
        mvarPageNamedSets.Title = "Named sets"
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageMeasures)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageTimeDimensions)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageStandardDimensions)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageNamedSets)
        If MyCube Is Nothing Then Exit Sub
        mvarStandardDimensionSource = NewDimensionSource(MyCube, GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource.DisplayModeEnum.Standard, mvarPageStandardDimensions)
        mvarTimeDimensionSource = NewDimensionSource(MyCube, GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource.DisplayModeEnum.Time, mvarPageTimeDimensions)
        mvarMeasureDimensionSource = NewDimensionSource(MyCube, GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource.DisplayModeEnum.Measures, mvarPageMeasures)
        mvarNamedSetDimensionSource = NewDimensionSource(MyCube, GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource.DisplayModeEnum.NamedSets, mvarPageNamedSets)
        mvarTabDimensionBrowser.SelectedPageIndex = 2
    End Sub

    Private Function NewDimensionSource(ByVal MyCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube, ByVal MyMode As GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource.DisplayModeEnum, ByVal MyPage As SuperTabPage) As CalculatedDimensionSource
        Dim MySource As New CalculatedDimensionSource(MyCube, MyMode, GarroTix.Controls.MSOlap80.AdomdControlBase.DimensionSource.DisplayDepthEnum.StandardDepth)
        MySource.Dock = DockStyle.Fill
        Try
            MySource.ImageList16 = FormMain.MainForm.ImageList16
            MySource.ImageList16Olap = FormMain.MainForm.ImageList16Olap
            MySource.InitialiseControlState()
            MySource.PreparePopupMenu()
        Catch ex As Exception
        End Try
        MyPage.Controls.Add(MySource)
        Return MySource
    End Function

    Public ReadOnly Property TabDimensionBrowser() As SuperTabStandard
        Get
            Return mvarTabDimensionBrowser
        End Get
    End Property

    Public ReadOnly Property StandardDimensionTab() As CalculatedDimensionSource
        Get
            Return mvarStandardDimensionSource
        End Get
    End Property

    Public ReadOnly Property FindReplaceMDXEditor() As FindReplaceMDXEditor
        Get
            If mvarFindReplaceMDXEditor Is Nothing OrElse mvarFindReplaceMDXEditor.IsDisposed Then mvarFindReplaceMDXEditor = New FindReplaceMDXEditor(Me)
            Return mvarFindReplaceMDXEditor
        End Get
    End Property

    Friend Property FindString() As String
        Get
            Return mvarFindString
        End Get
        Set(ByVal value As String)
            mvarFindString = value
        End Set
    End Property

    Friend Property ReplaceString() As String
        Get
            Return mvarReplaceString
        End Get
        Set(ByVal value As String)
            mvarReplaceString = value
        End Set
    End Property

#Region "Main form state"

    ''' <summary>
    ''' The main form's menus and ribbon follow the editor's undo, selection and text state.
    ''' </summary>
    Private Sub SetMainFormMenus()
        If FormMain.MainForm Is Nothing Then Exit Sub
        FormMain.MainForm.InitialiseMenuState()
    End Sub

    Public Function IsUndoEnabled() As Boolean
        Return MdxQueryEditor.Document.UndoStack.CanUndo
    End Function

    Public Function IsRedoEnabled() As Boolean
        Return MdxQueryEditor.Document.UndoStack.CanRedo
    End Function

    Public Function IsCutEnabled() As Boolean
        Return MdxQueryEditor.SelectedText.Length > 0
    End Function

    Public Function IsCopyEnabled() As Boolean
        Return MdxQueryEditor.SelectedText.Length > 0
    End Function

    Public Function IsPasteEnabled() As Boolean
        Return Clipboard.ContainsText() OrElse mvarClipBoardFile <> ""
    End Function

    Public Property EnableFolding() As Boolean
        Get
            Return MdxQueryEditor.EnableFolding
        End Get
        Set(ByVal value As Boolean)
            MdxQueryEditor.EnableFolding = value
        End Set
    End Property

    Public Property EnableIntellisense() As Boolean
        Get
            Return intelEnabled
        End Get
        Set(ByVal value As Boolean)
            intelEnabled = value
            If Not value Then ResetBufereStopIntelisense()
        End Set
    End Property

    Public Property AutoCheckSyntax() As Boolean
        Get
            Return isAutoCheckSyntax
        End Get
        Set(ByVal value As Boolean)
            isAutoCheckSyntax = value
        End Set
    End Property

#End Region

#Region "Batches and drill-through"

    ''' <summary>
    ''' The word that separates the statements of a batch in the editor, each on a line of its own.
    ''' </summary>
    Public ReadOnly Property BatchJobSeparatorInEditor() As String
        Get
            Return BatchJobSeparator
        End Get
    End Property

    ''' <summary>
    ''' True when the statement to run (the selection, or else the whole text) is a DRILLTHROUGH.
    ''' </summary>
    Public ReadOnly Property IsDrill() As Boolean
        Get
            Return DrillStatement().ToUpper().StartsWith("DRILLTHROUGH")
        End Get
    End Property

    Private Function DrillStatement() As String
        If MdxQueryEditor.SelectedText <> "" Then Return MdxQueryEditor.SelectedText.Trim()
        Return MdxQueryEditor.MdxCommand.Trim()
    End Function

    ''' <summary>
    ''' Runs the DRILLTHROUGH statement on the editor's cube and shows its rows in a drill-through
    ''' document.
    ''' </summary>
    Public Sub ShowDrilResult(ByVal IsItFromOutside As Boolean)
        If mvarQueryEditor Is Nothing Then Exit Sub
        Dim MyAction As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action(mvarQueryEditor.Cube, DrillStatement())
        MyAction.Name = "Drill Through..."
        MyAction.Caption = MyAction.Name
        MyAction.Type = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ActionTypeEnum.DrillThrough
        FormMain.MainForm.RunDrillThrough(MyAction, mvarQueryEditor, IsItFromOutside)
    End Sub

#End Region

#Region "Syntax check"

    ''' <summary>
    ''' Counts the brackets of the query and lists each kind that does not pair up in the error
    ''' list, with the line and column (from 1) of the bracket left without its partner;
    ''' MyShowResult also tells the user the outcome when everything pairs up. The batch
    ''' statement at the caret is found first, for the WITH commands that follow a check.
    ''' </summary>
    Private Sub CheckSyntax(ByVal MyShowResult As Boolean)
        FindBatchPart()
        Dim Counts() As String = MdxQueryEditor.zagrade().Split(";"c)
        Dim Names() As String = {"( )", "{ }", "[ ]"}
        Dim Problems As String = ""
        lvErrors.Items.Clear()
        For Pair As Integer = 0 To 2
            Dim OpenCount As Integer = Integer.Parse(Counts(Pair * 2))
            Dim CloseCount As Integer = Integer.Parse(Counts(Pair * 2 + 1))
            If OpenCount <> CloseCount Then
                Dim Item As New ListViewItem(Names(Pair) & " " & OpenCount.ToString() & " / " & CloseCount.ToString())
                Dim Where As Point = MdxQueryEditor.Document.OffsetToPosition(UnpairedBracketAt(MdxQueryEditor.Text, Names(Pair)(0), Names(Pair)(2)))
                Item.SubItems.Add((Where.Y + 1).ToString())
                Item.SubItems.Add((Where.X + 1).ToString())
                If Pair = 2 Then
                    Item.SubItems.Add("Possible problem")
                Else
                    Item.SubItems.Add("Not OK")
                End If
                lvErrors.Items.Add(Item)
                Problems &= Item.Text & vbCrLf
            End If
        Next
        If lvErrors.Items.Count > 0 Then
            ' Mono's tab control takes the focus when its page changes; the check runs as the user
            ' types, so the text area keeps the keyboard.
            Dim Typing As Boolean = MdxQueryEditor.ActiveTextAreaControl.TextArea.Focused
            tabResults.SelectedTab = tpErrors
            If Typing Then MdxQueryEditor.ActiveTextAreaControl.TextArea.Focus()
            If MyShowResult Then MessageBox.Show(Problems, My.Resources.CubePlayerLocalization.Z00032_CHECK_SYNTAX, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf MyShowResult Then
            MessageBox.Show("OK", My.Resources.CubePlayerLocalization.Z00032_CHECK_SYNTAX, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The offset of the first closing bracket with no opening one before it, else of the last
    ''' opening bracket left unclosed.
    ''' </summary>
    Private Shared Function UnpairedBracketAt(ByVal MyText As String, ByVal MyOpen As Char, ByVal MyClose As Char) As Integer
        Dim Opened As New Stack(Of Integer)
        For At As Integer = 0 To MyText.Length - 1
            If MyText(At) = MyOpen Then
                Opened.Push(At)
            ElseIf MyText(At) = MyClose Then
                If Opened.Count = 0 Then Return At
                Opened.Pop()
            End If
        Next
        If Opened.Count > 0 Then Return Opened.Peek()
        Return 0
    End Function

    ''' <summary>
    ''' Splits the editor's text into the statements of its batch (the lines that hold only the
    ''' batch separator divide them) and takes the one at the caret as the part that the WITH
    ''' commands edit: MDXArrayPublic, MDXindex, MDXdio and DoWeHaveCPGOSeparator.
    ''' </summary>
    Private Sub FindBatchPart()
        Dim MyText As String = MdxQueryEditor.Text
        Dim Caret As Integer = MdxQueryEditor.ActiveTextAreaControl.Caret.Offset
        Dim Parts As New List(Of String)
        Dim Start As Integer = 0
        MDXindex = 0
        For Each Separator As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(MyText, "^[ \t]*" & System.Text.RegularExpressions.Regex.Escape(BatchJobSeparator) & "[ \t]*\r?$", System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            Parts.Add(MyText.Substring(Start, Separator.Index - Start))
            If Caret >= Separator.Index + Separator.Length Then MDXindex = Parts.Count
            Start = Separator.Index + Separator.Length
        Next
        Parts.Add(MyText.Substring(Start))
        MDXArrayPublic = Parts.ToArray()
        DoWeHaveCPGOSeparator = Parts.Count > 1
        MDXdio = MDXArrayPublic(MDXindex)
    End Sub

#End Region

#Region "WITH clause"

    ''' <summary>
    ''' Puts a member definition at the end of the query's WITH clause, opening one when the
    ''' query has none. A query without SELECT throws, and the caller keeps its old text.
    ''' </summary>
    Private Function AddWithMember(ByVal MyMdx As String, ByVal MyDefinition As String) As String
        Dim SelectAt As Integer = System.Text.RegularExpressions.Regex.Match(MyMdx, "\bSELECT\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Index
        If Not System.Text.RegularExpressions.Regex.IsMatch(MyMdx, "\bSELECT\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
            Throw New ArgumentException("The MDX has no SELECT.")
        End If
        Dim Head As String = MyMdx.Substring(0, SelectAt)
        If Not Head.Trim().ToUpper().StartsWith("WITH") Then Head = Head & "WITH"
        Return Head.TrimEnd() & vbCrLf & MyDefinition.Trim() & vbCrLf & MyMdx.Substring(SelectAt)
    End Function

    Private Function AddWithSet(ByVal MyMdx As String, ByVal MyDefinition As String) As String
        Return AddWithMember(MyMdx, MyDefinition)
    End Function

#End Region

#Region "Drag and drop"

    Private Sub DropItemOnEditor(ByVal MyDataObject As Object)
        If MyDataObject Is Nothing Then Exit Sub
        Dim MyMDX As String = ""
        Select Case MyDataObject.GetType
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                MyMDX = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).UniqueName
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                MyMDX = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                MyMDX = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).UniqueName
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                MyMDX = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                MyMDX = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).UniqueName
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery)
                MyMDX = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery).MdxCommand
            Case GetType(String)
                MyMDX = CStr(MyDataObject)
            Case Else
                Exit Sub
        End Select
        If MyMDX <> "" Then MdxQueryEditor.ActiveTextAreaControl.TextArea.InsertString(MyMDX)
    End Sub

    Private Sub OnSecondaryTextAreaMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        OnActiveTextAreaMouseDown(sender, e)
    End Sub

#End Region

#Region "Intellisense helpers"

    ''' <summary>The caret offset; the previous one stays in TrenutniOffsetOld.</summary>
    Private Property TrenutniCuretOffset() As Integer
        Get
            Return TrenutniOffset
        End Get
        Set(ByVal value As Integer)
            TrenutniOffset = value
        End Set
    End Property

    ''' <summary>
    ''' True while the caret stands inside a complete bracketed name: the nearest bracket on its
    ''' left opens one and the nearest on its right closes it.
    ''' </summary>
    Private ReadOnly Property IsCursorInBracket() As Boolean
        Get
            If TekstL Is Nothing OrElse TekstD Is Nothing Then Return False
            If Not ProvjeriUglateBool(TekstL) Then Return False
            For Each Character As Char In TekstD.Replace("]]", "||")
                If Character = "]"c Then Return True
                If Character = "["c Then Return False
            Next
            Return False
        End Get
    End Property

    ''' <summary>Closes the suggestion list and empties its buffers.</summary>
    Private Sub ResetBufereStopIntelisense()
        If IntelliSenseForm Is Nothing Then Exit Sub
        IntelliSenseForm.IsProcessing = False
        IntelliSenseForm.TextBuffer = ""
        IntelliSenseForm.TextBackBuffer = ""
    End Sub

    ''' <summary>The text read backwards from the caret, turned the right way round.</summary>
    Private Function ZrcalniString(ByVal MyText As String) As String
        Dim Characters() As Char = MyText.ToCharArray()
        Array.Reverse(Characters)
        Return New String(Characters)
    End Function

    ''' <summary>
    ''' Shows the list in MyMode with MyBuffer typed so far; MySilent only sets the list up.
    ''' </summary>
    Private Function OfferList(ByVal MyMode As FunctionMode, ByVal MyBuffer As String, ByVal MySilent As Boolean) As Boolean
        If IntelliSenseForm Is Nothing Then Return False
        IntelliSenseForm.FunctionMode = MyMode
        IntelliSenseForm.TextBuffer = MyBuffer
        IntelliSenseForm.ChooseTyped(MyBuffer)
        If Not MySilent Then IntelliSenseForm.IsProcessing = True
        Return True
    End Function

    ''' <summary>
    ''' The editor's keys for the suggestion list: Ctrl+Space opens it as the caret last set it
    ''' up; while it is open, Up, Down, Enter, Tab and Escape go to the list, not the text.
    ''' </summary>
    Private Sub OnActiveTextAreaKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If IntelliSenseForm Is Nothing Then Exit Sub
        If e.Control AndAlso e.KeyCode = Keys.Space Then
            IntelliSenseForm.point = MdxQueryEditor.ActiveTextAreaControl.Caret.ScreenPosition
            IntelliSenseForm.IsProcessing = True
        ElseIf IntelliSenseForm.Visible AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab OrElse e.KeyCode = Keys.Escape) Then
            IntelliSenseForm.OnEditorKey(e.KeyCode)
        Else
            Exit Sub
        End If
        e.SuppressKeyPress = True
    End Sub

    Private Shared Function AnyStartsWith(ByVal MyNames As IEnumerable(Of String), ByVal MyBuffer As String) As Boolean
        If MyNames Is Nothing Then Return False
        For Each Name As String In MyNames
            If Name.StartsWith(MyBuffer, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Looks MyBuffer up in the MDX function list ("mdxF") or the element function list ("elementF").</summary>
    Private Function TraziKrozListu(ByVal MyBuffer As String, ByVal MyList As String, Optional ByVal MySilent As Boolean = False) As Boolean
        If IntelliSenseForm Is Nothing Then Return False
        If MyList = "mdxF" Then
            If Not AnyStartsWith(IntelliSenseForm.mdxF, MyBuffer) Then Return False
            Return OfferList(FunctionMode.MdxFunctions, MyBuffer, MySilent)
        End If
        If Not AnyStartsWith(IntelliSenseForm.elementF, MyBuffer) Then Return False
        Return OfferList(FunctionMode.ElementFunctions, MyBuffer, MySilent)
    End Function

    Private Function TraziKrozListuTiho(ByVal MyBuffer As String, ByVal MyList As String) As Boolean
        Return TraziKrozListu(MyBuffer, MyList, True)
    End Function

    ''' <summary>After "[Measures]." the list offers the measures.</summary>
    Private Function SamoMEASURE(ByVal MyBuffer As String, Optional ByVal MySilent As Boolean = False) As Boolean
        If IntelliSenseForm Is Nothing OrElse IntelliSenseForm.measures Is Nothing Then Return False
        Return OfferList(FunctionMode.Measures, MyBuffer, MySilent)
    End Function

    Private Function SamoMEASURETiho(ByVal MyBuffer As String) As Boolean
        Return SamoMEASURE(MyBuffer, True)
    End Function

    Private Function TraziKrozMjere(ByVal MyBuffer As String, Optional ByVal MySilent As Boolean = False) As Boolean
        If IntelliSenseForm Is Nothing OrElse IntelliSenseForm.measures Is Nothing Then Return False
        If Not AnyStartsWith(IntelliSenseForm.measures.Keys, MyBuffer) Then Return False
        Return OfferList(FunctionMode.Measures, MyBuffer, MySilent)
    End Function

    Private Function TraziKrozMjereTiho(ByVal MyBuffer As String) As Boolean
        Return TraziKrozMjere(MyBuffer, True)
    End Function

    Private Function TraziKrozKalkuliraneMjere(ByVal MyBuffer As String, Optional ByVal MySilent As Boolean = False) As Boolean
        If IntelliSenseForm Is Nothing OrElse IntelliSenseForm.calculatedMeasures Is Nothing Then Return False
        If Not AnyStartsWith(IntelliSenseForm.calculatedMeasures.Keys, MyBuffer) Then Return False
        Return OfferList(FunctionMode.Measures, MyBuffer, MySilent)
    End Function

    Private Function TraziKrozKalkuliraneMjereTiho(ByVal MyBuffer As String) As Boolean
        Return TraziKrozKalkuliraneMjere(MyBuffer, True)
    End Function

    ''' <summary>
    ''' A measure found under "[Measures].[name]" was typed as the bare name: both buffers hold
    ''' what was typed, so the choice replaces only that.
    ''' </summary>
    Private Sub BufferAndBackBufferIspravi(ByVal MyTyped As String)
        If IntelliSenseForm Is Nothing Then Exit Sub
        IntelliSenseForm.TextBuffer = MyTyped
        IntelliSenseForm.TextBackBuffer = MyTyped
    End Sub

    ''' <summary>
    ''' After a dot the list goes on from what stands before it: after "[Measures]" the measures,
    ''' which replace the "[Measures]." typed; after the element last found or chosen, its children,
    ''' which the lookup and the choice have listed; else the element functions.
    ''' </summary>
    Private Function PostaviElementF(ByVal MyBuffer As String) As Boolean
        If MyBuffer = "." Then MyBuffer = ""
        If TekstLijevo.EndsWith("[Measures].", StringComparison.OrdinalIgnoreCase) Then Return SamoMEASURE("[Measures].")
        Dim Element As VezanaLista = IntelliSenseForm.lastElement
        If Element IsNot Nothing AndAlso TekstLijevo.EndsWith(Element.Kljuè & ".", StringComparison.OrdinalIgnoreCase) Then
            IntelliSenseForm.FunctionMode = FunctionMode.Elements
            IntelliSenseForm.PopulateElements(Element)
            Return OfferList(FunctionMode.Elements, MyBuffer, False)
        End If
        Return OfferList(FunctionMode.ElementFunctions, MyBuffer, False)
    End Function

#End Region

End Class
End Namespace
