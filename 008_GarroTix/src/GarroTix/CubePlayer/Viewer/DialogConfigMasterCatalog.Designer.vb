Imports GarroTix.Forms.FormBase.AdminDialogs
Imports C1.Win.C1Input

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogConfigMasterCatalog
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
        Me.ButtonBrowse = New System.Windows.Forms.Button
        Me.LabelName = New System.Windows.Forms.Label
        Me.txtItemLocation = New System.Windows.Forms.TextBox
        Me.BrowserSolution = New System.Windows.Forms.FolderBrowserDialog
        Me.ButtonCreate = New System.Windows.Forms.Button
        Me.MasterCatlogExplorer = New GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView
        Me.SuperHeader1 = New GarroTix.Controls.ControlBase.SuperHeader
        Me.ButtonRemove = New System.Windows.Forms.Button
        Me.textManualInput = New System.Windows.Forms.TextBox
        Me.ButtonAdd = New System.Windows.Forms.Button
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 546, 50)
        Me.PanelTop.PanelText = "Master Catalog"
        Me.PanelTop.Size = New System.Drawing.Size(546, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 404)
        Me.PanelBottom.Size = New System.Drawing.Size(546, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(440, 7)
        Me.ButtonCancel.Size = New System.Drawing.Size(100, 26)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(324, 7)
        Me.ButtonOk.Size = New System.Drawing.Size(100, 26)
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonBrowse.Location = New System.Drawing.Point(424, 86)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(116, 26)
        Me.ButtonBrowse.TabIndex = 12
        Me.ButtonBrowse.Text = "Browse..."
        '
        'LabelName
        '
        Me.LabelName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelName.Location = New System.Drawing.Point(6, 59)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(432, 16)
        Me.LabelName.TabIndex = 11
        Me.LabelName.Text = "CubePlayer's master catalog location :"
        '
        'txtItemLocation
        '
        Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemLocation.BackColor = System.Drawing.Color.White
        Me.txtItemLocation.Location = New System.Drawing.Point(32, 284)
        Me.txtItemLocation.Multiline = True
        Me.txtItemLocation.Name = "txtItemLocation"
        Me.txtItemLocation.ReadOnly = True
        Me.txtItemLocation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtItemLocation.Size = New System.Drawing.Size(406, 53)
        Me.txtItemLocation.TabIndex = 10
        Me.txtItemLocation.Visible = False
        '
        'BrowserSolution
        '
        Me.BrowserSolution.Description = "Select the location where to create the local repository."
        '
        'ButtonCreate
        '
        Me.ButtonCreate.BackColor = System.Drawing.Color.LemonChiffon
        Me.ButtonCreate.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCreate.Location = New System.Drawing.Point(6, 154)
        Me.ButtonCreate.Name = "ButtonCreate"
        Me.ButtonCreate.Size = New System.Drawing.Size(232, 26)
        Me.ButtonCreate.TabIndex = 76
        Me.ButtonCreate.Text = "Create..."
        Me.ButtonCreate.UseVisualStyleBackColor = False
        '
        'MasterCatlogExplorer
        '
        Me.MasterCatlogExplorer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MasterCatlogExplorer.BackColor = System.Drawing.SystemColors.Control
        Me.MasterCatlogExplorer.ControlBottomOffset = 0
        Me.MasterCatlogExplorer.ControlLeftOffset = 0
        Me.MasterCatlogExplorer.ControlRightOffset = 0
        Me.MasterCatlogExplorer.ControlTopOffset = 0
        Me.MasterCatlogExplorer.DrawBorder = True
        Me.MasterCatlogExplorer.DrawBorderColor = System.Drawing.Color.RoyalBlue
        Me.MasterCatlogExplorer.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.MasterCatlogExplorer.Location = New System.Drawing.Point(6, 186)
        Me.MasterCatlogExplorer.Name = "MasterCatlogExplorer"
        Me.MasterCatlogExplorer.Size = New System.Drawing.Size(534, 203)
        Me.MasterCatlogExplorer.SuperHeaders.Add(Me.SuperHeader1)
        Me.MasterCatlogExplorer.TabIndex = 78
        '
        'SuperHeader1
        '
        Me.SuperHeader1.BackColor1 = System.Drawing.Color.RoyalBlue
        Me.SuperHeader1.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperHeader1.DrawBounds = New System.Drawing.Rectangle(1, 0, 532, 21)
        Me.SuperHeader1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SuperHeader1.Image = Nothing
        Me.SuperHeader1.ImageList = Nothing
        Me.SuperHeader1.ImagePositionLeft = True
        Me.SuperHeader1.Indent = 0
        Me.SuperHeader1.ShowBusy = False
        Me.SuperHeader1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.FlatHeader
        Me.SuperHeader1.Tag = Nothing
        Me.SuperHeader1.Text = "Configured master catalogs :"
        '
        'ButtonRemove
        '
        Me.ButtonRemove.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonRemove.Location = New System.Drawing.Point(308, 122)
        Me.ButtonRemove.Name = "ButtonRemove"
        Me.ButtonRemove.Size = New System.Drawing.Size(232, 26)
        Me.ButtonRemove.TabIndex = 79
        Me.ButtonRemove.Text = "Remove"
        Me.ButtonRemove.UseVisualStyleBackColor = True
        '
        'textManualInput
        '
        Me.textManualInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textManualInput.Location = New System.Drawing.Point(6, 89)
        Me.textManualInput.MaxLength = 255
        Me.textManualInput.Name = "textManualInput"
        Me.textManualInput.Size = New System.Drawing.Size(406, 21)
        Me.textManualInput.TabIndex = 81
        '
        'ButtonAdd
        '
        Me.ButtonAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonAdd.Location = New System.Drawing.Point(6, 122)
        Me.ButtonAdd.Name = "ButtonAdd"
        Me.ButtonAdd.Size = New System.Drawing.Size(232, 26)
        Me.ButtonAdd.TabIndex = 82
        Me.ButtonAdd.Text = "Add"
        Me.ButtonAdd.UseVisualStyleBackColor = True
        '
        'DialogConfigMasterCatalog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(546, 444)
        Me.Controls.Add(Me.ButtonAdd)
        Me.Controls.Add(Me.textManualInput)
        Me.Controls.Add(Me.ButtonRemove)
        Me.Controls.Add(Me.MasterCatlogExplorer)
        Me.Controls.Add(Me.ButtonCreate)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.txtItemLocation)
        Me.Name = "DialogConfigMasterCatalog"
        Me.Text = "Master Catalog location"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
        Me.Controls.SetChildIndex(Me.LabelName, 0)
        Me.Controls.SetChildIndex(Me.ButtonBrowse, 0)
        Me.Controls.SetChildIndex(Me.ButtonCreate, 0)
        Me.Controls.SetChildIndex(Me.MasterCatlogExplorer, 0)
        Me.Controls.SetChildIndex(Me.ButtonRemove, 0)
        Me.Controls.SetChildIndex(Me.textManualInput, 0)
        Me.Controls.SetChildIndex(Me.ButtonAdd, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
    Friend WithEvents BrowserSolution As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ButtonCreate As System.Windows.Forms.Button
    Friend WithEvents MasterCatlogExplorer As GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView
    Friend WithEvents SuperHeader1 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents ButtonRemove As System.Windows.Forms.Button
    Friend WithEvents textManualInput As System.Windows.Forms.TextBox
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
End Class
End Namespace
