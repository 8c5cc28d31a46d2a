Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogCreateWorkspace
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
        Me.txtItemLocation = New System.Windows.Forms.TextBox()
        Me.LabelLocation = New System.Windows.Forms.Label()
        Me.LabelDescription = New System.Windows.Forms.Label()
        Me.txtItemName = New System.Windows.Forms.TextBox()
        Me.txtItemDescription = New System.Windows.Forms.TextBox()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.lblProjectLocation = New System.Windows.Forms.Label()
        Me.BrowserSolution = New System.Windows.Forms.FolderBrowserDialog()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = "This dialog lets you create a new Workspace."
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 316)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'txtItemLocation
        '
        Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemLocation.BackColor = System.Drawing.Color.LightYellow
        Me.txtItemLocation.Location = New System.Drawing.Point(66, 157)
        Me.txtItemLocation.Name = "txtItemLocation"
        Me.txtItemLocation.ReadOnly = True
        Me.txtItemLocation.Size = New System.Drawing.Size(414, 21)
        Me.txtItemLocation.TabIndex = 52
        '
        'LabelLocation
        '
        Me.LabelLocation.Location = New System.Drawing.Point(3, 161)
        Me.LabelLocation.Name = "LabelLocation"
        Me.LabelLocation.Size = New System.Drawing.Size(56, 16)
        Me.LabelLocation.TabIndex = 51
        Me.LabelLocation.Text = "Location"
        '
        'LabelDescription
        '
        Me.LabelDescription.Location = New System.Drawing.Point(3, 90)
        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Size = New System.Drawing.Size(61, 16)
        Me.LabelDescription.TabIndex = 50
        Me.LabelDescription.Text = "Description"
        '
        'txtItemName
        '
        Me.txtItemName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemName.Location = New System.Drawing.Point(66, 58)
        Me.txtItemName.MaxLength = 255
        Me.txtItemName.Name = "txtItemName"
        Me.txtItemName.Size = New System.Drawing.Size(414, 21)
        Me.txtItemName.TabIndex = 49
        '
        'txtItemDescription
        '
        Me.txtItemDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemDescription.Location = New System.Drawing.Point(66, 87)
        Me.txtItemDescription.Multiline = True
        Me.txtItemDescription.Name = "txtItemDescription"
        Me.txtItemDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtItemDescription.Size = New System.Drawing.Size(414, 62)
        Me.txtItemDescription.TabIndex = 47
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(3, 63)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(48, 16)
        Me.LabelName.TabIndex = 48
        Me.LabelName.Text = "Name"
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowse.Location = New System.Drawing.Point(371, 185)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(109, 27)
        Me.ButtonBrowse.TabIndex = 66
        Me.ButtonBrowse.Text = "Browse..."
        Me.ButtonBrowse.UseVisualStyleBackColor = True
        '
        'lblProjectLocation
        '
        Me.lblProjectLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProjectLocation.BackColor = System.Drawing.Color.LightYellow
        Me.lblProjectLocation.Location = New System.Drawing.Point(7, 219)
        Me.lblProjectLocation.Name = "lblProjectLocation"
        Me.lblProjectLocation.Size = New System.Drawing.Size(473, 81)
        Me.lblProjectLocation.TabIndex = 67
        '
        'BrowserSolution
        '
        Me.BrowserSolution.Description = "Select the location where to create new workspace."
        '
        'DialogCreateWorkspace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(492, 356)
        Me.Controls.Add(Me.lblProjectLocation)
        Me.Controls.Add(Me.ButtonBrowse)
        Me.Controls.Add(Me.txtItemLocation)
        Me.Controls.Add(Me.LabelLocation)
        Me.Controls.Add(Me.LabelDescription)
        Me.Controls.Add(Me.txtItemName)
        Me.Controls.Add(Me.txtItemDescription)
        Me.Controls.Add(Me.LabelName)
        Me.Name = "DialogCreateWorkspace"
        Me.Text = "Create Workspace"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelName, 0)
        Me.Controls.SetChildIndex(Me.txtItemDescription, 0)
        Me.Controls.SetChildIndex(Me.txtItemName, 0)
        Me.Controls.SetChildIndex(Me.LabelDescription, 0)
        Me.Controls.SetChildIndex(Me.LabelLocation, 0)
        Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
        Me.Controls.SetChildIndex(Me.ButtonBrowse, 0)
        Me.Controls.SetChildIndex(Me.lblProjectLocation, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
    Friend WithEvents LabelLocation As System.Windows.Forms.Label
    Friend WithEvents LabelDescription As System.Windows.Forms.Label
    Friend WithEvents txtItemName As System.Windows.Forms.TextBox
    Friend WithEvents txtItemDescription As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents lblProjectLocation As System.Windows.Forms.Label
    Friend WithEvents BrowserSolution As System.Windows.Forms.FolderBrowserDialog
End Class
End Namespace
