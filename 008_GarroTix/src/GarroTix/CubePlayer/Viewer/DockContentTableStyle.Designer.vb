Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockContentTableStyle
    Inherits GarroTix.DockingManager.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DockContentTableStyle))
        Me.QuerySettingsTable = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableProperty
        Me.SuspendLayout()
        '
        'QuerySettingsTable
        '
        Me.QuerySettingsTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.QuerySettingsTable.BackgroundImage = CType(resources.GetObject("QuerySettingsTable.BackgroundImage"), System.Drawing.Image)
        Me.QuerySettingsTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QuerySettingsTable.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.QuerySettingsTable.Location = New System.Drawing.Point(0, 0)
        Me.QuerySettingsTable.Name = "QuerySettingsTable"
        Me.QuerySettingsTable.SelectedLanguage = GarroTix.Connectors.MSOlap80.Constants.LanguageEnum.English_GB
        Me.QuerySettingsTable.Size = New System.Drawing.Size(1016, 270)
        Me.QuerySettingsTable.TabIndex = 1
        '
        'DockContentTableStyle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1016, 270)
        Me.Controls.Add(Me.QuerySettingsTable)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "DockContentTableStyle"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
        Me.TabText = "Table Style"
        Me.Text = "Table Style"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents QuerySettingsTable As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableProperty

End Class
End Namespace
