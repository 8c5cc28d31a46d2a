' Hosts an ABC analysis as a dockable document in the main window and passes the analysis
' control's progress events on to the shell's status bar, cursor and chart panels. Building it
' with an ABCAnalysisParameter stores that parameter in Tag and styles the dimension browser tabs
' through InitialiseControls; the same Tag later names printouts. The three print handlers share
' one pattern: check that there is an active document, open a FormQueryPrintSource tab wired to a
' generator delegate, then ask that tab to display its document. The image generator snapshots
' MainPanelViewer into a bitmap and always restores the panel's docking afterwards.
Imports System.ComponentModel
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.BIAnalysis.KPI
Imports GarroTix.Controls.ControlBase.SuperHeaderType

Imports GarroTix.Controls.Common.SmartFileDialog
Imports C1.Win.C1Preview
Imports C1.C1Preview

Imports GarroTix.OLAP.Context
Imports GarroTix.OLAP.Context.Design
Imports GarroTix.OLAP.Context.Playground
Imports GarroTix.OLAP.Context.Viewer
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Solutions


Imports GarroTix.DockingManager
Imports GarroTix.ComponentModel

Imports GarroTix.Controls.SmartControls
Imports GarroTix.Controls.SmartPanel

Imports GarroTix.Controls.SmartFileDialog
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.Reporting.WinForms

Imports GarroTix.Utility.Documents

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormABCAnalysisDesigner
    Inherits ABCAnalysisResultSource
    Implements ISavableDocument

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block runs the base Dispose even if clearing the menu or disposing the
        ' components throws, so the form's own teardown is never skipped.
        Try
            If disposing Then
                ' The popup menu items are emptied before the component container is disposed; the
                ' Items check skips the Clear when there is nothing to remove.
                If TabPagePopupMenu.Items IsNot Nothing AndAlso TabPagePopupMenu.Items.Count > 0 Then
                    TabPagePopupMenu.Items.Clear()
                End If
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception

        Finally
            MyBase.Dispose(disposing)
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
        Me.MenuClose = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAll = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAllExceptMe = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPagePopupMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabPagePopupMenu
        '
        Me.TabPagePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuClose, Me.MenuCloseAll, Me.MenuCloseAllExceptMe})
        Me.TabPagePopupMenu.Name = "PopupMenu"
        Me.TabPagePopupMenu.Size = New System.Drawing.Size(167, 92)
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
        'FormABCAnalysisDesigner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(271, 462)
        Me.Name = "FormABCAnalysisDesigner"
        Me.TabText = "FormABCAnalysisDesigner"
        Me.Text = "FormABCAnalysisDesigner"
        Me.Controls.SetChildIndex(Me.MainPanelViewer, 0)
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPagePopupMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Context menu for the document tab; the full constructor hands it to TabPageContextMenuStrip,
    ''' and its three items hold Close, Close All and Close All But This.
    ''' </summary>
    Friend WithEvents TabPagePopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAllExceptMe As System.Windows.Forms.ToolStripMenuItem

#Region "Declarations"

    Private mvarSolution As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution

    ''' <summary>
    ''' Tab key restored for the saved document; it starts as "RTHome" until LastTab is set.
    ''' </summary>
    Private mvarLastTab As String = "RTHome"
#End Region

#Region "Constructors"

    ''' <summary>
    ''' The parameterless constructor only sets the icon and shared image lists; it does not set
    ''' Tag, the language or the tab pages, so the print titles fall back to plain "PP".
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' If the main form cannot supply the ABC icon, the form keeps its default icon and
        ' construction continues.
        Try
            Me.Icon = FormMain.MainForm.GetABCAnalysisIcon()
        Catch ex As Exception

        End Try

        Me.ImageList16 = FormMain.MainForm.ImageList16
        Me.ImageList16Olap = FormMain.MainForm.ImageList16Olap

    End Sub

    ''' <summary>
    ''' The parameter goes to the base constructor first and is also kept in Tag, which the print
    ''' handlers read for titles and document info.
    ''' </summary>
    Public Sub New(ByRef MyItem As ABCAnalysisParameter)
        MyBase.New(MyItem)
        InitializeComponent()

        Try
            Me.Icon = FormMain.MainForm.GetABCAnalysisIcon()
        Catch ex As Exception

        End Try

        Me.ImageList16 = FormMain.MainForm.ImageList16
        Me.ImageList16Olap = FormMain.MainForm.ImageList16Olap

        Me.Tag = MyItem

        Me.SelectedLanguage = FormMain.MainForm.SelectedLanguage

        ' Runs the style setup after the language is set; the image indices below only make sense
        ' once mvarTabDimensionBrowser uses the main form's ImageList16.
        InitialiseControls()


        ' The indices 121 to 123 and 165 point into FormMain's shared 16-pixel image list, and the
        ' titles and tooltips come from the localisation resources; any failure in this block is
        ' caught, so the context menu below is still attached.
        Try
            mvarTabDimensionBrowser.ImageList = FormMain.MainForm.ImageList16

            mvarPageMeasures.ImageIndex = 123
            mvarPageTimeDimensions.ImageIndex = 122
            mvarPageStandardDimensions.ImageIndex = 121

            mvarPageSimulation.ImageIndex = 165

            mvarPageMeasures.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
            mvarPageTimeDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
            mvarPageStandardDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION
            mvarPageSimulation.Title = My.Resources.CubePlayerLocalization.ELEMENT_SIMULATION

            mvarPageMeasures.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
            mvarPageTimeDimensions.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
            mvarPageStandardDimensions.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION
            mvarPageSimulation.ToolTip = My.Resources.CubePlayerLocalization.ELEMENT_SIMULATION
        Catch ex As Exception

        End Try

        Me.TabPageContextMenuStrip = TabPagePopupMenu

    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Implements ISavableDocument.LastTab as a plain store over mvarLastTab with no validation, so
    ''' any string, including an empty one, is kept as given.
    ''' </summary>
    Public Property LastTab() As String Implements Utility.Documents.ISavableDocument.LastTab
        Get
            Return mvarLastTab
        End Get
        Set(ByVal Value As String)
            mvarLastTab = Value
        End Set
    End Property
#End Region

    '---------------------------------------------------------------------------------------
    ' Procedure : InitialiseControls
    ' Purpose   : To construct the base objects.
    ' Date      : 13/06/2007
    '---------------------------------------------------------------------------------------
    Protected Overrides Sub InitialiseControls()
        ' The base setup runs first; if it leaves mvarTabDimensionBrowser unset, no styling is
        ' applied.
        MyBase.InitialiseControls()

        If (mvarTabDimensionBrowser Is Nothing) Then
            Exit Sub
        End If

        ' Maps the main window's ribbon style to a header look and inactive-tab text colour: white
        ' text on the blue style, black on black and silver; any other style keeps the browser's
        ' existing settings.
        Select Case FormMain.MainForm.VisualStyle

            Case C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                mvarTabDimensionBrowser.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ResourceEditor
                mvarTabDimensionBrowser.TextInactiveColor = Color.White

            Case C1.Win.C1Ribbon.VisualStyle.Office2007Black
                mvarTabDimensionBrowser.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.BlueAreaArc
                mvarTabDimensionBrowser.TextInactiveColor = Color.Black

            Case C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                mvarTabDimensionBrowser.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.MSOffice12
                mvarTabDimensionBrowser.TextInactiveColor = Color.Black

        End Select

    End Sub

    '---------------------------------------------------------------------------------------
    ' Procedure : OnABCAnalysisControl
    ' Purpose   : Handle event raised by AbcAnalysisControl
    '---------------------------------------------------------------------------------------
    '
    Protected Overrides Sub OnABCAnalysisControl(ByVal MySender As ABCAnalysisControl, ByVal MyProperty As ABCAnalysisProperty, ByRef MyData As Object)
        ' The base handler runs before the shell is updated, so the base class has handled the
        ' event before the status bar and cursor change.
        MyBase.OnABCAnalysisControl(MySender, MyProperty, MyData)

        ' Each "-ing" state shows a localised status text with a wait cursor and each "-ed" state
        ' clears the text and restores the default cursor, so every start state needs its matching
        ' end state or the wait cursor stays on.
        Select Case MyProperty
            Case ABCAnalysisProperty.Calculated
                FormMain.MainForm.InitialiseMenuState()
            Case ABCAnalysisProperty.Pareto2D
                ' Both branches set IsHidden to False, so the Pareto panel ends up visible
                ' whatever its prior state; the Nothing check covers a main window without that
                ' panel.
                If Not (FormMain.MainForm.DCABCGraph2DPareto Is Nothing) Then
                    If FormMain.MainForm.DCABCGraph2DPareto.IsHidden Then
                        FormMain.MainForm.DCABCGraph2DPareto.IsHidden = False
                    Else
                        FormMain.MainForm.DCABCGraph2DPareto.IsHidden = False

                    End If
                End If
            Case ABCAnalysisProperty.Segments2D
                ' Same as the Pareto case: the segments panel, if it exists, is always left
                ' visible.
                If Not (FormMain.MainForm.DCABCGraph2DSegments Is Nothing) Then
                    If FormMain.MainForm.DCABCGraph2DSegments.IsHidden Then
                        FormMain.MainForm.DCABCGraph2DSegments.IsHidden = False
                    Else
                        FormMain.MainForm.DCABCGraph2DSegments.IsHidden = False

                    End If
                End If
            Case ABCAnalysisProperty.Analysing
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_ANALYSING)
                FormMain.MainForm.Cursor = Cursors.WaitCursor
            Case ABCAnalysisProperty.Analysed
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            Case ABCAnalysisProperty.Executing
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_EXECUTING)
                FormMain.MainForm.Cursor = Cursors.WaitCursor
            Case ABCAnalysisProperty.Executed
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            Case ABCAnalysisProperty.DisplayedData
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
            Case ABCAnalysisProperty.DisplayingData
                FormMain.MainForm.SetPanelStatus(My.Resources.CubePlayerLocalization.STATUS_DISPLAYING)
                FormMain.MainForm.Cursor = Cursors.WaitCursor
            Case ABCAnalysisProperty.DisplayedChart
                FormMain.MainForm.SetPanelStatus("")
                FormMain.MainForm.Cursor = Cursors.Default
        End Select

    End Sub

#Region "Print"
    ''' <summary>
    ''' Opens a print-preview tab whose content is a bitmap snapshot of this analysis' main panel.
    ''' </summary>
    Public Overrides Sub OnPrintPicture(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)

        Dim tmpTitle As String = "PP"
        Dim clonedQuery As FormQueryPrintSource

        ' Nothing is printed unless there is an active document and that document's form carries a
        ' Tag.
        If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        clonedQuery = New FormQueryPrintSource(New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource.PrintProcedureDelegate(AddressOf GeneratePrintDocumentContentsAsImage))

        If Me.Tag IsNot Nothing Then
            ' GetType Is compares exact types, so a Tag of a class derived from
            ' ABCAnalysisParameter does not add its name to the title.
            If Me.Tag.GetType Is GetType(ABCAnalysisParameter) Then
                tmpTitle &= "_" & CType(Me.Tag, ABCAnalysisParameter).Name
            End If
        End If

        ' Titles over 15 characters are cut to 15 plus "...": for a name "RegionalSales" the title
        ' "PP_RegionalSales" has 16 characters and becomes "PP_RegionalSale...", while
        ' "PP_Quarterly" (12) is kept as is.
        If tmpTitle.Length > 15 Then
            clonedQuery.Text = tmpTitle.Substring(0, System.Math.Min(15, tmpTitle.Length)) + "..."
        Else
            clonedQuery.Text = tmpTitle
        End If

        clonedQuery.TabText = clonedQuery.Text

        clonedQuery.DockAreas = DockAreas.Document
        clonedQuery.DockPadding.All = 0
        clonedQuery.CloseButton = True
        clonedQuery.HideOnClose = False
        clonedQuery.DockPanel = FormMain.MainForm.DockingManager

        ' The print tab takes the Tag of whichever document is active, which need not be this
        ' form's Tag.
        clonedQuery.Tag = FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag
        clonedQuery.PanelPane = Me.PanelPane
        ' The tab is docked and shown before DisplayDocument is called on it.
        clonedQuery.Show(FormMain.MainForm.DockingManager)

        clonedQuery.DisplayDocument()

    End Sub
    ''' <summary>
    ''' Builds the landscape preview: document info and title page first, then one image of
    ''' MainPanelViewer scaled to fit the page.
    ''' </summary>
    Private Sub GeneratePrintDocumentContentsAsImage(ByVal MyPrintDocument As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintDocument)
        Try

            With MyPrintDocument
                .PageLayouts.Default.PageSettings.Landscape = True
                ' SetDocumentInfo casts Tag to ABCAnalysisBaseObject without a check, so a Tag of
                ' any other type, or Nothing, throws here and is reported by the Catch block.
                Me.SetDocumentInfo(.DocumentInfo)
                .DefaultUnit = UnitTypeEnum.Twip
                .StartDoc()

                If Me.Tag IsNot Nothing Then
                    ' IsSubclassOf is false for ABCAnalysisBaseObject itself, so only derived
                    ' types override the title set by SetDocumentInfo.
                    If Me.Tag.GetType.IsSubclassOf(GetType(ABCAnalysisBaseObject)) Then
                        .DocumentInfo.Title = CType(Me.Tag, ABCAnalysisBaseObject).Name
                    End If

                End If

                MyPrintDocument.GenerateTitlePage(.DocumentInfo.Title)

                ' The panel is undocked so it can be given an explicit size for the capture; the
                ' Finally block docks it back to Fill.
                Me.MainPanelViewer.Dock = DockStyle.None

                If Me.PanelPane IsNot Nothing Then
                    Me.MainPanelViewer.Left = Me.PanelPane.Left
                    Me.MainPanelViewer.Top = Me.PanelPane.Top

                    ' With a pane, the capture size is the pane size less 5 in each direction, for
                    ' example a 600 by 400 pane gives a 595 by 395 bitmap.
                    Me.MainPanelViewer.Width = Me.PanelPane.Width - 5
                    Me.MainPanelViewer.Height = Me.PanelPane.Height - 5
                Else

                    ' Without a pane, the raw numeric page width and height are truncated to
                    ' integers and used as the panel's size.
                    Me.MainPanelViewer.Width = CInt(.PageLayout.PageSettings.Width.Value)
                    Me.MainPanelViewer.Height = CInt(.PageLayout.PageSettings.Height.Value)
                End If

                Dim objBitmap1 As Bitmap
                Using objGraphics As Graphics = Me.MainPanelViewer.CreateGraphics
                    ' The bitmap takes its resolution from the panel's graphics; the Graphics
                    ' object is only needed for that and is released straight away.
                    objBitmap1 = New Bitmap(Me.MainPanelViewer.Width, Me.MainPanelViewer.Height, objGraphics)
                End Using
                Me.MainPanelViewer.DrawToBitmap(objBitmap1, New System.Drawing.Rectangle(0, 0, Me.MainPanelViewer.Width, Me.MainPanelViewer.Height))

                Dim objImageAlign As New ImageAlign()
                objImageAlign.BestFit = True
                objImageAlign.AlignHorz = ImageAlignHorzEnum.Center
                objImageAlign.KeepAspectRatio = True

                ' BestFit with KeepAspectRatio scales the snapshot into the full block without
                ' distortion, centred horizontally.
                .RenderBlockImage(objBitmap1, "100%", "100%", objImageAlign)

                .EndDoc()
            End With



        Catch ex As Exception
            ' An inner exception's message is appended after "--", so a wrapped error shows both
            ' the outer and the inner text.
            If Not (ex.InnerException Is Nothing) Then
                MessageBox.Show(ex.Message + "--" + ex.InnerException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            Me.MainPanelViewer.Dock = DockStyle.Fill
        End Try
    End Sub


    ''' <summary>
    ''' Fills the preview metadata: title from Tag's Name, author and creator from the solution
    ''' client's user name, creation time set to the current time and an empty comment.
    ''' </summary>
    Private Sub SetDocumentInfo(ByVal MyDocInfo As C1.C1Preview.DocumentInfo)
        With MyDocInfo
            .Title = CType(Me.Tag, ABCAnalysisBaseObject).Name
            .Author = FormMain.MainForm.SolutionClient.UserName
            .Comment = ""
            .CreationTime = Now
            .Creator = FormMain.MainForm.SolutionClient.UserName
        End With
    End Sub

    ''' <summary>
    ''' Prints the analysis panel as an image like OnPrintPicture, but first requires
    ''' ABCAnalysisTree and its ABCAnalysisContainer to exist and also sets the tab's DockState to
    ''' Document.
    ''' </summary>
    Public Overrides Sub OnPrintABCAnalysisControl(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
        Dim tmpTitle As String = "PP"
        Dim clonedQuery As FormQueryPrintSource

        If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        If Me.ABCAnalysisTree Is Nothing Then
            Exit Sub
        End If

        If Me.ABCAnalysisTree.ABCAnalysisContainer Is Nothing Then
            Exit Sub
        End If

        clonedQuery = New FormQueryPrintSource(New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource.PrintProcedureDelegate(AddressOf GeneratePrintDocumentContentsAsImage))

        If Me.Tag IsNot Nothing Then
            If Me.Tag.GetType Is GetType(ABCAnalysisParameter) Then
                tmpTitle &= "_" & CType(Me.Tag, ABCAnalysisParameter).Name
            End If
        End If

        If tmpTitle.Length > 15 Then
            clonedQuery.Text = tmpTitle.Substring(0, System.Math.Min(15, tmpTitle.Length)) + "..."
        Else
            clonedQuery.Text = tmpTitle
        End If

        clonedQuery.TabText = clonedQuery.Text
        clonedQuery.DockAreas = DockAreas.Document
        clonedQuery.DockPadding.All = 0
        clonedQuery.CloseButton = True
        clonedQuery.HideOnClose = False
        clonedQuery.DockPanel = FormMain.MainForm.DockingManager

        clonedQuery.Tag = FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag
        clonedQuery.DockState = DockState.Document
        clonedQuery.PanelPane = Me.PanelPane
        clonedQuery.Show(FormMain.MainForm.DockingManager)
        clonedQuery.DisplayDocument()

    End Sub
    ''' <summary>
    ''' Same tab setup as the other print handlers, but the preview is produced by
    ''' GeneratePrintDocumentContents instead of the bitmap snapshot.
    ''' </summary>
    Public Overrides Sub OnPrintSetup(ByVal MySender As Object, ByVal MyEvent As System.EventArgs)
        Dim tmpTitle As String = "PP"
        Dim clonedQuery As FormQueryPrintSource

        If FormMain.MainForm.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        If FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        clonedQuery = New FormQueryPrintSource(New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextPrintSource.PrintProcedureDelegate(AddressOf GeneratePrintDocumentContents))

        If Me.Tag IsNot Nothing Then
            If Me.Tag.GetType Is GetType(ABCAnalysisParameter) Then
                tmpTitle &= "_" & CType(Me.Tag, ABCAnalysisParameter).Name
            End If
        End If

        If tmpTitle.Length > 15 Then
            clonedQuery.Text = tmpTitle.Substring(0, System.Math.Min(15, tmpTitle.Length)) + "..."
        Else
            clonedQuery.Text = tmpTitle
        End If

        clonedQuery.TabText = clonedQuery.Text
        clonedQuery.DockAreas = DockAreas.Document
        clonedQuery.DockPadding.All = 0
        clonedQuery.CloseButton = True
        clonedQuery.HideOnClose = False
        clonedQuery.DockPanel = FormMain.MainForm.DockingManager
        ' Here PanelPane and Tag are set before DockState, and the tab is shown before
        ' DisplayDocument is called, as in the other handlers.
        clonedQuery.PanelPane = Me.PanelPane
        clonedQuery.Tag = FormMain.MainForm.DockingManager.ActiveDocument.DockHandler.Form.Tag
        clonedQuery.DockState = DockState.Document
        clonedQuery.Show(FormMain.MainForm.DockingManager)

        clonedQuery.DisplayDocument()
    End Sub

#End Region
End Class

End Namespace
