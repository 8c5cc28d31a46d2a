Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogImportFromMasterCatalog
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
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
        Me.ListViewMasterCatalogs = New GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView
        Me.SuperHeader1 = New GarroTix.Controls.ControlBase.SuperHeader(Me.components)
        Me.LabelCatalogLocationFixed = New System.Windows.Forms.Label
        Me.LabelCatalogLocation = New System.Windows.Forms.Label
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 471, 50)
        Me.PanelTop.PanelText = "Master Catalog"
        Me.PanelTop.Size = New System.Drawing.Size(471, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 265)
        Me.PanelBottom.Size = New System.Drawing.Size(471, 40)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.Location = New System.Drawing.Point(380, 7)
        Me.ButtonCancel.Size = New System.Drawing.Size(85, 26)
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.Location = New System.Drawing.Point(286, 7)
        '
        'ListViewMasterCatalogs
        '
        Me.ListViewMasterCatalogs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewMasterCatalogs.BackColor = System.Drawing.SystemColors.Control
        Me.ListViewMasterCatalogs.ControlBottomOffset = 0
        Me.ListViewMasterCatalogs.ControlLeftOffset = 0
        Me.ListViewMasterCatalogs.ControlRightOffset = 0
        Me.ListViewMasterCatalogs.ControlTopOffset = 0
        Me.ListViewMasterCatalogs.DrawBorder = True
        Me.ListViewMasterCatalogs.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.ListViewMasterCatalogs.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.ListViewMasterCatalogs.Location = New System.Drawing.Point(12, 114)
        Me.ListViewMasterCatalogs.Name = "ListViewMasterCatalogs"
        Me.ListViewMasterCatalogs.Size = New System.Drawing.Size(444, 138)
        Me.ListViewMasterCatalogs.SuperHeaders.Add(Me.SuperHeader1)
        Me.ListViewMasterCatalogs.TabIndex = 81
        '
        'SuperHeader1
        '
        Me.SuperHeader1.BackColor1 = System.Drawing.Color.RoyalBlue
        Me.SuperHeader1.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperHeader1.DrawBounds = New System.Drawing.Rectangle(1, 0, 442, 21)
        Me.SuperHeader1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.SuperHeader1.Image = Nothing
        Me.SuperHeader1.ImageList = Nothing
        Me.SuperHeader1.ImagePositionLeft = True
        Me.SuperHeader1.Indent = 0
        Me.SuperHeader1.ShowBusy = False
        Me.SuperHeader1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Listview
        Me.SuperHeader1.Tag = Nothing
        Me.SuperHeader1.Text = "Configured Master Catalogs:"
        Me.SuperHeader1.ToolTip = Global.My.Resources.CubePlayerLocalization.String1
        '
        'LabelCatalogLocationFixed
        '
        Me.LabelCatalogLocationFixed.AutoSize = True
        Me.LabelCatalogLocationFixed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelCatalogLocationFixed.Location = New System.Drawing.Point(12, 62)
        Me.LabelCatalogLocationFixed.Name = "LabelCatalogLocationFixed"
        Me.LabelCatalogLocationFixed.Size = New System.Drawing.Size(143, 13)
        Me.LabelCatalogLocationFixed.TabIndex = 82
        Me.LabelCatalogLocationFixed.Text = "Master catalog location:"
        '
        'LabelCatalogLocation
        '
        Me.LabelCatalogLocation.AutoSize = True
        Me.LabelCatalogLocation.Location = New System.Drawing.Point(15, 85)
        Me.LabelCatalogLocation.Name = "LabelCatalogLocation"
        Me.LabelCatalogLocation.Size = New System.Drawing.Size(0, 13)
        Me.LabelCatalogLocation.TabIndex = 83
        '
        'DialogImportFromMasterCatalog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(471, 305)
        Me.Controls.Add(Me.LabelCatalogLocation)
        Me.Controls.Add(Me.LabelCatalogLocationFixed)
        Me.Controls.Add(Me.ListViewMasterCatalogs)
        Me.Name = "DialogImportFromMasterCatalog"
        Me.Text = "Import..."
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.ListViewMasterCatalogs, 0)
        Me.Controls.SetChildIndex(Me.LabelCatalogLocationFixed, 0)
        Me.Controls.SetChildIndex(Me.LabelCatalogLocation, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListViewMasterCatalogs As GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView
    Friend WithEvents SuperHeader1 As GarroTix.Controls.ControlBase.SuperHeader
    Friend WithEvents LabelCatalogLocationFixed As System.Windows.Forms.Label
    Friend WithEvents LabelCatalogLocation As System.Windows.Forms.Label
End Class
End Namespace
