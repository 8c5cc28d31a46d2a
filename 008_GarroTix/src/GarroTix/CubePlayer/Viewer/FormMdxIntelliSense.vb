' A topmost, borderless pop-up suggestion window for an MDX editor, laid out as a tabbed panel.
' The Functions tab holds an owner-drawn, single-column list view, and the Members tab holds an
' element finder set to member search. The FunctionMode property is the switch between suggestion
' kinds: it refills the list through the matching Populate method and adds or removes the Members
' tab. The form's width follows that tab, at 540 with it shown and 270 without it. Callers fill
' lastElement and the lookup lists before changing the mode.
Imports GarroTix.Utility
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.QueryDesigner
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Public Class FormMdxIntelliSense
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' The components container is disposed only on an explicit Dispose call, not during
            ' finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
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
        Me.TabMain = New GarroTix.Controls.ControlBase.SuperTabStandard()
        Me.tabMembers = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.STPFunctions = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.ListViewControl = New System.Windows.Forms.ListView()
        Me.CHName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.elementFinder = New GarroTix.WinForms.ElementFinder()
        Me.tabMembers.SuspendLayout()
        Me.STPFunctions.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabMain
        '
        Me.TabMain.BackColor = System.Drawing.Color.LightBlue
        Me.TabMain.BoldSelected = False
        Me.TabMain.ControlBottomOffset = 0
        Me.TabMain.ControlLeftOffset = 0
        Me.TabMain.ControlRightOffset = 0
        Me.TabMain.ControlTopOffset = 0
        Me.TabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabMain.DrawBorder = True
        Me.TabMain.DrawBorderColor = System.Drawing.Color.LightSteelBlue
        Me.TabMain.DrawSeperator = True
        Me.TabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.TabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.TabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.TabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.TabMain.HideTabs = False
        Me.TabMain.ImageList = Nothing
        Me.TabMain.Location = New System.Drawing.Point(0, 0)
        Me.TabMain.Name = "TabMain"
        Me.TabMain.PositionTop = False
        Me.TabMain.RecordFocus = True
        Me.TabMain.SelectedPageIndex = 1
        Me.TabMain.SelectedTabPage = Me.tabMembers
        Me.TabMain.ShrinkPagesToFit = True
        Me.TabMain.Size = New System.Drawing.Size(536, 223)
        Me.TabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.OneNote
        Me.TabMain.SuperTabPages.Add(Me.STPFunctions)
        Me.TabMain.SuperTabPages.Add(Me.tabMembers)
        Me.TabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabMain.TabIndex = 0
        Me.TabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.XP_2003
        Me.TabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.TabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.TabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'tabMembers
        '
        Me.tabMembers.BackColor = System.Drawing.SystemColors.Control
        Me.tabMembers.BackColor1 = System.Drawing.SystemColors.Control
        Me.tabMembers.BackColor2 = System.Drawing.SystemColors.Control
        Me.tabMembers.Control = Nothing
        Me.tabMembers.Controls.Add(Me.elementFinder)
        Me.tabMembers.DrawBounds = New System.Drawing.Rectangle(59, 200, 53, 23)
        Me.tabMembers.Image = Nothing
        Me.tabMembers.ImageList = Nothing
        Me.tabMembers.Location = New System.Drawing.Point(0, 0)
        Me.tabMembers.Name = "tabMembers"
        Me.tabMembers.Selected = True
        Me.tabMembers.Size = New System.Drawing.Size(534, 198)
        Me.tabMembers.StartFocus = Nothing
        Me.tabMembers.TabIndex = 1
        Me.tabMembers.Title = "Members"
        Me.tabMembers.ToolTip = ""
        '
        'STPFunctions
        '
        Me.STPFunctions.BackColor = System.Drawing.SystemColors.Control
        Me.STPFunctions.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPFunctions.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPFunctions.Control = Nothing
        Me.STPFunctions.Controls.Add(Me.ListViewControl)
        Me.STPFunctions.DrawBounds = New System.Drawing.Rectangle(3, 200, 55, 23)
        Me.STPFunctions.Image = Nothing
        Me.STPFunctions.ImageList = Nothing
        Me.STPFunctions.Location = New System.Drawing.Point(0, 0)
        Me.STPFunctions.Name = "STPFunctions"
        Me.STPFunctions.Selected = False
        Me.STPFunctions.Size = New System.Drawing.Size(534, 198)
        Me.STPFunctions.StartFocus = Nothing
        Me.STPFunctions.TabIndex = 0
        Me.STPFunctions.Title = "Functions"
        Me.STPFunctions.ToolTip = ""
        '
        'ListViewControl
        '
        Me.ListViewControl.BackColor = System.Drawing.SystemColors.Window
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.HideSelection = False
        Me.ListViewControl.Location = New System.Drawing.Point(0, 0)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.OwnerDraw = True
        Me.ListViewControl.Size = New System.Drawing.Size(534, 198)
        Me.ListViewControl.TabIndex = 0
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHName
        '
        Me.CHName.Text = "Name"
        '
        'elementFinder
        '
        Me.elementFinder.AllowedViews = GarroTix.WinForms.ElementFinderAllowedViews.CubeDimension Or GarroTix.WinForms.ElementFinderAllowedViews.Members
        Me.elementFinder.BackgroundImage = Me.elementFinder.BackgroundImage
        Me.elementFinder.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.elementFinder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.elementFinder.FireSearchOnEnterInCriteria = True
        Me.elementFinder.Location = New System.Drawing.Point(0, 0)
        Me.elementFinder.Name = "elementFinder"
        Me.elementFinder.SelectedLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.VB
        Me.elementFinder.ShowResetButton = False
        Me.elementFinder.Size = New System.Drawing.Size(534, 198)
        Me.elementFinder.TabIndex = 0
        Me.elementFinder.View = GarroTix.WinForms.ElementFinderView.Members
        '
        'FormMdxIntelliSense
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(164, Byte), Integer), CType(CType(195, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(270, 223)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabMain)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "FormMdxIntelliSense"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.tabMembers.ResumeLayout(False)
        Me.STPFunctions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' WithEvents lets the form handle these controls' events with Handles clauses.
    ''' </summary>
    Friend WithEvents TabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents STPFunctions As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHName As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' tabMembers is kept in a field so the FunctionMode setter can remove it from TabMain and add
    ''' it back later without creating it again.
    ''' </summary>
    Friend WithEvents tabMembers As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents elementFinder As GarroTix.WinForms.ElementFinder

#Region " MDX Query Editor"

    Private mvarMdxQueryEditor As GarroTix.Controls.MSOlap80.InteropAdomd.MdxQueryEditor

#End Region

#Region " Function mode "
    ''' <summary>
    ''' This is the backing field for FunctionMode. It is compared against each new value to detect
    ''' a real mode change.
    ''' </summary>
    Private fMode As FunctionMode
    Private processing As Boolean
    Private buffer As String
    Private backBuffer As String
    Private caretInBrackets As Boolean
    Private lastChar As Char
    Private lineStart As Boolean
#End Region

#Region " Public properties "
    Public XCube As String
    Public XServerType As Server.OlapServerType
#End Region

    Private BatchJobSeparator As String

#Region " Processing events"
    Public Event ProcessingStarted As ProcessingStartedEventHandler
    Public Event SelectionMade As SelectionMadeEventHandler
#End Region

#Region " Lists "
    Public point As Point
    Public mdxF As List(Of String)
    Public elementF As List(Of String)
    Public measures As Dictionary(Of String, String)
    Public calculatedMeasures As Dictionary(Of String, String)
    Public calculatedMDXelements As Dictionary(Of String, String)
    Public sveDimenzije As VezanaLista
    ''' <summary>
    ''' The FunctionMode setter reads this. When it is a Level and the mode switches into
    ''' ElementSelection, the Members tab is shown.
    ''' </summary>
    Public lastElement As VezanaLista
#End Region

#Region " Dimensions, Hierarchies, Levels "

    Public CubeDimensions() As String
    Public CubeHierarchies() As String
    Public CubeLevels() As String
    Public isActivatedOnBack As Boolean

#End Region

#Region " Private variables "
    Private workingCube As Server.Cube
#End Region

#Region " Private properties "
    Dim mvarMDXSelectedText As String
    Dim MojTekstOznaceni As String
    Dim bItIsDot As Boolean
    Dim TempTekstDesno As String
#End Region



#Region " Global varibles"


    Public FirstSet As Boolean
    Public DropTextColumnPosition As Integer
    Private FastString As String

    Public ControlSet As Boolean
    Public ControlMember As Boolean
    Public ControlNamedSet As Boolean
    Public ControlInnerQuery As Boolean
    Public ControlNewLine As Boolean
    Public ControlLineNumber As Boolean
    Public ControlQ As Boolean


    Private StartCurorPosition As Integer
    Private EndCursorPosition As Integer

    Private mvarSelectedLanguage As LanguageEnum
    Private mvarCulture As Globalization.CultureInfo

#End Region

    ''' <summary>
    ''' Selects which suggestion list the popup shows. Assigning the current mode again does not
    ''' refill the list. The Members tab appears only on a switch into ElementSelection while
    ''' lastElement is a Level; any other assignment removes it.
    ''' </summary>
    Public Property FunctionMode() As FunctionMode
        Get
            Return fMode
        End Get
        Set(ByVal value As FunctionMode)
            ' showMembers can become True only inside the ElementSelection branch of a real mode
            ' change. Every other path leads to the removal branch below.
            Dim showMembers As Boolean = False
            ' Lists are refilled only on a real mode change, so repeated assignments while typing
            ' do not rebuild the list view.
            If value <> fMode Then
                If value = GarroTix.CubePlayer.Viewer.FunctionMode.ElementFunctions Then
                    PopulateElementFunctions()
                ElseIf value = GarroTix.CubePlayer.Viewer.FunctionMode.MdxFunctions Then
                    PopulateMdxFunctions()
                ElseIf value = GarroTix.CubePlayer.Viewer.FunctionMode.Measures Then
                    PopulateMeasures()
                ElseIf value = GarroTix.CubePlayer.Viewer.FunctionMode.Elements Then
                    PopulateElements(Nothing)
                ElseIf value = GarroTix.CubePlayer.Viewer.FunctionMode.ElementSelection Then
                    ' ElementSelection offers the same list as ElementFunctions; the only
                    ' difference is the optional Members tab.
                    PopulateElementFunctions()
                    ' If lastElement is Nothing, ElementSelection shows only the Functions list,
                    ' and any open Members tab is removed.
                    If lastElement IsNot Nothing Then
                        If lastElement.Tip = TipElementa.Level Then showMembers = True
                    End If
                End If
                ' fMode is assigned after the Populate call, so the getter still returns the
                ' previous mode while the list is being filled.
                fMode = value
            End If
            If showMembers Then
                ' A count of 1 means only the Functions tab is present, so the Members tab is
                ' never added twice.
                If TabMain.SuperTabPages.Count = 1 Then
                    ' InitializeComponent adds both pages, so a count of 1 is seen only after an
                    ' earlier assignment removed tabMembers.
                    TabMain.SuperTabPages.Add(tabMembers)
                    ' Index 0 is STPFunctions, because it comes first in SuperTabPages and
                    ' tabMembers is appended after it. The Functions list therefore stays selected
                    ' when the Members tab appears.
                    TabMain.SelectedPageIndex = 0
                End If
                ' The tab control is laid out 536 wide in the designer, so 540 shows it fully. The
                ' collapsed width of 270 matches the designer client width.
                Me.Width = 540
                ' Limits the finder to member search, narrowing the designer setting that also
                ' allowed the cube dimension view.
                elementFinder.AllowedViews = GarroTix.WinForms.ElementFinderAllowedViews.Members
                ' The view is switched after AllowedViews is narrowed, so the finder is set to the
                ' only view it now permits.
                elementFinder.SetView(GarroTix.WinForms.ElementFinderView.Members)
                ' Focus returns to the pop-up. Because KeyPreview is True, the form sees
                ' keystrokes before its child controls do.
                Me.Focus()
            Else
                ' A count of 2 means the Members tab is showing. The width is reset only when the
                ' tab is actually removed.
                If TabMain.SuperTabPages.Count = 2 Then
                    ' Example: the form is in ElementSelection with a Level element, then the mode
                    ' is set to Measures. The count is 2, so the tab is removed and the form
                    ' shrinks back to 270.
                    TabMain.SuperTabPages.Remove(tabMembers)
                    TabMain.SelectedPageIndex = 0
                    Me.Width = 270
                End If
            End If
        End Set
    End Property

End Class
End Namespace
