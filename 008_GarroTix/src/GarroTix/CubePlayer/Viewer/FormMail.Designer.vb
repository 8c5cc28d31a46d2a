Imports System.Drawing
Imports System.Windows.Forms

Namespace GarroTix.CubePlayer.Viewer
Partial Class FormMail
    Inherits System.Windows.Forms.Form

    'Form ÏúÏÕèÑó¼ñåÓÕøñßÝ
    'Dispose çÝåÍÞ êí óãþÕóÕ ÞÕós - ÌÑÕÞÙÕÑÙçü óßóÔÍ -
    'ßÕÕ ÌçÑÌÎñßÕèÝü ßÔ Windows Form Designer
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'ÅÕÙù Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'ëÝçÕÕÌ éÑü-ÌßÑÑÕÔ Designer
    'ÙÝóÓÓÕÕÌ çÝåÕÕù ÕóÓ:ù ßÝÑÔÑ ÙÑåÝçßÕÓü  
    'ÓÝ ÓÑÝç éÔÑÞÞÍÞÙÕ Windows Form Designer.  
    'äó ÞòÚÞÓÝëÕé çÕÚÕ ÍóÓ:ÞÙÓü ÙÝóÓÙÝâÕ öåÕ
    'Code Editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMail))
        Me.TopMenu = New System.Windows.Forms.MenuStrip
        Me.MenuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileSend = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFileAttach = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileAttachCurrent = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFileAttachDashboard = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileAttachDynDoc = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileAttachStaticReport = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileAttachDesigner = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileAttachABCAnalysis = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFileOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuFileSave = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuEditCut = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuEditCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuEditPaste = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuView = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuViewAddressBook = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolBarGeneral = New System.Windows.Forms.ToolStrip
        Me.TSButtonSend = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.TSButtonAttach = New System.Windows.Forms.ToolStripDropDownButton
        Me.TSButtonAttachCurrent = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.TSButtonAttachDashboard = New System.Windows.Forms.ToolStripMenuItem
        Me.TSButtonAttachDynDoc = New System.Windows.Forms.ToolStripMenuItem
        Me.TSButtonAttachStaticReport = New System.Windows.Forms.ToolStripMenuItem
        Me.TSButtonAttachDesigner = New System.Windows.Forms.ToolStripMenuItem
        Me.TSButtonAttachABCAnalysis = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.TSButtonAddressBook = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.TSButtonOpen = New System.Windows.Forms.ToolStripButton
        Me.TSButtonSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.TSButtonCut = New System.Windows.Forms.ToolStripButton
        Me.TSButtonCopy = New System.Windows.Forms.ToolStripButton
        Me.TSButtonPaste = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.TSButtonPriority = New System.Windows.Forms.ToolStripDropDownButton
        Me.TSButtonPriorityNormal = New System.Windows.Forms.ToolStripMenuItem
        Me.TSButtonPriorityHigh = New System.Windows.Forms.ToolStripMenuItem
        Me.TSButtonPriorityLow = New System.Windows.Forms.ToolStripMenuItem
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBoxTo = New System.Windows.Forms.TextBox
        Me.TextBoxCC = New System.Windows.Forms.TextBox
        Me.TextBoxBCC = New System.Windows.Forms.TextBox
        Me.TextBoxSubject = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBoxAttach = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.RTBMessage = New System.Windows.Forms.RichTextBox
        Me.TopMenu.SuspendLayout()
        Me.ToolBarGeneral.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopMenu
        '
        Me.TopMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFile, Me.MenuEdit, Me.MenuView, Me.MenuHelp})
        Me.TopMenu.Location = New System.Drawing.Point(0, 0)
        Me.TopMenu.Name = "TopMenu"
        Me.TopMenu.Size = New System.Drawing.Size(685, 24)
        Me.TopMenu.TabIndex = 2
        '
        'MenuFile
        '
        Me.MenuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFileSend, Me.ToolStripSeparator5, Me.MenuFileAttach, Me.ToolStripSeparator6, Me.MenuFileOpen, Me.MenuFileSave, Me.ToolStripSeparator8, Me.MenuFileExit})
        Me.MenuFile.Name = "MenuFile"
        Me.MenuFile.Size = New System.Drawing.Size(35, 20)
        Me.MenuFile.Text = "File"
        '
        'MenuFileSend
        '
        Me.MenuFileSend.Name = "MenuFileSend"
        Me.MenuFileSend.Size = New System.Drawing.Size(152, 22)
        Me.MenuFileSend.Text = "Send"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(149, 6)
        '
        'MenuFileAttach
        '
        Me.MenuFileAttach.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFileAttachCurrent, Me.ToolStripSeparator7, Me.MenuFileAttachDashboard, Me.MenuFileAttachDynDoc, Me.MenuFileAttachStaticReport, Me.MenuFileAttachDesigner, Me.MenuFileAttachABCAnalysis})
        Me.MenuFileAttach.Name = "MenuFileAttach"
        Me.MenuFileAttach.Size = New System.Drawing.Size(152, 22)
        Me.MenuFileAttach.Text = "Attach"
        '
        'MenuFileAttachCurrent
        '
        Me.MenuFileAttachCurrent.Name = "MenuFileAttachCurrent"
        Me.MenuFileAttachCurrent.Size = New System.Drawing.Size(187, 22)
        Me.MenuFileAttachCurrent.Text = "Current Query"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(184, 6)
        '
        'MenuFileAttachDashboard
        '
        Me.MenuFileAttachDashboard.Name = "MenuFileAttachDashboard"
        Me.MenuFileAttachDashboard.Size = New System.Drawing.Size(187, 22)
        Me.MenuFileAttachDashboard.Text = "Dashboard..."
        '
        'MenuFileAttachDynDoc
        '
        Me.MenuFileAttachDynDoc.Name = "MenuFileAttachDynDoc"
        Me.MenuFileAttachDynDoc.Size = New System.Drawing.Size(187, 22)
        Me.MenuFileAttachDynDoc.Text = "Dynamic document..."
        '
        'MenuFileAttachStaticReport
        '
        Me.MenuFileAttachStaticReport.Name = "MenuFileAttachStaticReport"
        Me.MenuFileAttachStaticReport.Size = New System.Drawing.Size(187, 22)
        Me.MenuFileAttachStaticReport.Text = "Static Report..."
        '
        'MenuFileAttachDesigner
        '
        Me.MenuFileAttachDesigner.Name = "MenuFileAttachDesigner"
        Me.MenuFileAttachDesigner.Size = New System.Drawing.Size(187, 22)
        Me.MenuFileAttachDesigner.Text = "Designer..."
        '
        'MenuFileAttachABCAnalysis
        '
        Me.MenuFileAttachABCAnalysis.Name = "MenuFileAttachABCAnalysis"
        Me.MenuFileAttachABCAnalysis.Size = New System.Drawing.Size(187, 22)
        Me.MenuFileAttachABCAnalysis.Text = "ABC+ Analysis"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(149, 6)
        '
        'MenuFileOpen
        '
        Me.MenuFileOpen.Name = "MenuFileOpen"
        Me.MenuFileOpen.Size = New System.Drawing.Size(152, 22)
        Me.MenuFileOpen.Text = "Open..."
        '
        'MenuFileSave
        '
        Me.MenuFileSave.Name = "MenuFileSave"
        Me.MenuFileSave.Size = New System.Drawing.Size(152, 22)
        Me.MenuFileSave.Text = "Save"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(149, 6)
        '
        'MenuFileExit
        '
        Me.MenuFileExit.Name = "MenuFileExit"
        Me.MenuFileExit.Size = New System.Drawing.Size(152, 22)
        Me.MenuFileExit.Text = "Exit"
        '
        'MenuEdit
        '
        Me.MenuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuEditCut, Me.MenuEditCopy, Me.MenuEditPaste})
        Me.MenuEdit.Name = "MenuEdit"
        Me.MenuEdit.Size = New System.Drawing.Size(37, 20)
        Me.MenuEdit.Text = "Edit"
        '
        'MenuEditCut
        '
        Me.MenuEditCut.Name = "MenuEditCut"
        Me.MenuEditCut.Size = New System.Drawing.Size(152, 22)
        Me.MenuEditCut.Text = "Cut"
        '
        'MenuEditCopy
        '
        Me.MenuEditCopy.Name = "MenuEditCopy"
        Me.MenuEditCopy.Size = New System.Drawing.Size(152, 22)
        Me.MenuEditCopy.Text = "Copy"
        '
        'MenuEditPaste
        '
        Me.MenuEditPaste.Name = "MenuEditPaste"
        Me.MenuEditPaste.Size = New System.Drawing.Size(152, 22)
        Me.MenuEditPaste.Text = "Paste"
        '
        'MenuView
        '
        Me.MenuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuViewAddressBook})
        Me.MenuView.Name = "MenuView"
        Me.MenuView.Size = New System.Drawing.Size(41, 20)
        Me.MenuView.Text = "View"
        '
        'MenuViewAddressBook
        '
        Me.MenuViewAddressBook.Name = "MenuViewAddressBook"
        Me.MenuViewAddressBook.Size = New System.Drawing.Size(162, 22)
        Me.MenuViewAddressBook.Text = "Address book..."
        '
        'MenuHelp
        '
        Me.MenuHelp.Name = "MenuHelp"
        Me.MenuHelp.Size = New System.Drawing.Size(40, 20)
        Me.MenuHelp.Text = "Help"
        '
        'ToolBarGeneral
        '
        Me.ToolBarGeneral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSButtonSend, Me.ToolStripSeparator1, Me.TSButtonAttach, Me.ToolStripSeparator3, Me.TSButtonAddressBook, Me.ToolStripSeparator4, Me.TSButtonOpen, Me.TSButtonSave, Me.ToolStripSeparator2, Me.TSButtonCut, Me.TSButtonCopy, Me.TSButtonPaste, Me.ToolStripSeparator9, Me.TSButtonPriority})
        Me.ToolBarGeneral.Location = New System.Drawing.Point(0, 24)
        Me.ToolBarGeneral.Name = "ToolBarGeneral"
        Me.ToolBarGeneral.Size = New System.Drawing.Size(685, 36)
        Me.ToolBarGeneral.TabIndex = 3
        '
        'TSButtonSend
        '
        Me.TSButtonSend.Image = CType(resources.GetObject("TSButtonSend.Image"), System.Drawing.Image)
        Me.TSButtonSend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonSend.Name = "TSButtonSend"
        Me.TSButtonSend.Size = New System.Drawing.Size(35, 33)
        Me.TSButtonSend.Text = "Send"
        Me.TSButtonSend.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.TSButtonSend.ToolTipText = "New"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 36)
        '
        'TSButtonAttach
        '
        Me.TSButtonAttach.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSButtonAttachCurrent, Me.ToolStripMenuItem2, Me.TSButtonAttachDashboard, Me.TSButtonAttachDynDoc, Me.TSButtonAttachStaticReport, Me.TSButtonAttachDesigner, Me.TSButtonAttachABCAnalysis})
        Me.TSButtonAttach.Image = CType(resources.GetObject("TSButtonAttach.Image"), System.Drawing.Image)
        Me.TSButtonAttach.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonAttach.Name = "TSButtonAttach"
        Me.TSButtonAttach.Size = New System.Drawing.Size(68, 33)
        Me.TSButtonAttach.Text = "Attach"
        '
        'TSButtonAttachCurrent
        '
        Me.TSButtonAttachCurrent.Name = "TSButtonAttachCurrent"
        Me.TSButtonAttachCurrent.Size = New System.Drawing.Size(187, 22)
        Me.TSButtonAttachCurrent.Text = "Current Query"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(184, 6)
        '
        'TSButtonAttachDashboard
        '
        Me.TSButtonAttachDashboard.Name = "TSButtonAttachDashboard"
        Me.TSButtonAttachDashboard.Size = New System.Drawing.Size(187, 22)
        Me.TSButtonAttachDashboard.Text = "Dashboard..."
        '
        'TSButtonAttachDynDoc
        '
        Me.TSButtonAttachDynDoc.Name = "TSButtonAttachDynDoc"
        Me.TSButtonAttachDynDoc.Size = New System.Drawing.Size(187, 22)
        Me.TSButtonAttachDynDoc.Text = "Dynamic document..."
        '
        'TSButtonAttachStaticReport
        '
        Me.TSButtonAttachStaticReport.Name = "TSButtonAttachStaticReport"
        Me.TSButtonAttachStaticReport.Size = New System.Drawing.Size(187, 22)
        Me.TSButtonAttachStaticReport.Text = "Static Report..."
        '
        'TSButtonAttachDesigner
        '
        Me.TSButtonAttachDesigner.Name = "TSButtonAttachDesigner"
        Me.TSButtonAttachDesigner.Size = New System.Drawing.Size(187, 22)
        Me.TSButtonAttachDesigner.Text = "Designer..."
        '
        'TSButtonAttachABCAnalysis
        '
        Me.TSButtonAttachABCAnalysis.Name = "TSButtonAttachABCAnalysis"
        Me.TSButtonAttachABCAnalysis.Size = New System.Drawing.Size(187, 22)
        Me.TSButtonAttachABCAnalysis.Text = "ABC+ Analysis..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 36)
        '
        'TSButtonAddressBook
        '
        Me.TSButtonAddressBook.Image = CType(resources.GetObject("TSButtonAddressBook.Image"), System.Drawing.Image)
        Me.TSButtonAddressBook.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonAddressBook.Name = "TSButtonAddressBook"
        Me.TSButtonAddressBook.Size = New System.Drawing.Size(92, 33)
        Me.TSButtonAddressBook.Text = "Address Book"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 36)
        '
        'TSButtonOpen
        '
        Me.TSButtonOpen.Image = CType(resources.GetObject("TSButtonOpen.Image"), System.Drawing.Image)
        Me.TSButtonOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonOpen.Name = "TSButtonOpen"
        Me.TSButtonOpen.Size = New System.Drawing.Size(53, 33)
        Me.TSButtonOpen.Text = "Open"
        '
        'TSButtonSave
        '
        Me.TSButtonSave.Image = CType(resources.GetObject("TSButtonSave.Image"), System.Drawing.Image)
        Me.TSButtonSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonSave.Name = "TSButtonSave"
        Me.TSButtonSave.Size = New System.Drawing.Size(51, 33)
        Me.TSButtonSave.Text = "Save"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 36)
        '
        'TSButtonCut
        '
        Me.TSButtonCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSButtonCut.Image = CType(resources.GetObject("TSButtonCut.Image"), System.Drawing.Image)
        Me.TSButtonCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonCut.Name = "TSButtonCut"
        Me.TSButtonCut.Size = New System.Drawing.Size(23, 33)
        Me.TSButtonCut.Text = "Cut"
        '
        'TSButtonCopy
        '
        Me.TSButtonCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSButtonCopy.Image = CType(resources.GetObject("TSButtonCopy.Image"), System.Drawing.Image)
        Me.TSButtonCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonCopy.Name = "TSButtonCopy"
        Me.TSButtonCopy.Size = New System.Drawing.Size(23, 33)
        Me.TSButtonCopy.Text = "Copy"
        '
        'TSButtonPaste
        '
        Me.TSButtonPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSButtonPaste.Image = CType(resources.GetObject("TSButtonPaste.Image"), System.Drawing.Image)
        Me.TSButtonPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonPaste.Name = "TSButtonPaste"
        Me.TSButtonPaste.Size = New System.Drawing.Size(23, 33)
        Me.TSButtonPaste.Text = "Paste"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 36)
        '
        'TSButtonPriority
        '
        Me.TSButtonPriority.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSButtonPriorityNormal, Me.TSButtonPriorityHigh, Me.TSButtonPriorityLow})
        Me.TSButtonPriority.Image = CType(resources.GetObject("TSButtonPriority.Image"), System.Drawing.Image)
        Me.TSButtonPriority.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSButtonPriority.Name = "TSButtonPriority"
        Me.TSButtonPriority.Size = New System.Drawing.Size(70, 33)
        Me.TSButtonPriority.Text = "Priority"
        '
        'TSButtonPriorityNormal
        '
        Me.TSButtonPriorityNormal.Name = "TSButtonPriorityNormal"
        Me.TSButtonPriorityNormal.Size = New System.Drawing.Size(118, 22)
        Me.TSButtonPriorityNormal.Text = "Normal"
        '
        'TSButtonPriorityHigh
        '
        Me.TSButtonPriorityHigh.Name = "TSButtonPriorityHigh"
        Me.TSButtonPriorityHigh.Size = New System.Drawing.Size(118, 22)
        Me.TSButtonPriorityHigh.Text = "High"
        '
        'TSButtonPriorityLow
        '
        Me.TSButtonPriorityLow.Name = "TSButtonPriorityLow"
        Me.TSButtonPriorityLow.Size = New System.Drawing.Size(118, 22)
        Me.TSButtonPriorityLow.Text = "Low"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "To..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "CC..."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 126)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Bcc..."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 154)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Subject"
        '
        'TextBoxTo
        '
        Me.TextBoxTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTo.Location = New System.Drawing.Point(79, 67)
        Me.TextBoxTo.Name = "TextBoxTo"
        Me.TextBoxTo.Size = New System.Drawing.Size(599, 21)
        Me.TextBoxTo.TabIndex = 8
        '
        'TextBoxCC
        '
        Me.TextBoxCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxCC.Location = New System.Drawing.Point(79, 94)
        Me.TextBoxCC.Name = "TextBoxCC"
        Me.TextBoxCC.Size = New System.Drawing.Size(599, 21)
        Me.TextBoxCC.TabIndex = 9
        '
        'TextBoxBCC
        '
        Me.TextBoxBCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxBCC.Location = New System.Drawing.Point(79, 121)
        Me.TextBoxBCC.Name = "TextBoxBCC"
        Me.TextBoxBCC.Size = New System.Drawing.Size(599, 21)
        Me.TextBoxBCC.TabIndex = 10
        '
        'TextBoxSubject
        '
        Me.TextBoxSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxSubject.Location = New System.Drawing.Point(79, 148)
        Me.TextBoxSubject.Name = "TextBoxSubject"
        Me.TextBoxSubject.Size = New System.Drawing.Size(599, 21)
        Me.TextBoxSubject.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 214)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Message"
        '
        'TextBoxAttach
        '
        Me.TextBoxAttach.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxAttach.Location = New System.Drawing.Point(79, 175)
        Me.TextBoxAttach.Name = "TextBoxAttach"
        Me.TextBoxAttach.Size = New System.Drawing.Size(599, 21)
        Me.TextBoxAttach.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 181)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Attach"
        '
        'RTBMessage
        '
        Me.RTBMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RTBMessage.Location = New System.Drawing.Point(14, 232)
        Me.RTBMessage.Name = "RTBMessage"
        Me.RTBMessage.Size = New System.Drawing.Size(663, 323)
        Me.RTBMessage.TabIndex = 15
        Me.RTBMessage.Text = ""
        '
        'FormMail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(685, 561)
        Me.Controls.Add(Me.RTBMessage)
        Me.Controls.Add(Me.TextBoxAttach)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBoxSubject)
        Me.Controls.Add(Me.TextBoxBCC)
        Me.Controls.Add(Me.TextBoxCC)
        Me.Controls.Add(Me.TextBoxTo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ToolBarGeneral)
        Me.Controls.Add(Me.TopMenu)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormMail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Send Mail"
        Me.TopMenu.ResumeLayout(False)
        Me.TopMenu.PerformLayout()
        Me.ToolBarGeneral.ResumeLayout(False)
        Me.ToolBarGeneral.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents TopMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolBarGeneral As System.Windows.Forms.ToolStrip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxTo As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxCC As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxBCC As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAttach As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents RTBMessage As System.Windows.Forms.RichTextBox
    Friend WithEvents TSButtonSend As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSButtonOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSButtonSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSButtonCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSButtonCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSButtonPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSButtonAddressBook As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuFileSend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuFileAttach As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuFileOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuViewAddressBook As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEditCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEditCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuEditPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSButtonAttach As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents TSButtonAttachCurrent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSButtonAttachDashboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSButtonAttachDynDoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSButtonAttachStaticReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSButtonAttachDesigner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSButtonAttachABCAnalysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileAttachCurrent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuFileAttachDashboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileAttachDynDoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileAttachStaticReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileAttachDesigner As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFileAttachABCAnalysis As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSButtonPriority As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents TSButtonPriorityNormal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSButtonPriorityHigh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSButtonPriorityLow As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
