Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Namespace Global.GarroTix.Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CPAdvancedSubtitution
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CPAdvancedSubtitution))
        Me.tabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.tpDefault = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.tpAvailable = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.cmdTest = New System.Windows.Forms.Button
        Me.GroupBoxTarget = New System.Windows.Forms.GroupBox
        Me.cmdSelectCube = New System.Windows.Forms.Button
        Me.LabelConnect = New System.Windows.Forms.Button
        Me.cboServers = New System.Windows.Forms.ComboBox
        Me.cmdSearchServer = New GarroTix.Controls.ControlBase.SuperButton
        Me.txtDatabaseName = New System.Windows.Forms.TextBox
        Me.LabelDatabseName = New System.Windows.Forms.Label
        Me.txtCubeName = New System.Windows.Forms.TextBox
        Me.LabelCubeName = New System.Windows.Forms.Label
        Me.txtServerName = New System.Windows.Forms.TextBox
        Me.LabelServerName = New System.Windows.Forms.Label
        Me.cmbMdxSubstitutionKey = New System.Windows.Forms.ComboBox
        Me.LabelReplace = New System.Windows.Forms.Label
        Me.cmbMdxSubstitutionDisplay = New System.Windows.Forms.ComboBox
        Me.LabelDisplay = New System.Windows.Forms.Label
        Me.txtParameterSubstitutionMDX = New System.Windows.Forms.TextBox
        Me.LabelExecuteMDX = New System.Windows.Forms.Label
        Me.cmdListItemDelete = New System.Windows.Forms.Button
        Me.cmdListItemAdd = New System.Windows.Forms.Button
        Me.C1FlexSubstitutionList = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelSubsitutionList = New System.Windows.Forms.Label
        Me.tpDefault.SuspendLayout()
        Me.tpAvailable.SuspendLayout()
        Me.GroupBoxTarget.SuspendLayout()
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabMain
        '
        Me.tabMain.BackColor = System.Drawing.SystemColors.Control
        Me.tabMain.BoldSelected = False
        Me.tabMain.ControlBottomOffset = 0
        Me.tabMain.ControlLeftOffset = 0
        Me.tabMain.ControlRightOffset = 0
        Me.tabMain.ControlTopOffset = 0
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.DrawBorder = True
        Me.tabMain.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.tabMain.DrawSeperator = False
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.tabMain.HeaderEndColor = System.Drawing.SystemColors.InactiveCaption
        Me.tabMain.HeaderForeColor = System.Drawing.SystemColors.HighlightText
        Me.tabMain.HeaderStartColor = System.Drawing.SystemColors.Highlight
        Me.tabMain.HideTabs = False
        Me.tabMain.ImageList = Nothing
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.PositionTop = False
        Me.tabMain.RecordFocus = True
        Me.tabMain.SelectedPageIndex = 0
        Me.tabMain.SelectedTabPage = Me.tpAvailable
        Me.tabMain.ShrinkPagesToFit = True
        Me.tabMain.Size = New System.Drawing.Size(542, 450)
        Me.tabMain.SuperTabPages.Add(Me.tpAvailable)
        Me.tabMain.SuperTabPages.Add(Me.tpDefault)
        Me.tabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.tabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.tabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.tabMain.TabIndex = 0
        Me.tabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Planner
        Me.tabMain.TextAlignment = System.Drawing.StringAlignment.Center
        Me.tabMain.TextColor = System.Drawing.SystemColors.ControlText
        Me.tabMain.TextInactiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        '
        'tpDefault
        '
        Me.tpDefault.BackColor = System.Drawing.SystemColors.Control
        Me.tpDefault.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpDefault.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpDefault.Control = Nothing
        Me.tpDefault.Controls.Add(Me.cmdListItemDelete)
        Me.tpDefault.Controls.Add(Me.cmdListItemAdd)
        Me.tpDefault.Controls.Add(Me.C1FlexSubstitutionList)
        Me.tpDefault.Controls.Add(Me.LabelSubsitutionList)
        Me.tpDefault.DrawBounds = New System.Drawing.Rectangle(92, 427, 80, 23)
        Me.tpDefault.Image = Nothing
        Me.tpDefault.ImageList = Nothing
        Me.tpDefault.Location = New System.Drawing.Point(0, 0)
        Me.tpDefault.Name = "tpDefault"
        Me.tpDefault.Selected = False
        Me.tpDefault.Size = New System.Drawing.Size(540, 425)
        Me.tpDefault.StartFocus = Nothing
        Me.tpDefault.TabIndex = 1
        Me.tpDefault.Title = "Default Values"
        Me.tpDefault.ToolTip = ""
        '
        'tpAvailable
        '
        Me.tpAvailable.BackColor = System.Drawing.SystemColors.Control
        Me.tpAvailable.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpAvailable.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpAvailable.Control = Nothing
        Me.tpAvailable.Controls.Add(Me.cmdTest)
        Me.tpAvailable.Controls.Add(Me.GroupBoxTarget)
        Me.tpAvailable.Controls.Add(Me.cmbMdxSubstitutionKey)
        Me.tpAvailable.Controls.Add(Me.LabelReplace)
        Me.tpAvailable.Controls.Add(Me.cmbMdxSubstitutionDisplay)
        Me.tpAvailable.Controls.Add(Me.LabelDisplay)
        Me.tpAvailable.Controls.Add(Me.txtParameterSubstitutionMDX)
        Me.tpAvailable.Controls.Add(Me.LabelExecuteMDX)
        Me.tpAvailable.DrawBounds = New System.Drawing.Rectangle(3, 427, 88, 23)
        Me.tpAvailable.Image = Nothing
        Me.tpAvailable.ImageList = Nothing
        Me.tpAvailable.Location = New System.Drawing.Point(0, 0)
        Me.tpAvailable.Name = "tpAvailable"
        Me.tpAvailable.Selected = True
        Me.tpAvailable.Size = New System.Drawing.Size(540, 425)
        Me.tpAvailable.StartFocus = Nothing
        Me.tpAvailable.TabIndex = 0
        Me.tpAvailable.Title = "Available Values"
        Me.tpAvailable.ToolTip = ""
        '
        'cmdTest
        '
        Me.cmdTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTest.Enabled = False
        Me.cmdTest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdTest.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTest.Location = New System.Drawing.Point(457, 352)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(72, 61)
        Me.cmdTest.TabIndex = 53
        Me.cmdTest.Text = "Test"
        '
        'GroupBoxTarget
        '
        Me.GroupBoxTarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxTarget.Controls.Add(Me.cmdSelectCube)
        Me.GroupBoxTarget.Controls.Add(Me.LabelConnect)
        Me.GroupBoxTarget.Controls.Add(Me.cboServers)
        Me.GroupBoxTarget.Controls.Add(Me.cmdSearchServer)
        Me.GroupBoxTarget.Controls.Add(Me.txtDatabaseName)
        Me.GroupBoxTarget.Controls.Add(Me.LabelDatabseName)
        Me.GroupBoxTarget.Controls.Add(Me.txtCubeName)
        Me.GroupBoxTarget.Controls.Add(Me.LabelCubeName)
        Me.GroupBoxTarget.Controls.Add(Me.txtServerName)
        Me.GroupBoxTarget.Controls.Add(Me.LabelServerName)
        Me.GroupBoxTarget.Location = New System.Drawing.Point(7, 11)
        Me.GroupBoxTarget.Name = "GroupBoxTarget"
        Me.GroupBoxTarget.Size = New System.Drawing.Size(528, 102)
        Me.GroupBoxTarget.TabIndex = 52
        Me.GroupBoxTarget.TabStop = False
        Me.GroupBoxTarget.Text = "Select the target server,database and cube..."
        '
        'cmdSelectCube
        '
        Me.cmdSelectCube.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectCube.Enabled = False
        Me.cmdSelectCube.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cmdSelectCube.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelectCube.Location = New System.Drawing.Point(435, 48)
        Me.cmdSelectCube.Name = "cmdSelectCube"
        Me.cmdSelectCube.Size = New System.Drawing.Size(87, 47)
        Me.cmdSelectCube.TabIndex = 27
        Me.cmdSelectCube.Text = "Select Cube"
        '
        'LabelConnect
        '
        Me.LabelConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelConnect.BackColor = System.Drawing.Color.Transparent
        Me.LabelConnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelConnect.Enabled = False
        Me.LabelConnect.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.LabelConnect.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelConnect.ForeColor = System.Drawing.SystemColors.MenuText
        Me.LabelConnect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LabelConnect.Location = New System.Drawing.Point(434, 19)
        Me.LabelConnect.Name = "LabelConnect"
        Me.LabelConnect.Size = New System.Drawing.Size(88, 26)
        Me.LabelConnect.TabIndex = 26
        Me.LabelConnect.Text = "Connect"
        Me.LabelConnect.UseVisualStyleBackColor = False
        '
        'cboServers
        '
        Me.cboServers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboServers.Location = New System.Drawing.Point(96, 21)
        Me.cboServers.Name = "cboServers"
        Me.cboServers.Size = New System.Drawing.Size(332, 21)
        Me.cboServers.TabIndex = 25
        '
        'cmdSearchServer
        '
        Me.cmdSearchServer.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSearchServer.BackColor1 = System.Drawing.SystemColors.Control
        Me.cmdSearchServer.BackColor2 = System.Drawing.SystemColors.Control
        Me.cmdSearchServer.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.cmdSearchServer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cmdSearchServer.BorderWidth = 0
        Me.cmdSearchServer.ButtonEnabled = True
        Me.cmdSearchServer.Curvature = 10
        Me.cmdSearchServer.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.cmdSearchServer.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.cmdSearchServer.Image = Nothing
        Me.cmdSearchServer.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdSearchServer.ImageList = Nothing
        Me.cmdSearchServer.ImagePositionLeft = False
        Me.cmdSearchServer.Location = New System.Drawing.Point(36, 31)
        Me.cmdSearchServer.MouseTextColor = System.Drawing.SystemColors.ActiveCaption
        Me.cmdSearchServer.Name = "cmdSearchServer"
        Me.cmdSearchServer.Size = New System.Drawing.Size(20, 26)
        Me.cmdSearchServer.TabIndex = 22
        Me.cmdSearchServer.Text = "Select..."
        Me.cmdSearchServer.TextActiveColor = System.Drawing.SystemColors.ControlText
        Me.cmdSearchServer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdSearchServer.TextInActiveColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdSearchServer.Visible = False
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDatabaseName.Location = New System.Drawing.Point(97, 48)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.ReadOnly = True
        Me.txtDatabaseName.Size = New System.Drawing.Size(332, 21)
        Me.txtDatabaseName.TabIndex = 21
        '
        'LabelDatabseName
        '
        Me.LabelDatabseName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelDatabseName.Location = New System.Drawing.Point(11, 53)
        Me.LabelDatabseName.Name = "LabelDatabseName"
        Me.LabelDatabseName.Size = New System.Drawing.Size(88, 16)
        Me.LabelDatabseName.TabIndex = 20
        Me.LabelDatabseName.Text = "Database Name"
        '
        'txtCubeName
        '
        Me.txtCubeName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCubeName.Location = New System.Drawing.Point(97, 73)
        Me.txtCubeName.Name = "txtCubeName"
        Me.txtCubeName.ReadOnly = True
        Me.txtCubeName.Size = New System.Drawing.Size(332, 21)
        Me.txtCubeName.TabIndex = 19
        '
        'LabelCubeName
        '
        Me.LabelCubeName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelCubeName.Location = New System.Drawing.Point(11, 75)
        Me.LabelCubeName.Name = "LabelCubeName"
        Me.LabelCubeName.Size = New System.Drawing.Size(72, 16)
        Me.LabelCubeName.TabIndex = 18
        Me.LabelCubeName.Text = "Cube Name"
        '
        'txtServerName
        '
        Me.txtServerName.Location = New System.Drawing.Point(11, 31)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.ReadOnly = True
        Me.txtServerName.Size = New System.Drawing.Size(19, 21)
        Me.txtServerName.TabIndex = 17
        Me.txtServerName.Visible = False
        '
        'LabelServerName
        '
        Me.LabelServerName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelServerName.Location = New System.Drawing.Point(11, 24)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(72, 16)
        Me.LabelServerName.TabIndex = 16
        Me.LabelServerName.Text = "Server Name"
        '
        'cmbMdxSubstitutionKey
        '
        Me.cmbMdxSubstitutionKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMdxSubstitutionKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMdxSubstitutionKey.Location = New System.Drawing.Point(6, 392)
        Me.cmbMdxSubstitutionKey.Name = "cmbMdxSubstitutionKey"
        Me.cmbMdxSubstitutionKey.Size = New System.Drawing.Size(445, 21)
        Me.cmbMdxSubstitutionKey.TabIndex = 51
        '
        'LabelReplace
        '
        Me.LabelReplace.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelReplace.Location = New System.Drawing.Point(6, 376)
        Me.LabelReplace.Name = "LabelReplace"
        Me.LabelReplace.Size = New System.Drawing.Size(232, 16)
        Me.LabelReplace.TabIndex = 50
        Me.LabelReplace.Text = "Replace with this type of information"
        '
        'cmbMdxSubstitutionDisplay
        '
        Me.cmbMdxSubstitutionDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMdxSubstitutionDisplay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMdxSubstitutionDisplay.Location = New System.Drawing.Point(6, 352)
        Me.cmbMdxSubstitutionDisplay.Name = "cmbMdxSubstitutionDisplay"
        Me.cmbMdxSubstitutionDisplay.Size = New System.Drawing.Size(445, 21)
        Me.cmbMdxSubstitutionDisplay.TabIndex = 49
        '
        'LabelDisplay
        '
        Me.LabelDisplay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelDisplay.Location = New System.Drawing.Point(6, 336)
        Me.LabelDisplay.Name = "LabelDisplay"
        Me.LabelDisplay.Size = New System.Drawing.Size(232, 16)
        Me.LabelDisplay.TabIndex = 48
        Me.LabelDisplay.Text = "Display this type of information"
        '
        'txtParameterSubstitutionMDX
        '
        Me.txtParameterSubstitutionMDX.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParameterSubstitutionMDX.Location = New System.Drawing.Point(6, 136)
        Me.txtParameterSubstitutionMDX.Multiline = True
        Me.txtParameterSubstitutionMDX.Name = "txtParameterSubstitutionMDX"
        Me.txtParameterSubstitutionMDX.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtParameterSubstitutionMDX.Size = New System.Drawing.Size(528, 195)
        Me.txtParameterSubstitutionMDX.TabIndex = 47
        '
        'LabelExecuteMDX
        '
        Me.LabelExecuteMDX.Location = New System.Drawing.Point(6, 117)
        Me.LabelExecuteMDX.Name = "LabelExecuteMDX"
        Me.LabelExecuteMDX.Size = New System.Drawing.Size(216, 16)
        Me.LabelExecuteMDX.TabIndex = 46
        Me.LabelExecuteMDX.Text = "MDX command to be executed"
        '
        'cmdListItemDelete
        '
        Me.cmdListItemDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdListItemDelete.Enabled = False
        Me.cmdListItemDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdListItemDelete.Location = New System.Drawing.Point(448, 54)
        Me.cmdListItemDelete.Name = "cmdListItemDelete"
        Me.cmdListItemDelete.Size = New System.Drawing.Size(88, 26)
        Me.cmdListItemDelete.TabIndex = 28
        Me.cmdListItemDelete.Text = "Delete"
        Me.cmdListItemDelete.UseVisualStyleBackColor = True
        '
        'cmdListItemAdd
        '
        Me.cmdListItemAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdListItemAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdListItemAdd.Location = New System.Drawing.Point(448, 22)
        Me.cmdListItemAdd.Name = "cmdListItemAdd"
        Me.cmdListItemAdd.Size = New System.Drawing.Size(88, 26)
        Me.cmdListItemAdd.TabIndex = 27
        Me.cmdListItemAdd.Text = "Add"
        Me.cmdListItemAdd.UseVisualStyleBackColor = True
        '
        'C1FlexSubstitutionList
        '
        Me.C1FlexSubstitutionList.AllowEditing = False
        Me.C1FlexSubstitutionList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.C1FlexSubstitutionList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.C1FlexSubstitutionList.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.C1FlexSubstitutionList.Location = New System.Drawing.Point(5, 22)
        Me.C1FlexSubstitutionList.Name = "C1FlexSubstitutionList"
        Me.C1FlexSubstitutionList.Rows.Count = 0
        Me.C1FlexSubstitutionList.Rows.DefaultSize = 18
        Me.C1FlexSubstitutionList.Rows.Fixed = 0
        Me.C1FlexSubstitutionList.Size = New System.Drawing.Size(438, 396)
        Me.C1FlexSubstitutionList.StyleInfo = resources.GetString("C1FlexSubstitutionList.StyleInfo")
        Me.C1FlexSubstitutionList.TabIndex = 26
        '
        'LabelSubsitutionList
        '
        Me.LabelSubsitutionList.Location = New System.Drawing.Point(6, 6)
        Me.LabelSubsitutionList.Name = "LabelSubsitutionList"
        Me.LabelSubsitutionList.Size = New System.Drawing.Size(208, 16)
        Me.LabelSubsitutionList.TabIndex = 25
        Me.LabelSubsitutionList.Text = "User-defined substitution list"
        '
        'CPAdvancedSubtitution
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabMain)
        Me.Name = "CPAdvancedSubtitution"
        Me.Size = New System.Drawing.Size(542, 450)
        Me.tpDefault.ResumeLayout(False)
        Me.tpAvailable.ResumeLayout(False)
        Me.tpAvailable.PerformLayout()
        Me.GroupBoxTarget.ResumeLayout(False)
        Me.GroupBoxTarget.PerformLayout()
        CType(Me.C1FlexSubstitutionList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents tpAvailable As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents tpDefault As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents cmdTest As System.Windows.Forms.Button
    Friend WithEvents GroupBoxTarget As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSelectCube As System.Windows.Forms.Button
    Friend WithEvents LabelConnect As System.Windows.Forms.Button
    Friend WithEvents cboServers As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSearchServer As GarroTix.Controls.ControlBase.SuperButton
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents LabelDatabseName As System.Windows.Forms.Label
    Friend WithEvents txtCubeName As System.Windows.Forms.TextBox
    Friend WithEvents LabelCubeName As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents cmbMdxSubstitutionKey As System.Windows.Forms.ComboBox
    Friend WithEvents LabelReplace As System.Windows.Forms.Label
    Friend WithEvents cmbMdxSubstitutionDisplay As System.Windows.Forms.ComboBox
    Friend WithEvents LabelDisplay As System.Windows.Forms.Label
    Friend WithEvents txtParameterSubstitutionMDX As System.Windows.Forms.TextBox
    Friend WithEvents LabelExecuteMDX As System.Windows.Forms.Label
    Friend WithEvents cmdListItemDelete As System.Windows.Forms.Button
    Friend WithEvents cmdListItemAdd As System.Windows.Forms.Button
    Friend WithEvents C1FlexSubstitutionList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelSubsitutionList As System.Windows.Forms.Label

End Class
End Namespace
