Namespace CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogRenameSomething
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
        Me.components = New System.ComponentModel.Container
        Me.TextBoxNewName = New System.Windows.Forms.TextBox
        Me.LabelNew = New System.Windows.Forms.Label
        Me.TextBoxOldName = New System.Windows.Forms.TextBox
        Me.LabelOld = New System.Windows.Forms.Label
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 492, 30)
        Me.PanelTop.PanelText = "This dialog lets you rename the selected item."
        Me.PanelTop.Size = New System.Drawing.Size(492, 30)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 131)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Enabled = False
        Me.ButtonHelp.Visible = False
        '
        'TextBoxNewName
        '
        Me.TextBoxNewName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxNewName.Location = New System.Drawing.Point(72, 78)
        Me.TextBoxNewName.MaxLength = 255
        Me.TextBoxNewName.Name = "TextBoxNewName"
        Me.TextBoxNewName.Size = New System.Drawing.Size(408, 21)
        Me.TextBoxNewName.TabIndex = 7
        '
        'LabelNew
        '
        Me.LabelNew.AutoSize = True
        Me.LabelNew.Location = New System.Drawing.Point(5, 78)
        Me.LabelNew.Name = "LabelNew"
        Me.LabelNew.Size = New System.Drawing.Size(58, 13)
        Me.LabelNew.TabIndex = 10
        Me.LabelNew.Text = "New Name"
        '
        'TextBoxOldName
        '
        Me.TextBoxOldName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxOldName.BackColor = System.Drawing.Color.LightYellow
        Me.TextBoxOldName.Location = New System.Drawing.Point(72, 48)
        Me.TextBoxOldName.Name = "TextBoxOldName"
        Me.TextBoxOldName.ReadOnly = True
        Me.TextBoxOldName.Size = New System.Drawing.Size(408, 21)
        Me.TextBoxOldName.TabIndex = 9
        '
        'LabelOld
        '
        Me.LabelOld.AutoSize = True
        Me.LabelOld.Location = New System.Drawing.Point(5, 51)
        Me.LabelOld.Name = "LabelOld"
        Me.LabelOld.Size = New System.Drawing.Size(53, 13)
        Me.LabelOld.TabIndex = 8
        Me.LabelOld.Text = "Old Name"
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'DialogRenameSomething
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(492, 171)
        Me.Controls.Add(Me.TextBoxNewName)
        Me.Controls.Add(Me.LabelNew)
        Me.Controls.Add(Me.TextBoxOldName)
        Me.Controls.Add(Me.LabelOld)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "DialogRenameSomething"
        Me.Text = "Rename Item"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelOld, 0)
        Me.Controls.SetChildIndex(Me.TextBoxOldName, 0)
        Me.Controls.SetChildIndex(Me.LabelNew, 0)
        Me.Controls.SetChildIndex(Me.TextBoxNewName, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxNewName As System.Windows.Forms.TextBox
    Friend WithEvents LabelNew As System.Windows.Forms.Label
    Friend WithEvents TextBoxOldName As System.Windows.Forms.TextBox
    Friend WithEvents LabelOld As System.Windows.Forms.Label
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
End Class
End Namespace
