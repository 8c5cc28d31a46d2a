' A dashboard viewer window built on a base query-dashboard form. The constructor passes the
' dashboard to the base form and takes edition and version values, image lists, language and title
' colours from the main form. It then builds the panel context menu items and docks a parameter
' strip across the top; clicks on that strip's buttons are sent by parameter name to
' ExecuteLinkedParameters. On disposal it walks every smart panel group and panel, unhooks
' handlers, and disposes hosted dashboard data sources. It then disposes the groups, the main
' panel group, the designer components and the base form, and finally forces a collection of the
' form's own GC generation.
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormQueryDashboardSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
    Implements GarroTix.Utility.Documents.ISavableDocument

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Panel cleanup runs only on an explicit Dispose, not from a finalizer, because it touches
        ' other managed objects.
        If disposing Then
            ' Any exception during panel cleanup is swallowed, so the designer components and the
            ' base form are still disposed.
            Try
                ' The count check skips Clear when the tab page menu is already empty.
                If Not (TabPagePopupMenu.Items Is Nothing) AndAlso TabPagePopupMenu.Items.Count > 0 Then
                    TabPagePopupMenu.Items.Clear()
                End If
                ' AndAlso short-circuits each check, so a form whose main panel group or group
                ' collection was never created skips all panel cleanup.
                If Not (MainPanelGroup Is Nothing) AndAlso Not (MainPanelGroup.SmartPanelGroups Is Nothing) AndAlso MainPanelGroup.SmartPanelGroups.Count > 0 Then
                    'Cleanup all the smart panels documents
                    Dim objSmartPanelGroup As GarroTix.Controls.SmartPanel.SmartPanelViewer
                    ' Two passes are made over the groups: this one releases each panel's data
                    ' source and handlers, and the loop below disposes the groups themselves.
                    For Each objSmartPanelGroup In MainPanelGroup.SmartPanelGroups
                        'Cleanup the the smart panels
                        If objSmartPanelGroup.SmartPanels.Count > 0 Then
                            'Cleanup the smart panels
                            Dim objSmartPanel As GarroTix.Controls.SmartPanel.SmartPanel
                            For Each objSmartPanel In objSmartPanelGroup.SmartPanels
                                'For each smart panel get the datasource and dispose it
                                If objSmartPanel.Controls.Count > 0 Then
                                    ' Only a panel's first control is checked, and Is demands the
                                    ' exact type, so a subclass of the data source is not disposed
                                    ' here.
                                    If objSmartPanel.Controls(0).GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                        Dim dsDashBoard As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource
                                        dsDashBoard = CType(objSmartPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                                        ' The PropertyChanged handler is removed before Dispose,
                                        ' so the form gets no callbacks from a data source that is
                                        ' being torn down.
                                        RemoveHandler dsDashBoard.PropertyChanged, AddressOf OnQueryDocumentDataSource
                                        If Not dsDashBoard Is Nothing Then
                                            dsDashBoard.Dispose()
                                            dsDashBoard = Nothing
                                        End If
                                    End If
                                End If
                                ' Drag handlers are removed from every panel, whether or not it
                                ' held a data source.
                                RemoveHandler objSmartPanel.DragDrop, AddressOf OnSmartDragDrop
                                RemoveHandler objSmartPanel.DragOver, AddressOf OnSmartDragOver
                            Next
                        End If
                    Next
                    ' Groups are disposed only after all of their panels have been released in the
                    ' pass above.
                    For Each objSmartPanelGroup In MainPanelGroup.SmartPanelGroups
                        objSmartPanelGroup.Dispose()
                    Next
                    MainPanelGroup.Dispose()
                End If
            Catch e As Exception

            End Try
            ' The designer container owns TabPagePopupMenu, which was created with Me.components,
            ' so disposing the container also disposes that menu.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base Dispose runs for both disposing and finalizer calls.
        MyBase.Dispose(disposing)

        Try
            ' GC.GetGeneration returns 0 for a young object. Only a form that has survived to
            ' generation 1 or 2 triggers GC.Collect(n), which collects generations 0 through n;
            ' for example, generation 2 collects all three.
            Dim nGeneration As Integer = GC.GetGeneration(Me)
            If nGeneration > 0 Then
                GC.Collect(nGeneration)
            End If
        Catch ex As Exception
            ' Ignore
        End Try

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TabPagePopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuNewWindow = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeperator10 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuRename = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuClose = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAll = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAllExceptMe = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPagePopupMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanelGroup
        '
        Me.MainPanelGroup.SplitterbarSize = 4
        '
        'TabPagePopupMenu
        '
        Me.TabPagePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNewWindow, Me.ToolStripMenuItem9, Me.MenuEdit, Me.MenuSeperator10, Me.MenuRename, Me.ToolStripSeparator2, Me.MenuClose, Me.MenuCloseAll, Me.MenuCloseAllExceptMe})
        Me.TabPagePopupMenu.Name = "PopupMenu"
        Me.TabPagePopupMenu.Size = New System.Drawing.Size(167, 154)
        '
        'MenuNewWindow
        '
        Me.MenuNewWindow.Name = "MenuNewWindow"
        Me.MenuNewWindow.Size = New System.Drawing.Size(166, 22)
        Me.MenuNewWindow.Text = "New Window"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(163, 6)
        '
        'MenuEdit
        '
        Me.MenuEdit.Name = "MenuEdit"
        Me.MenuEdit.Size = New System.Drawing.Size(166, 22)
        Me.MenuEdit.Text = "Edit..."
        '
        'MenuSeperator10
        '
        Me.MenuSeperator10.Name = "MenuSeperator10"
        Me.MenuSeperator10.Size = New System.Drawing.Size(163, 6)
        '
        'MenuRename
        '
        Me.MenuRename.Name = "MenuRename"
        Me.MenuRename.Size = New System.Drawing.Size(166, 22)
        Me.MenuRename.Text = "Rename..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(163, 6)
        '
        'MenuClose
        '
        Me.MenuClose.Name = "MenuClose"
        Me.MenuClose.Size = New System.Drawing.Size(166, 22)
        Me.MenuClose.Text = "Close"
        '
        'MenuCloseAll
        '
        Me.MenuCloseAll.Name = "MenuCloseAll"
        Me.MenuCloseAll.Size = New System.Drawing.Size(166, 22)
        Me.MenuCloseAll.Text = "Close All"
        '
        'MenuCloseAllExceptMe
        '
        Me.MenuCloseAllExceptMe.Name = "MenuCloseAllExceptMe"
        Me.MenuCloseAllExceptMe.Size = New System.Drawing.Size(166, 22)
        Me.MenuCloseAllExceptMe.Text = "Close All But This"
        '
        'FormQueryDashboardSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(491, 448)
        Me.Name = "FormQueryDashboardSource"
        Me.Text = "CubePlayer"
        Me.Controls.SetChildIndex(Me.MainPanelGroup, 0)
        CType(Me.MainPanelGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPagePopupMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' The designer builds this menu, and the constructor hands it to TabPageContextMenuStrip as
    ''' the tab page menu.
    ''' </summary>
    Friend WithEvents TabPagePopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuNewWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeperator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAllExceptMe As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Becomes True only after the parameter strip has been parented, docked and sized in the
    ''' constructor.
    ''' </summary>
    Private paramDisplaySet As Boolean = False
    ''' <summary>
    ''' The strip is created by the field initializer, before the constructor body runs.
    ''' </summary>
    Private WithEvents paramDisplay As New ParamDisplay

    ''' <summary>
    ''' The dashboard goes to the base constructor first. InitializeComponent runs only after the
    ''' edition and version fields are set.
    ''' </summary>
    Public Sub New(ByRef MyQueryDashBoard As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard)
        MyBase.New(MyQueryDashBoard)
        ' CPEditionSet and CPDBEdition both receive the main form's PrEdition value.
        CPEditionSet = FormMain.MainForm.PrEdition
        CPDBEdition = FormMain.MainForm.PrEdition
        CPDBVersion = FormMain.MainForm.ProductVer
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Assign icon from main form to the cube player viewer
        Try
            ' If the main form cannot supply the icon, the exception is ignored and the form keeps
            ' its default icon.
            Icon = FormMain.MainForm.GetDashboardIcon
        Catch ex As System.Exception
            'Icon was not setup
        End Try

        'Get reference to the globle imagelist
        ImageList16 = FormMain.MainForm.ImageList16
        ImageList16Olap = FormMain.MainForm.ImageList16Olap
        ImageList16KPI = FormMain.MainForm.ImageList16KPI
        ImageList32KPI = FormMain.MainForm.ImageList32KPI

        'First create the context menu
        mvarMenuCopy = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_COPY_PANEL)
        mvarMenuPaste = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_PASTE_PANEL)
        mvarMenuPasteMember = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_PASTE_MEMBER)
        mvarMenuPasteSpecial = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_PASTE_SPECIAL)
        ' Images are fetched by index from the main form's shared list, so that list must hold at
        ' least as many images as the highest index used here.
        mvarMenuCopy.Image = FormMain.MainForm.ImageList16.Images(24)
        mvarMenuPaste.Image = FormMain.MainForm.ImageList16.Images(25)
        mvarMenuPasteMember.Image = FormMain.MainForm.ImageList16.Images(25)
        mvarMenuPasteSpecial.Image = FormMain.MainForm.ImageList16.Images(25)

        'create additional submenus
        mvarMenuPasteSpecialComplete = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ISOLATE)
        mvarMenuPasteSpecialColumn = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_COLUMN)
        mvarMenuPasteSpecialRow = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ROW)
        mvarMenuPasteSpecialFilter = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_FILTER)
        mvarMenuPasteSpecialComplete.Image = FormMain.MainForm.ImageList16.Images(162)
        ' These three lines read the form's own ImageList16, so they depend on it being assigned
        ' from the main form above.
        mvarMenuPasteSpecialRow.Image = ImageList16.Images(9)
        mvarMenuPasteSpecialColumn.Image = ImageList16.Images(10)
        mvarMenuPasteSpecialFilter.Image = ImageList16.Images(11)

        ' The Paste Member submenu order is isolate, a separator, then column, row and filter.
        mvarMenuPasteMember.DropDownItems.Add(mvarMenuPasteSpecialComplete)
        mvarMenuPasteMember.DropDownItems.Add(New ToolStripSeparator())
        mvarMenuPasteMember.DropDownItems.Add(mvarMenuPasteSpecialColumn)
        mvarMenuPasteMember.DropDownItems.Add(mvarMenuPasteSpecialRow)
        mvarMenuPasteMember.DropDownItems.Add(mvarMenuPasteSpecialFilter)

        ' These captions are literal English text, unlike the localized resource strings above.
        mvarMenuGrid = New ToolStripMenuItem("Table")
        mvarMenuGraph = New ToolStripMenuItem("Graph2D")
        mvarMenuRefresh = New ToolStripMenuItem("Refresh")
        mvarMenuProperties = New ToolStripMenuItem("Properties")

        'set images to menu items
        mvarMenuGrid.Image = FormMain.MainForm.ImageList16.Images(46)
        mvarMenuGraph.Image = FormMain.MainForm.ImageList16.Images(57)
        mvarMenuRefresh.Image = FormMain.MainForm.ImageList16.Images(29)
        mvarMenuProperties.Image = FormMain.MainForm.ImageList16.Images(30)

        'new 2 pop up menu items with images
        'New window menu item
        mvarMenuNewWindow = New ToolStripMenuItem("New Window")
        mvarMenuAddToDocument = New ToolStripMenuItem("Add to document Generator")
        mvarMenuAddToStaticReport = New ToolStripMenuItem("Add to static report Generator")

        mvarMenuExportToExcel = New ToolStripMenuItem("Export to excel...")

        mvarMenuUnion = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_AS_UNION)
        mvarMenuIntersect = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_AS_INTERSECT)
        mvarMenuDifference = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_AS_DIFFERENCE)
        mvarMenuUnion.Image = FormMain.MainForm.ImageList16.Images(183)
        mvarMenuIntersect.Image = FormMain.MainForm.ImageList16.Images(182)
        mvarMenuDifference.Image = FormMain.MainForm.ImageList16.Images(181)

        mvarMenuNewWindow.Image = FormMain.MainForm.ImageList16.Images(133)
        mvarMenuAddToDocument.Image = FormMain.MainForm.ImageList16.Images(151)
        mvarMenuAddToStaticReport.Image = FormMain.MainForm.ImageList16.Images(152)
        mvarMenuExportToExcel.Image = FormMain.MainForm.ImageList16.Images(115)

        ' The Properties item is created but starts hidden.
        mvarMenuProperties.Visible = False

        Me.SelectedLanguage = FormMain.MainForm.SelectedLanguage

        'Title color
        Me.TitleStartColor1 = Color.FromArgb(59, 128, 237)
        Me.TitleStartColor2 = Color.FromArgb(49, 106, 197)
        Me.TitleForeColor = Color.Black

        'Active Title color
        Me.ActiveTitleStartColor1 = Color.FromArgb(59, 128, 237)
        Me.ActiveTitleStartColor2 = Color.FromArgb(49, 106, 197)
        Me.ActiveTitleForeColor = Color.White
        ' Runs after the language and the title colours are set.
        InitailiseControlState()

        Me.KeyPreview = True
        ' The designer-built menu becomes the context menu for the tab pages.
        TabPageContextMenuStrip = TabPagePopupMenu

        'Add the new panel here
        paramDisplay.Parent = Me
        ' Docking to the top takes over the position and width, so the location and width set here
        ' are superseded by the dock.
        paramDisplay.Location = Me.Location
        paramDisplay.Size = New Size(Me.Size.Width, 100)
        paramDisplay.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
        paramDisplay.Dock = DockStyle.Top
        Me.Controls.Add(paramDisplay)
        paramDisplay.Width = Me.Width
        paramDisplaySet = True
        ' The height is applied last, after the strip has a parent, a dock and a width.
        paramDisplay.Height = paramDisplay.GetExpectedHeight
        ' The handler is attached only once the strip is fully set up.
        AddHandler paramDisplay.ParamButtonClicked, AddressOf Me.OnParamButtonClick
    End Sub

    ''' <summary>
    ''' Backing field for CPIsMaster; a new viewer starts as not master.
    ''' </summary>
    Private bIsMaster As Boolean = False

    Public Property CPIsMaster() As Boolean
        Get
            Return bIsMaster
        End Get
        Set(ByVal Value As Boolean)
            bIsMaster = Value
        End Set
    End Property

    ''' <summary>
    ''' A public field that CPEditionSet also reads and writes, so both reach the same value.
    ''' </summary>
    Public CPEdition As String
    Private CPDBEdition As String = ""
    Private CPDBVersion As String = ""
    Private LastExcelLocationToSave As String = ""
    Private mvarCPInternalPanels As CPInternalPanels

    Public Property CPEditionSet() As String
        Get
            Return CPEdition
        End Get

        Set(ByVal value As String)
            CPEdition = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards the clicked parameter's name unchanged to ExecuteLinkedParameters.
    ''' </summary>
    Private Sub OnParamButtonClick(ByVal pnameString As String)
        Dim nCount As Integer = 0
        ExecuteLinkedParameters(pnameString)
    End Sub

End Class
End Namespace
