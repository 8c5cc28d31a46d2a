Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DialogExportToMasterCatalog1
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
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
        Me.LabelItemFile = New System.Windows.Forms.Label()
        Me.txtItemComments = New System.Windows.Forms.TextBox()
        Me.LabelComments = New System.Windows.Forms.Label()
        Me.txtItemSubfolder = New System.Windows.Forms.TextBox()
        Me.LabelSubfolder = New System.Windows.Forms.Label()
        Me.txtItemLocation = New System.Windows.Forms.TextBox()
        Me.LabelLocation = New System.Windows.Forms.Label()
        Me.txtItemName = New System.Windows.Forms.TextBox()
        Me.Labelname = New System.Windows.Forms.Label()
        Me.ButtonSelect = New System.Windows.Forms.Button()
        Me.ComboBoxMasterCatalogs = New System.Windows.Forms.ComboBox()
        Me.ListViewMasterCatalogs = New GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView()
        Me.SuperHeader1 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 609, 50)
        Me.PanelTop.PanelText = "Master Catalog"
        Me.PanelTop.Size = New System.Drawing.Size(609, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 341)
        Me.PanelBottom.Size = New System.Drawing.Size(609, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(509, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Location = New System.Drawing.Point(396, 7)
        '
        'LabelItemFile
        '
        Me.LabelItemFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelItemFile.BackColor = System.Drawing.Color.LightYellow
        Me.LabelItemFile.Location = New System.Drawing.Point(6, 259)
        Me.LabelItemFile.Name = "LabelItemFile"
        Me.LabelItemFile.Size = New System.Drawing.Size(596, 76)
        Me.LabelItemFile.TabIndex = 77
        '
        'txtItemComments
        '
        Me.txtItemComments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemComments.Location = New System.Drawing.Point(88, 274)
        Me.txtItemComments.Multiline = True
        Me.txtItemComments.Name = "txtItemComments"
        Me.txtItemComments.Size = New System.Drawing.Size(514, 61)
        Me.txtItemComments.TabIndex = 76
        Me.txtItemComments.Visible = False
        '
        'LabelComments
        '
        Me.LabelComments.AutoSize = True
        Me.LabelComments.Location = New System.Drawing.Point(12, 278)
        Me.LabelComments.Name = "LabelComments"
        Me.LabelComments.Size = New System.Drawing.Size(57, 13)
        Me.LabelComments.TabIndex = 75
        Me.LabelComments.Text = "Comments"
        Me.LabelComments.Visible = False
        '
        'txtItemSubfolder
        '
        Me.txtItemSubfolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemSubfolder.Location = New System.Drawing.Point(79, 225)
        Me.txtItemSubfolder.MaxLength = 255
        Me.txtItemSubfolder.Name = "txtItemSubfolder"
        Me.txtItemSubfolder.Size = New System.Drawing.Size(425, 21)
        Me.txtItemSubfolder.TabIndex = 74
        '
        'LabelSubfolder
        '
        Me.LabelSubfolder.AutoSize = True
        Me.LabelSubfolder.Location = New System.Drawing.Point(11, 228)
        Me.LabelSubfolder.Name = "LabelSubfolder"
        Me.LabelSubfolder.Size = New System.Drawing.Size(58, 13)
        Me.LabelSubfolder.TabIndex = 73
        Me.LabelSubfolder.Text = "Sub Folder"
        '
        'txtItemLocation
        '
        Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemLocation.BackColor = System.Drawing.Color.LightYellow
        Me.txtItemLocation.Location = New System.Drawing.Point(59, 286)
        Me.txtItemLocation.Multiline = True
        Me.txtItemLocation.Name = "txtItemLocation"
        Me.txtItemLocation.ReadOnly = True
        Me.txtItemLocation.Size = New System.Drawing.Size(514, 49)
        Me.txtItemLocation.TabIndex = 72
        Me.txtItemLocation.Visible = False
        '
        'LabelLocation
        '
        Me.LabelLocation.AutoSize = True
        Me.LabelLocation.Location = New System.Drawing.Point(6, 88)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(47, 13)
        Me.LabelLocation.TabIndex = 71
        Me.LabelLocation.Text = "Location"
        '
        'txtItemName
        '
        Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemName.Location = New System.Drawing.Point(78, 56)
        Me.txtItemName.MaxLength = 255
        Me.txtItemName.Name = "txtItemName"
        Me.txtItemName.Size = New System.Drawing.Size(514, 21)
        Me.txtItemName.TabIndex = 70
        '
        'Labelname
        '
        Me.Labelname.AutoSize = True
        Me.Labelname.Location = New System.Drawing.Point(6, 59)
        Me.Labelname.Name = "Labelname"
        Me.Labelname.Size = New System.Drawing.Size(34, 13)
        Me.Labelname.TabIndex = 69
        Me.Labelname.Text = "Name"
        '
        'ButtonSelect
        '
        Me.ButtonSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelect.Location = New System.Drawing.Point(510, 221)
        Me.ButtonSelect.Name = "ButtonSelect"
        Me.ButtonSelect.Size = New System.Drawing.Size(87, 26)
        Me.ButtonSelect.TabIndex = 78
        Me.ButtonSelect.Text = "Select..."
        Me.ButtonSelect.UseVisualStyleBackColor = True
        '
        'ComboBoxMasterCatalogs
        '
        Me.ComboBoxMasterCatalogs.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxMasterCatalogs.FormattingEnabled = True
        Me.ComboBoxMasterCatalogs.Location = New System.Drawing.Point(79, 83)
        Me.ComboBoxMasterCatalogs.Name = "ComboBoxMasterCatalogs"
        Me.ComboBoxMasterCatalogs.Size = New System.Drawing.Size(513, 21)
        Me.ComboBoxMasterCatalogs.TabIndex = 79
        '
        'ListViewMasterCatalogs
        '
        Me.ListViewMasterCatalogs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewMasterCatalogs.BackColor = System.Drawing.SystemColors.Control
        Me.ListViewMasterCatalogs.ControlBottomOffset = 0
        Me.ListViewMasterCatalogs.ControlLeftOffset = 0
        Me.ListViewMasterCatalogs.ControlRightOffset = 0
        Me.ListViewMasterCatalogs.ControlTopOffset = 0
        Me.ListViewMasterCatalogs.DrawBorder = True
        Me.ListViewMasterCatalogs.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.ListViewMasterCatalogs.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.ListViewMasterCatalogs.Location = New System.Drawing.Point(79, 110)
        Me.ListViewMasterCatalogs.Name = "ListViewMasterCatalogs"
        Me.ListViewMasterCatalogs.Size = New System.Drawing.Size(513, 99)
        Me.ListViewMasterCatalogs.SuperHeaders.Add(Me.SuperHeader1)
        Me.ListViewMasterCatalogs.TabIndex = 80
        '
        'SuperHeader1
        '
        Me.SuperHeader1.BackColor1 = System.Drawing.Color.RoyalBlue
        Me.SuperHeader1.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperHeader1.DrawBounds = New System.Drawing.Rectangle(1, 0, 511, 21)
        Me.SuperHeader1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SuperHeader1.Image = Nothing
        Me.SuperHeader1.ImageList = Nothing
        Me.SuperHeader1.ImagePositionLeft = True
        Me.SuperHeader1.Indent = 0
        Me.SuperHeader1.ShowBusy = False
        Me.SuperHeader1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Thin
        Me.SuperHeader1.Tag = Nothing
        Me.SuperHeader1.Text = "Configured Master Catalogs:"
        Me.SuperHeader1.ToolTip = Global.My.Resources.CubePlayerLocalization.String1
        '
        'DialogExportToMasterCatalog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(609, 381)
        Me.Controls.Add(Me.ListViewMasterCatalogs)
        Me.Controls.Add(Me.ComboBoxMasterCatalogs)
        Me.Controls.Add(Me.ButtonSelect)
        Me.Controls.Add(Me.LabelItemFile)
        Me.Controls.Add(Me.txtItemComments)
        Me.Controls.Add(Me.LabelComments)
        Me.Controls.Add(Me.txtItemSubfolder)
        Me.Controls.Add(Me.LabelSubfolder)
        Me.Controls.Add(Me.txtItemLocation)
        Me.Controls.Add(Me.LabelLocation)
        Me.Controls.Add(Me.txtItemName)
        Me.Controls.Add(Me.Labelname)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Name = "DialogExportToMasterCatalog"
        Me.Text = "Export..."
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.Labelname, 0)
        Me.Controls.SetChildIndex(Me.txtItemName, 0)
        Me.Controls.SetChildIndex(Me.LabelLocation, 0)
        Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
        Me.Controls.SetChildIndex(Me.LabelSubfolder, 0)
        Me.Controls.SetChildIndex(Me.txtItemSubfolder, 0)
        Me.Controls.SetChildIndex(Me.LabelComments, 0)
        Me.Controls.SetChildIndex(Me.txtItemComments, 0)
        Me.Controls.SetChildIndex(Me.LabelItemFile, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelect, 0)
        Me.Controls.SetChildIndex(Me.ComboBoxMasterCatalogs, 0)
        Me.Controls.SetChildIndex(Me.ListViewMasterCatalogs, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelItemFile As System.Windows.Forms.Label
    Friend WithEvents txtItemComments As System.Windows.Forms.TextBox
    Friend WithEvents LabelComments As System.Windows.Forms.Label
    Friend WithEvents txtItemSubfolder As System.Windows.Forms.TextBox
    Friend WithEvents LabelSubfolder As System.Windows.Forms.Label
    Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents txtItemName As System.Windows.Forms.TextBox
    Friend WithEvents Labelname As System.Windows.Forms.Label
    Friend WithEvents ButtonSelect As System.Windows.Forms.Button
    Friend WithEvents ComboBoxMasterCatalogs As System.Windows.Forms.ComboBox
    Friend WithEvents ListViewMasterCatalogs As GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView
    Friend WithEvents SuperHeader1 As GarroTix.Controls.ControlBase.SuperHeader
End Class
End Namespace
