Imports System.Windows.Forms
Imports GarroTix.Controls.ControlBase

Namespace Controls.MSOlap80.AdomdControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MemberPropertySource
    Inherits BaseHeaderListView

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ListViewControl
        '
        Me.ListViewControl.Location = New System.Drawing.Point(1, 22)
        Me.ListViewControl.Size = New System.Drawing.Size(225, 193)
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.SystemColors.Control
        Me.SHTitle.BackColor2 = System.Drawing.SystemColors.Control
        Me.SHTitle.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.None
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 225, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.GradientBlock
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Member Property"
        Me.SHTitle.ToolTip = ""
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'MemberPropertySource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "MemberPropertySource"
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList

End Class
End Namespace
