Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QueryDesignerFunctionSelector
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not PopupMenu Is Nothing Then
                    Try
                        If PopupMenu.Items.Count > 0 Then
                            For Each PopUpItems As ToolStripItem In PopupMenu.Items
                                If Not PopUpItems.Tag Is Nothing Then
                                    PopUpItems.Tag = Nothing
                                End If
                            Next
                        End If
                    Catch ex As Exception
                    End Try
                    If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
                End If
                If Not (components Is Nothing) Then components.Dispose()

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
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.CHFunctionName = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'ListView
        '
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHFunctionName})
        Me.ListViewControl.Location = New System.Drawing.Point(1, 22)
        Me.ListViewControl.Size = New System.Drawing.Size(230, 193)
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SHTitle.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 230, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Boxed
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Set Functions"
        Me.SHTitle.ToolTip = ""
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'QueryDesignerFunctionSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "QueryDesignerFunctionSelector"
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents CHFunctionName As System.Windows.Forms.ColumnHeader

End Class
End Namespace
