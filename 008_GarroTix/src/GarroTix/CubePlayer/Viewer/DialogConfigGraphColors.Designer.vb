Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogConfigGraphColors
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogConfigGraphColors))
        Me.TextBoxDefault = New System.Windows.Forms.TextBox
        Me.LabelDefault = New System.Windows.Forms.Label
        Me.ButtonDefault = New System.Windows.Forms.Button
        Me.ButtonSave = New System.Windows.Forms.Button
        Me.ButtonSelect = New System.Windows.Forms.Button
        Me.LabelDefinedColors = New System.Windows.Forms.Label
        Me.TextBoxSchemaName = New System.Windows.Forms.TextBox
        Me.LabelName = New System.Windows.Forms.Label
        Me.GridQueryResults = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.cboColorSchema = New System.Windows.Forms.ComboBox
        Me.LabelColorSchemas = New System.Windows.Forms.Label
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.ButtonDelete = New System.Windows.Forms.Button
        Me.ButtonExport = New System.Windows.Forms.Button
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuExportMyCatalog = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuExportMasterCatalog = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelBottom.SuspendLayout()
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PopupMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 542, 50)
        Me.PanelTop.PanelFont = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelText = "Graph Color Schema"
        Me.PanelTop.Size = New System.Drawing.Size(542, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 446)
        Me.PanelBottom.Size = New System.Drawing.Size(542, 40)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(190, 7)
        Me.ButtonCancel.Visible = False
        '
        'ButtonOk
        '
        Me.ButtonOk.Enabled = True
        Me.ButtonOk.Location = New System.Drawing.Point(446, 7)
        '
        'TextBoxDefault
        '
        Me.TextBoxDefault.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxDefault.BackColor = System.Drawing.Color.LightYellow
        Me.TextBoxDefault.Location = New System.Drawing.Point(86, 103)
        Me.TextBoxDefault.Name = "TextBoxDefault"
        Me.TextBoxDefault.ReadOnly = True
        Me.TextBoxDefault.Size = New System.Drawing.Size(448, 21)
        Me.TextBoxDefault.TabIndex = 38
        '
        'LabelDefault
        '
        Me.LabelDefault.Location = New System.Drawing.Point(6, 108)
        Me.LabelDefault.Name = "LabelDefault"
        Me.LabelDefault.Size = New System.Drawing.Size(72, 16)
        Me.LabelDefault.TabIndex = 37
        Me.LabelDefault.Text = "Default"
        '
        'ButtonDefault
        '
        Me.ButtonDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonDefault.Enabled = False
        Me.ButtonDefault.Location = New System.Drawing.Point(6, 417)
        Me.ButtonDefault.Name = "ButtonDefault"
        Me.ButtonDefault.Size = New System.Drawing.Size(118, 24)
        Me.ButtonDefault.TabIndex = 36
        Me.ButtonDefault.Text = "Set as default"
        '
        'ButtonSave
        '
        Me.ButtonSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonSave.Enabled = False
        Me.ButtonSave.Location = New System.Drawing.Point(129, 417)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(99, 24)
        Me.ButtonSave.TabIndex = 35
        Me.ButtonSave.Text = "Save"
        '
        'ButtonSelect
        '
        Me.ButtonSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSelect.BackColor = System.Drawing.Color.NavajoWhite
        Me.ButtonSelect.Enabled = False
        Me.ButtonSelect.Location = New System.Drawing.Point(441, 417)
        Me.ButtonSelect.Name = "ButtonSelect"
        Me.ButtonSelect.Size = New System.Drawing.Size(93, 24)
        Me.ButtonSelect.TabIndex = 34
        Me.ButtonSelect.Text = "Select..."
        Me.ButtonSelect.UseVisualStyleBackColor = False
        '
        'LabelDefinedColors
        '
        Me.LabelDefinedColors.Location = New System.Drawing.Point(6, 131)
        Me.LabelDefinedColors.Name = "LabelDefinedColors"
        Me.LabelDefinedColors.Size = New System.Drawing.Size(176, 16)
        Me.LabelDefinedColors.TabIndex = 33
        Me.LabelDefinedColors.Text = "Defined Graph Colors"
        '
        'TextBoxSchemaName
        '
        Me.TextBoxSchemaName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxSchemaName.BackColor = System.Drawing.Color.LightYellow
        Me.TextBoxSchemaName.Location = New System.Drawing.Point(86, 79)
        Me.TextBoxSchemaName.Name = "TextBoxSchemaName"
        Me.TextBoxSchemaName.ReadOnly = True
        Me.TextBoxSchemaName.Size = New System.Drawing.Size(344, 21)
        Me.TextBoxSchemaName.TabIndex = 32
        '
        'LabelName
        '
        Me.LabelName.Location = New System.Drawing.Point(6, 84)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(64, 16)
        Me.LabelName.TabIndex = 31
        Me.LabelName.Text = "Name"
        '
        'GridQueryResults
        '
        Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridQueryResults.AllowEditing = False
        Me.GridQueryResults.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridQueryResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridQueryResults.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.GridQueryResults.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridQueryResults.HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
        Me.GridQueryResults.Location = New System.Drawing.Point(6, 150)
        Me.GridQueryResults.Name = "GridQueryResults"
        Me.GridQueryResults.Rows.Count = 0
        Me.GridQueryResults.Rows.DefaultSize = 18
        Me.GridQueryResults.Rows.Fixed = 0
        Me.GridQueryResults.ShowSort = False
        Me.GridQueryResults.Size = New System.Drawing.Size(528, 261)
        Me.GridQueryResults.StyleInfo = resources.GetString("GridQueryResults.StyleInfo")
        Me.GridQueryResults.TabIndex = 30
        '
        'cboColorSchema
        '
        Me.cboColorSchema.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboColorSchema.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboColorSchema.Location = New System.Drawing.Point(86, 55)
        Me.cboColorSchema.Name = "cboColorSchema"
        Me.cboColorSchema.Size = New System.Drawing.Size(448, 21)
        Me.cboColorSchema.TabIndex = 29
        '
        'LabelColorSchemas
        '
        Me.LabelColorSchemas.Location = New System.Drawing.Point(6, 58)
        Me.LabelColorSchemas.Name = "LabelColorSchemas"
        Me.LabelColorSchemas.Size = New System.Drawing.Size(80, 16)
        Me.LabelColorSchemas.TabIndex = 28
        Me.LabelColorSchemas.Text = "Schemas"
        '
        'ButtonDelete
        '
        Me.ButtonDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDelete.Enabled = False
        Me.ButtonDelete.Location = New System.Drawing.Point(436, 78)
        Me.ButtonDelete.Name = "ButtonDelete"
        Me.ButtonDelete.Size = New System.Drawing.Size(99, 24)
        Me.ButtonDelete.TabIndex = 39
        Me.ButtonDelete.Text = "Delete"
        '
        'ButtonExport
        '
        Me.ButtonExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonExport.BackColor = System.Drawing.Color.LemonChiffon
        Me.ButtonExport.Enabled = False
        Me.ButtonExport.Location = New System.Drawing.Point(234, 417)
        Me.ButtonExport.Name = "ButtonExport"
        Me.ButtonExport.Size = New System.Drawing.Size(168, 24)
        Me.ButtonExport.TabIndex = 40
        Me.ButtonExport.Text = "Export to Catalog..."
        Me.ButtonExport.UseVisualStyleBackColor = False
        '
        'PopupMenu
        '
        Me.PopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuExportMyCatalog, Me.MenuExportMasterCatalog})
        Me.PopupMenu.Name = "ContextMenuStrip1"
        Me.PopupMenu.Size = New System.Drawing.Size(171, 48)
        '
        'MenuExportMyCatalog
        '
        Me.MenuExportMyCatalog.Name = "MenuExportMyCatalog"
        Me.MenuExportMyCatalog.Size = New System.Drawing.Size(170, 22)
        Me.MenuExportMyCatalog.Text = "My Catalog..."
        '
        'MenuExportMasterCatalog
        '
        Me.MenuExportMasterCatalog.Name = "MenuExportMasterCatalog"
        Me.MenuExportMasterCatalog.Size = New System.Drawing.Size(170, 22)
        Me.MenuExportMasterCatalog.Text = "Master Catalog..."
        '
        'DialogConfigGraphColors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 486)
        Me.Controls.Add(Me.ButtonExport)
        Me.Controls.Add(Me.ButtonDelete)
        Me.Controls.Add(Me.TextBoxDefault)
        Me.Controls.Add(Me.LabelDefault)
        Me.Controls.Add(Me.ButtonDefault)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonSelect)
        Me.Controls.Add(Me.LabelDefinedColors)
        Me.Controls.Add(Me.TextBoxSchemaName)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.GridQueryResults)
        Me.Controls.Add(Me.cboColorSchema)
        Me.Controls.Add(Me.LabelColorSchemas)
        Me.Name = "DialogConfigGraphColors"
        Me.Text = "Graph Color Schema"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.LabelColorSchemas, 0)
        Me.Controls.SetChildIndex(Me.cboColorSchema, 0)
        Me.Controls.SetChildIndex(Me.GridQueryResults, 0)
        Me.Controls.SetChildIndex(Me.LabelName, 0)
        Me.Controls.SetChildIndex(Me.TextBoxSchemaName, 0)
        Me.Controls.SetChildIndex(Me.LabelDefinedColors, 0)
        Me.Controls.SetChildIndex(Me.ButtonSelect, 0)
        Me.Controls.SetChildIndex(Me.ButtonSave, 0)
        Me.Controls.SetChildIndex(Me.ButtonDefault, 0)
        Me.Controls.SetChildIndex(Me.LabelDefault, 0)
        Me.Controls.SetChildIndex(Me.TextBoxDefault, 0)
        Me.Controls.SetChildIndex(Me.ButtonDelete, 0)
        Me.Controls.SetChildIndex(Me.ButtonExport, 0)
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PopupMenu.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxDefault As System.Windows.Forms.TextBox
    Friend WithEvents LabelDefault As System.Windows.Forms.Label
    Friend WithEvents ButtonDefault As System.Windows.Forms.Button
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonSelect As System.Windows.Forms.Button
    Friend WithEvents LabelDefinedColors As System.Windows.Forms.Label
    Friend WithEvents TextBoxSchemaName As System.Windows.Forms.TextBox
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cboColorSchema As System.Windows.Forms.ComboBox
    Friend WithEvents LabelColorSchemas As System.Windows.Forms.Label
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents ButtonDelete As System.Windows.Forms.Button
    Friend WithEvents ButtonExport As System.Windows.Forms.Button
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuExportMyCatalog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExportMasterCatalog As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
