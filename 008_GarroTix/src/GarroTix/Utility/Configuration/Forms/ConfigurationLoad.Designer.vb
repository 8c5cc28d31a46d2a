Namespace GarroTix.Utility.Configuration.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigurationLoad
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigurationLoad))
        Me.MasterCatalogsCtl = New System.Windows.Forms.CheckBox
        Me.RegisteredConnectionsCtl = New System.Windows.Forms.CheckBox
        Me.ControlPanelsCtl = New System.Windows.Forms.CheckBox
        Me.TableStylesCtl = New System.Windows.Forms.CheckBox
        Me.GraphStylesCtl = New System.Windows.Forms.CheckBox
        Me.OkCtl = New System.Windows.Forms.Button
        Me.CancelCtl = New System.Windows.Forms.Button
        Me.CubeViewsCtl = New System.Windows.Forms.CheckBox
        Me.DesignerSettingsCtl = New System.Windows.Forms.CheckBox
        Me.CheckBoxControlPanelDefault = New System.Windows.Forms.CheckBox
        Me.CheckBoxCubePlayerSettings = New System.Windows.Forms.CheckBox
        Me.CheckBoxDocumentationFilePath = New System.Windows.Forms.CheckBox
        Me.CheckBoxExcelFilePath = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'MasterCatalogsCtl
        '
        Me.MasterCatalogsCtl.AutoSize = True
        Me.MasterCatalogsCtl.Checked = True
        Me.MasterCatalogsCtl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MasterCatalogsCtl.Location = New System.Drawing.Point(12, 34)
        Me.MasterCatalogsCtl.Name = "MasterCatalogsCtl"
        Me.MasterCatalogsCtl.Size = New System.Drawing.Size(102, 17)
        Me.MasterCatalogsCtl.TabIndex = 0
        Me.MasterCatalogsCtl.Text = "Master Catalogs"
        Me.MasterCatalogsCtl.UseVisualStyleBackColor = True
        '
        'RegisteredConnectionsCtl
        '
        Me.RegisteredConnectionsCtl.AutoSize = True
        Me.RegisteredConnectionsCtl.Checked = True
        Me.RegisteredConnectionsCtl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RegisteredConnectionsCtl.Location = New System.Drawing.Point(12, 82)
        Me.RegisteredConnectionsCtl.Name = "RegisteredConnectionsCtl"
        Me.RegisteredConnectionsCtl.Size = New System.Drawing.Size(139, 17)
        Me.RegisteredConnectionsCtl.TabIndex = 2
        Me.RegisteredConnectionsCtl.Text = "Registered Connections"
        Me.RegisteredConnectionsCtl.UseVisualStyleBackColor = True
        '
        'ControlPanelsCtl
        '
        Me.ControlPanelsCtl.AutoSize = True
        Me.ControlPanelsCtl.Checked = True
        Me.ControlPanelsCtl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ControlPanelsCtl.Location = New System.Drawing.Point(12, 122)
        Me.ControlPanelsCtl.Name = "ControlPanelsCtl"
        Me.ControlPanelsCtl.Size = New System.Drawing.Size(94, 17)
        Me.ControlPanelsCtl.TabIndex = 3
        Me.ControlPanelsCtl.Text = "Control Panels"
        Me.ControlPanelsCtl.UseVisualStyleBackColor = True
        '
        'TableStylesCtl
        '
        Me.TableStylesCtl.AutoSize = True
        Me.TableStylesCtl.Checked = True
        Me.TableStylesCtl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TableStylesCtl.Location = New System.Drawing.Point(12, 251)
        Me.TableStylesCtl.Name = "TableStylesCtl"
        Me.TableStylesCtl.Size = New System.Drawing.Size(84, 17)
        Me.TableStylesCtl.TabIndex = 4
        Me.TableStylesCtl.Text = "Table Styles"
        Me.TableStylesCtl.UseVisualStyleBackColor = True
        '
        'GraphStylesCtl
        '
        Me.GraphStylesCtl.AutoSize = True
        Me.GraphStylesCtl.Checked = True
        Me.GraphStylesCtl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GraphStylesCtl.Location = New System.Drawing.Point(12, 275)
        Me.GraphStylesCtl.Name = "GraphStylesCtl"
        Me.GraphStylesCtl.Size = New System.Drawing.Size(86, 17)
        Me.GraphStylesCtl.TabIndex = 5
        Me.GraphStylesCtl.Text = "Graph Styles"
        Me.GraphStylesCtl.UseVisualStyleBackColor = True
        '
        'OkCtl
        '
        Me.OkCtl.Location = New System.Drawing.Point(105, 334)
        Me.OkCtl.Name = "OkCtl"
        Me.OkCtl.Size = New System.Drawing.Size(73, 23)
        Me.OkCtl.TabIndex = 7
        Me.OkCtl.Text = "Ok"
        Me.OkCtl.UseVisualStyleBackColor = True
        '
        'CancelCtl
        '
        Me.CancelCtl.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelCtl.Location = New System.Drawing.Point(185, 334)
        Me.CancelCtl.Name = "CancelCtl"
        Me.CancelCtl.Size = New System.Drawing.Size(73, 23)
        Me.CancelCtl.TabIndex = 8
        Me.CancelCtl.Text = "Cancel"
        Me.CancelCtl.UseVisualStyleBackColor = True
        '
        'CubeViewsCtl
        '
        Me.CubeViewsCtl.AutoSize = True
        Me.CubeViewsCtl.Checked = True
        Me.CubeViewsCtl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CubeViewsCtl.Location = New System.Drawing.Point(12, 299)
        Me.CubeViewsCtl.Name = "CubeViewsCtl"
        Me.CubeViewsCtl.Size = New System.Drawing.Size(82, 17)
        Me.CubeViewsCtl.TabIndex = 6
        Me.CubeViewsCtl.Text = "Cube Views"
        Me.CubeViewsCtl.UseVisualStyleBackColor = True
        '
        'DesignerSettingsCtl
        '
        Me.DesignerSettingsCtl.AutoSize = True
        Me.DesignerSettingsCtl.Checked = True
        Me.DesignerSettingsCtl.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DesignerSettingsCtl.Location = New System.Drawing.Point(12, 58)
        Me.DesignerSettingsCtl.Name = "DesignerSettingsCtl"
        Me.DesignerSettingsCtl.Size = New System.Drawing.Size(109, 17)
        Me.DesignerSettingsCtl.TabIndex = 1
        Me.DesignerSettingsCtl.Text = "Designer Settings"
        Me.DesignerSettingsCtl.UseVisualStyleBackColor = True
        '
        'CheckBoxControlPanelDefault
        '
        Me.CheckBoxControlPanelDefault.AutoSize = True
        Me.CheckBoxControlPanelDefault.Checked = True
        Me.CheckBoxControlPanelDefault.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxControlPanelDefault.Location = New System.Drawing.Point(12, 145)
        Me.CheckBoxControlPanelDefault.Name = "CheckBoxControlPanelDefault"
        Me.CheckBoxControlPanelDefault.Size = New System.Drawing.Size(126, 17)
        Me.CheckBoxControlPanelDefault.TabIndex = 9
        Me.CheckBoxControlPanelDefault.Text = "Control Panel Default"
        Me.CheckBoxControlPanelDefault.UseVisualStyleBackColor = True
        '
        'CheckBoxCubePlayerSettings
        '
        Me.CheckBoxCubePlayerSettings.AutoSize = True
        Me.CheckBoxCubePlayerSettings.Checked = True
        Me.CheckBoxCubePlayerSettings.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxCubePlayerSettings.Location = New System.Drawing.Point(12, 12)
        Me.CheckBoxCubePlayerSettings.Name = "CheckBoxCubePlayerSettings"
        Me.CheckBoxCubePlayerSettings.Size = New System.Drawing.Size(121, 17)
        Me.CheckBoxCubePlayerSettings.TabIndex = 10
        Me.CheckBoxCubePlayerSettings.Text = "CubePlayer Settings"
        Me.CheckBoxCubePlayerSettings.UseVisualStyleBackColor = True
        '
        'CheckBoxDocumentationFilePath
        '
        Me.CheckBoxDocumentationFilePath.AutoSize = True
        Me.CheckBoxDocumentationFilePath.Checked = True
        Me.CheckBoxDocumentationFilePath.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxDocumentationFilePath.Location = New System.Drawing.Point(12, 203)
        Me.CheckBoxDocumentationFilePath.Name = "CheckBoxDocumentationFilePath"
        Me.CheckBoxDocumentationFilePath.Size = New System.Drawing.Size(142, 17)
        Me.CheckBoxDocumentationFilePath.TabIndex = 12
        Me.CheckBoxDocumentationFilePath.Text = "Documentation File Path"
        Me.CheckBoxDocumentationFilePath.UseVisualStyleBackColor = True
        '
        'CheckBoxExcelFilePath
        '
        Me.CheckBoxExcelFilePath.AutoSize = True
        Me.CheckBoxExcelFilePath.Checked = True
        Me.CheckBoxExcelFilePath.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxExcelFilePath.Location = New System.Drawing.Point(12, 180)
        Me.CheckBoxExcelFilePath.Name = "CheckBoxExcelFilePath"
        Me.CheckBoxExcelFilePath.Size = New System.Drawing.Size(96, 17)
        Me.CheckBoxExcelFilePath.TabIndex = 11
        Me.CheckBoxExcelFilePath.Text = "Excel File Path"
        Me.CheckBoxExcelFilePath.UseVisualStyleBackColor = True
        '
        'ConfigurationLoad
        '
        Me.AcceptButton = Me.OkCtl
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.CancelCtl
        Me.ClientSize = New System.Drawing.Size(270, 380)
        Me.Controls.Add(Me.CheckBoxDocumentationFilePath)
        Me.Controls.Add(Me.CheckBoxExcelFilePath)
        Me.Controls.Add(Me.CheckBoxCubePlayerSettings)
        Me.Controls.Add(Me.CheckBoxControlPanelDefault)
        Me.Controls.Add(Me.DesignerSettingsCtl)
        Me.Controls.Add(Me.CubeViewsCtl)
        Me.Controls.Add(Me.CancelCtl)
        Me.Controls.Add(Me.OkCtl)
        Me.Controls.Add(Me.GraphStylesCtl)
        Me.Controls.Add(Me.TableStylesCtl)
        Me.Controls.Add(Me.ControlPanelsCtl)
        Me.Controls.Add(Me.RegisteredConnectionsCtl)
        Me.Controls.Add(Me.MasterCatalogsCtl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConfigurationLoad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Load Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MasterCatalogsCtl As System.Windows.Forms.CheckBox
    Friend WithEvents RegisteredConnectionsCtl As System.Windows.Forms.CheckBox
    Friend WithEvents ControlPanelsCtl As System.Windows.Forms.CheckBox
    Friend WithEvents TableStylesCtl As System.Windows.Forms.CheckBox
    Friend WithEvents GraphStylesCtl As System.Windows.Forms.CheckBox
    Friend WithEvents OkCtl As System.Windows.Forms.Button
    Friend WithEvents CancelCtl As System.Windows.Forms.Button
    Friend WithEvents CubeViewsCtl As System.Windows.Forms.CheckBox
    Friend WithEvents DesignerSettingsCtl As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxControlPanelDefault As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxCubePlayerSettings As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDocumentationFilePath As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxExcelFilePath As System.Windows.Forms.CheckBox
End Class
End Namespace
