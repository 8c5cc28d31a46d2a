Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogShowProperties
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabMain = New GarroTix.Controls.ControlBase.SuperTabStandard()
        Me.SuperTabPage1 = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.ListViewControl = New System.Windows.Forms.ListView()
        Me.CHPropertyName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CHPropertyValue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuperTabPage2 = New GarroTix.Controls.ControlBase.SuperTabPage()
        Me.TextBoxMDX = New System.Windows.Forms.TextBox()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.SuperTabPage1.SuspendLayout()
        Me.SuperTabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = ""
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 334)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(298, 7)
        Me.ButtonCancel.Visible = False
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(392, 7)
        '
        'TabMain
        '
        Me.TabMain.BackColor = System.Drawing.SystemColors.Control
        Me.TabMain.BoldSelected = False
        Me.TabMain.ControlBottomOffset = 0
        Me.TabMain.ControlLeftOffset = 0
        Me.TabMain.ControlRightOffset = 0
        Me.TabMain.ControlTopOffset = 0
        Me.TabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabMain.DrawBorder = True
        Me.TabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.TabMain.DrawSeperator = True
        Me.TabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.TabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.TabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.TabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.TabMain.HideTabs = False
        Me.TabMain.ImageList = Nothing
        Me.TabMain.Location = New System.Drawing.Point(0, 50)
        Me.TabMain.Name = "TabMain"
        Me.TabMain.PositionTop = True
        Me.TabMain.RecordFocus = True
        Me.TabMain.SelectedPageIndex = 0
        Me.TabMain.SelectedTabPage = Me.SuperTabPage1
        Me.TabMain.ShrinkPagesToFit = True
        Me.TabMain.Size = New System.Drawing.Size(492, 284)
        Me.TabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Cp3Color
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage1)
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage2)
        Me.TabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.TabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabMain.TabIndex = 7
        Me.TabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Normal
        Me.TabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.TabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.TabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'SuperTabPage1
        '
        Me.SuperTabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.Control = Nothing
        Me.SuperTabPage1.Controls.Add(Me.ListViewControl)
        Me.SuperTabPage1.DrawBounds = New System.Drawing.Rectangle(3, 4, 46, 19)
        Me.SuperTabPage1.Image = Nothing
        Me.SuperTabPage1.ImageList = Nothing
        Me.SuperTabPage1.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage1.Name = "SuperTabPage1"
        Me.SuperTabPage1.Selected = True
        Me.SuperTabPage1.Size = New System.Drawing.Size(492, 261)
        Me.SuperTabPage1.StartFocus = Nothing
        Me.SuperTabPage1.TabIndex = 0
        Me.SuperTabPage1.Title = "General"
        Me.SuperTabPage1.ToolTip = ""
        '
        'ListViewControl
        '
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName, Me.CHPropertyValue})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewControl.Location = New System.Drawing.Point(0, 0)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(492, 261)
        Me.ListViewControl.TabIndex = 8
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 200
        '
        'CHPropertyValue
        '
        Me.CHPropertyValue.Text = "Value"
        Me.CHPropertyValue.Width = 290
        '
        'SuperTabPage2
        '
        Me.SuperTabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.Control = Nothing
        Me.SuperTabPage2.Controls.Add(Me.TextBoxMDX)
        Me.SuperTabPage2.DrawBounds = New System.Drawing.Rectangle(50, 4, 31, 19)
        Me.SuperTabPage2.Image = Nothing
        Me.SuperTabPage2.ImageList = Nothing
        Me.SuperTabPage2.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage2.Name = "SuperTabPage2"
        Me.SuperTabPage2.Selected = False
        Me.SuperTabPage2.Size = New System.Drawing.Size(492, 261)
        Me.SuperTabPage2.StartFocus = Nothing
        Me.SuperTabPage2.TabIndex = 1
        Me.SuperTabPage2.Title = "MDX"
        Me.SuperTabPage2.ToolTip = ""
        '
        'TextBoxMDX
        '
        Me.TextBoxMDX.BackColor = System.Drawing.Color.White
        Me.TextBoxMDX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxMDX.Location = New System.Drawing.Point(0, 0)
        Me.TextBoxMDX.Multiline = True
        Me.TextBoxMDX.Name = "TextBoxMDX"
        Me.TextBoxMDX.ReadOnly = True
        Me.TextBoxMDX.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBoxMDX.Size = New System.Drawing.Size(492, 261)
        Me.TextBoxMDX.TabIndex = 0
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogShowProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 374)
        Me.Controls.Add(Me.TabMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "DialogShowProperties"
        Me.Text = "Properties"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.TabMain, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.SuperTabPage1.ResumeLayout(False)
        Me.SuperTabPage2.ResumeLayout(False)
        Me.SuperTabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents SuperTabPage1 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents CHPropertyValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents SuperTabPage2 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents TextBoxMDX As System.Windows.Forms.TextBox
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
End Class
End Namespace
