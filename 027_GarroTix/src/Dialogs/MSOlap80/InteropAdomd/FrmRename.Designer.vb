Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRename
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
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
        Me.components = New System.ComponentModel.Container
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.TextBoxOldName = New System.Windows.Forms.TextBox
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.TextBoxNewName = New System.Windows.Forms.TextBox
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 476, 50)
        Me.PanelTop.Size = New System.Drawing.Size(476, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 143)
        Me.PanelBottom.Size = New System.Drawing.Size(476, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(379, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(280, 7)
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'TextBoxOldName
        '
        Me.TextBoxOldName.BackColor = System.Drawing.Color.Ivory
        Me.TextBoxOldName.Location = New System.Drawing.Point(15, 67)
        Me.TextBoxOldName.Name = "TextBoxOldName"
        Me.TextBoxOldName.Size = New System.Drawing.Size(364, 21)
        Me.TextBoxOldName.TabIndex = 63
        Me.TextBoxOldName.WordWrap = False
        '
        'TextBoxNewName
        '
        Me.TextBoxNewName.Location = New System.Drawing.Point(15, 103)
        Me.TextBoxNewName.Name = "TextBoxNewName"
        Me.TextBoxNewName.Size = New System.Drawing.Size(364, 21)
        Me.TextBoxNewName.TabIndex = 64
        Me.TextBoxNewName.WordWrap = False
        '
        'FrmRename
        '
        Me.AcceptButton = Me.ButtonOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(476, 183)
        Me.Controls.Add(Me.TextBoxNewName)
        Me.Controls.Add(Me.TextBoxOldName)
        Me.Name = "FrmRename"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.TextBoxOldName, 0)
        Me.Controls.SetChildIndex(Me.TextBoxNewName, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents TextBoxOldName As System.Windows.Forms.TextBox
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents TextBoxNewName As System.Windows.Forms.TextBox
End Class
End Namespace
