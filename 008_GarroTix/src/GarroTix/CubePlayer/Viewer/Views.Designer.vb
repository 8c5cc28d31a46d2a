Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Views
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
        Me.ViewsCtl = New System.Windows.Forms.ListView
        Me.V_Type = New System.Windows.Forms.ColumnHeader
        Me.V_Name = New System.Windows.Forms.ColumnHeader
        Me.AddCtl = New System.Windows.Forms.Button
        Me.RemoveCtl = New System.Windows.Forms.Button
        Me.EditCtl = New System.Windows.Forms.Button
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.DefaultCtl = New System.Windows.Forms.Button
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 712, 50)
        Me.PanelTop.PanelText = "Cube Views"
        Me.PanelTop.Size = New System.Drawing.Size(712, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 461)
        Me.PanelBottom.Size = New System.Drawing.Size(712, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonHelp.TabIndex = 5
        Me.ButtonHelp.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(612, 7)
        Me.ButtonCancel.TabIndex = 7
        Me.ButtonCancel.Text = "Close"
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Location = New System.Drawing.Point(518, 7)
        Me.ButtonOk.TabIndex = 6
        Me.ButtonOk.Visible = False
        '
        'ViewsCtl
        '
        Me.ViewsCtl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ViewsCtl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ViewsCtl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.V_Type, Me.V_Name})
        Me.ViewsCtl.FullRowSelect = True
        Me.ViewsCtl.HideSelection = False
        Me.ViewsCtl.Location = New System.Drawing.Point(0, 48)
        Me.ViewsCtl.MultiSelect = False
        Me.ViewsCtl.Name = "ViewsCtl"
        Me.ViewsCtl.Size = New System.Drawing.Size(624, 413)
        Me.ViewsCtl.TabIndex = 0
        Me.ViewsCtl.UseCompatibleStateImageBehavior = False
        Me.ViewsCtl.View = System.Windows.Forms.View.Details
        '
        'V_Type
        '
        Me.V_Type.Text = "Type"
        Me.V_Type.Width = 132
        '
        'V_Name
        '
        Me.V_Name.Text = "Name"
        Me.V_Name.Width = 471
        '
        'AddCtl
        '
        Me.AddCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.AddCtl.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddCtl.Location = New System.Drawing.Point(632, 200)
        Me.AddCtl.Name = "AddCtl"
        Me.AddCtl.Size = New System.Drawing.Size(73, 23)
        Me.AddCtl.TabIndex = 1
        Me.AddCtl.Text = "Add.."
        Me.AddCtl.UseVisualStyleBackColor = True
        '
        'RemoveCtl
        '
        Me.RemoveCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.RemoveCtl.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RemoveCtl.Location = New System.Drawing.Point(632, 256)
        Me.RemoveCtl.Name = "RemoveCtl"
        Me.RemoveCtl.Size = New System.Drawing.Size(73, 23)
        Me.RemoveCtl.TabIndex = 3
        Me.RemoveCtl.Text = "Remove"
        Me.RemoveCtl.UseVisualStyleBackColor = True
        '
        'EditCtl
        '
        Me.EditCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.EditCtl.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.EditCtl.Location = New System.Drawing.Point(632, 228)
        Me.EditCtl.Name = "EditCtl"
        Me.EditCtl.Size = New System.Drawing.Size(73, 23)
        Me.EditCtl.TabIndex = 2
        Me.EditCtl.Text = "Edit..."
        Me.EditCtl.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'DefaultCtl
        '
        Me.DefaultCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.DefaultCtl.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.DefaultCtl.Location = New System.Drawing.Point(632, 284)
        Me.DefaultCtl.Name = "DefaultCtl"
        Me.DefaultCtl.Size = New System.Drawing.Size(73, 23)
        Me.DefaultCtl.TabIndex = 4
        Me.DefaultCtl.Text = "Default"
        Me.DefaultCtl.UseVisualStyleBackColor = True
        '
        'Views
        '
        Me.AcceptButton = Me.ButtonCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(712, 501)
        Me.Controls.Add(Me.ViewsCtl)
        Me.Controls.Add(Me.AddCtl)
        Me.Controls.Add(Me.DefaultCtl)
        Me.Controls.Add(Me.EditCtl)
        Me.Controls.Add(Me.RemoveCtl)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "Views"
        Me.Text = "Manage Cube Views"
        Me.Controls.SetChildIndex(Me.RemoveCtl, 0)
        Me.Controls.SetChildIndex(Me.EditCtl, 0)
        Me.Controls.SetChildIndex(Me.DefaultCtl, 0)
        Me.Controls.SetChildIndex(Me.AddCtl, 0)
        Me.Controls.SetChildIndex(Me.ViewsCtl, 0)
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ViewsCtl As System.Windows.Forms.ListView
    Friend WithEvents V_Type As System.Windows.Forms.ColumnHeader
    Friend WithEvents V_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents AddCtl As System.Windows.Forms.Button
    Friend WithEvents RemoveCtl As System.Windows.Forms.Button
    Friend WithEvents EditCtl As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents DefaultCtl As System.Windows.Forms.Button
End Class
End Namespace
