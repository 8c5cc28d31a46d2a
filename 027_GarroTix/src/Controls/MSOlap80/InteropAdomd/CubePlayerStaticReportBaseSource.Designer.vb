Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CubePlayerStaticReportBaseSource

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If (Not Me.PopupMenu Is Nothing) AndAlso Me.PopupMenu.Items.Count > 0 Then
                    Me.PopupMenu.Items.Clear()
                End If

                Me.ClearTableStyles()

                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception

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
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImageList16KPI = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32KPI = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.DarkSeaGreen
        Me.SHTitle.BackColor2 = System.Drawing.Color.Green
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 283, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.ShowBusy = False
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Superheaders
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "CubePlayer"
        Me.SHTitle.ToolTip = ""
        '
        'ImageList16Olap
        '
        Me.ImageList16Olap.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16Olap.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16Olap.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList16
        '
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'ImageList16KPI
        '
        Me.ImageList16KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16KPI.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList16KPI.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList32KPI
        '
        Me.ImageList32KPI.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList32KPI.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList32KPI.TransparentColor = System.Drawing.Color.Transparent
        '
        'CubePlayerStaticReportBaseSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Name = "CubePlayerStaticReportBaseSource"
        Me.Size = New System.Drawing.Size(285, 281)
        Me.SuperHeaders.Add(Me.SHTitle)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Public WithEvents ImageList16KPI As System.Windows.Forms.ImageList
    Public WithEvents ImageList32KPI As System.Windows.Forms.ImageList

End Class
End Namespace
