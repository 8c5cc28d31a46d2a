Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ControlKPITableSource
    Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ControlKPITableSource))
        Me.SHTitle = New GarroTix.Controls.ControlBase.SuperHeader
        Me.GridQueryResults = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16KPI = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32KPI = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.LightSteelBlue
        Me.SHTitle.BackColor2 = System.Drawing.Color.SteelBlue
        Me.SHTitle.DrawBounds = New System.Drawing.Rectangle(1, 0, 228, 21)
        Me.SHTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.SHTitle.ForeColor = System.Drawing.Color.White
        Me.SHTitle.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Horizontal
        Me.SHTitle.Image = Nothing
        Me.SHTitle.ImageList = Nothing
        Me.SHTitle.ImagePositionLeft = True
        Me.SHTitle.Indent = 3
        Me.SHTitle.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.GradientApp
        Me.SHTitle.Tag = Nothing
        Me.SHTitle.Text = "Table"
        Me.SHTitle.ToolTip = ""
        '
        'GridQueryResults
        '
        Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridQueryResults.AllowEditing = False
        Me.GridQueryResults.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridQueryResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridQueryResults.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridQueryResults.Location = New System.Drawing.Point(13, 47)
        Me.GridQueryResults.Name = "GridQueryResults"
        Me.GridQueryResults.Rows.Count = 0
        Me.GridQueryResults.Rows.DefaultSize = 18
        Me.GridQueryResults.Rows.Fixed = 0
        Me.GridQueryResults.ShowSort = False
        Me.GridQueryResults.Size = New System.Drawing.Size(200, 184)
        Me.GridQueryResults.StyleInfo = resources.GetString("GridQueryResults.StyleInfo")
        Me.GridQueryResults.TabIndex = 16
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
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
        'ControlKPITableSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridQueryResults)
        Me.Name = "ControlKPITableSource"
        Me.Size = New System.Drawing.Size(230, 243)
        Me.SuperHeaders.Add(Me.SHTitle)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SHTitle As GarroTix.Controls.ControlBase.SuperHeader
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16KPI As System.Windows.Forms.ImageList
    Public WithEvents ImageList32KPI As System.Windows.Forms.ImageList

End Class
End Namespace
