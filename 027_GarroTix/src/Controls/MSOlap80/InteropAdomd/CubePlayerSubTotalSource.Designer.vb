Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CubePlayerSubTotalSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl 'UserControl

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CubePlayerSubTotalSource))
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.GridQueryResults = New C1.Win.C1FlexGrid.C1FlexGrid
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.Khaki
        Me.SHTitle.BackColor2 = System.Drawing.Color.DarkKhaki
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 256, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Medium_Center
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Subtotals"
        Me.SHTitle.ToolTip = ""
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "ContextMenuStrip1"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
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
        'GridQueryResults
        '
        Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridQueryResults.AllowEditing = False
        Me.GridQueryResults.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridQueryResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridQueryResults.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridQueryResults.Location = New System.Drawing.Point(30, 42)
        Me.GridQueryResults.Name = "GridQueryResults"
        Me.GridQueryResults.Rows.Count = 0
        Me.GridQueryResults.Rows.DefaultSize = 18
        Me.GridQueryResults.Rows.Fixed = 0
        Me.GridQueryResults.ShowSort = False
        Me.GridQueryResults.Size = New System.Drawing.Size(200, 184)
        Me.GridQueryResults.StyleInfo = resources.GetString("GridQueryResults.StyleInfo")
        Me.GridQueryResults.TabIndex = 17
        '
        'CubePlayerSubTotalSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridQueryResults)
        Me.Name = "CubePlayerSubTotalSource"
        Me.Size = New System.Drawing.Size(258, 245)
        Me.SuperHeaders.Add(Me.SHTitle)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
End Class
End Namespace
