Namespace GarroTix.Utility.Configuration.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Configuration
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Configuration))
        Me.DataCtl = New System.Windows.Forms.ListView()
        Me.C_Name = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DataAddCtl = New System.Windows.Forms.Button()
        Me.DataEditCtl = New System.Windows.Forms.Button()
        Me.DataDeleteCtl = New System.Windows.Forms.Button()
        Me.LoadCtl = New System.Windows.Forms.Button()
        Me.OpenCtl = New System.Windows.Forms.Button()
        Me.SaveCtl = New System.Windows.Forms.Button()
        Me.SaveAsCtl = New System.Windows.Forms.Button()
        Me.ImportCtl = New System.Windows.Forms.Button()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.LoadMenu = New System.Windows.Forms.ToolStripButton()
        Me.OpenMenu = New System.Windows.Forms.ToolStripButton()
        Me.SaveMenu = New System.Windows.Forms.ToolStripButton()
        Me.SaveAsMenu = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataCtl
        '
        Me.DataCtl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.DataCtl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.C_Name})
        Me.DataCtl.Location = New System.Drawing.Point(8, 32)
        Me.DataCtl.Name = "DataCtl"
        Me.DataCtl.Size = New System.Drawing.Size(560, 544)
        Me.DataCtl.TabIndex = 0
        Me.DataCtl.UseCompatibleStateImageBehavior = False
        Me.DataCtl.View = System.Windows.Forms.View.Details
        '
        'C_Name
        '
        Me.C_Name.Text = "Name"
        Me.C_Name.Width = 532
        '
        'DataAddCtl
        '
        Me.DataAddCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.DataAddCtl.Location = New System.Drawing.Point(576, 180)
        Me.DataAddCtl.Name = "DataAddCtl"
        Me.DataAddCtl.Size = New System.Drawing.Size(73, 23)
        Me.DataAddCtl.TabIndex = 10
        Me.DataAddCtl.Text = "Add..."
        Me.DataAddCtl.UseVisualStyleBackColor = True
        Me.DataAddCtl.Visible = False
        '
        'DataEditCtl
        '
        Me.DataEditCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.DataEditCtl.Location = New System.Drawing.Point(576, 208)
        Me.DataEditCtl.Name = "DataEditCtl"
        Me.DataEditCtl.Size = New System.Drawing.Size(73, 23)
        Me.DataEditCtl.TabIndex = 11
        Me.DataEditCtl.Text = "Edit..."
        Me.DataEditCtl.UseVisualStyleBackColor = True
        Me.DataEditCtl.Visible = False
        '
        'DataDeleteCtl
        '
        Me.DataDeleteCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.DataDeleteCtl.Location = New System.Drawing.Point(576, 296)
        Me.DataDeleteCtl.Name = "DataDeleteCtl"
        Me.DataDeleteCtl.Size = New System.Drawing.Size(73, 23)
        Me.DataDeleteCtl.TabIndex = 12
        Me.DataDeleteCtl.Text = "Delete"
        Me.DataDeleteCtl.UseVisualStyleBackColor = True
        '
        'LoadCtl
        '
        Me.LoadCtl.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LoadCtl.Location = New System.Drawing.Point(576, 68)
        Me.LoadCtl.Name = "LoadCtl"
        Me.LoadCtl.Size = New System.Drawing.Size(73, 23)
        Me.LoadCtl.TabIndex = 25
        Me.LoadCtl.Text = "Load..."
        Me.LoadCtl.UseVisualStyleBackColor = True
        Me.LoadCtl.Visible = False
        '
        'OpenCtl
        '
        Me.OpenCtl.Location = New System.Drawing.Point(576, 96)
        Me.OpenCtl.Name = "OpenCtl"
        Me.OpenCtl.Size = New System.Drawing.Size(73, 23)
        Me.OpenCtl.TabIndex = 26
        Me.OpenCtl.Text = "Open..."
        Me.OpenCtl.UseVisualStyleBackColor = True
        Me.OpenCtl.Visible = False
        '
        'SaveCtl
        '
        Me.SaveCtl.Location = New System.Drawing.Point(576, 124)
        Me.SaveCtl.Name = "SaveCtl"
        Me.SaveCtl.Size = New System.Drawing.Size(73, 23)
        Me.SaveCtl.TabIndex = 27
        Me.SaveCtl.Text = "Save"
        Me.SaveCtl.UseVisualStyleBackColor = True
        Me.SaveCtl.Visible = False
        '
        'SaveAsCtl
        '
        Me.SaveAsCtl.Location = New System.Drawing.Point(576, 152)
        Me.SaveAsCtl.Name = "SaveAsCtl"
        Me.SaveAsCtl.Size = New System.Drawing.Size(73, 23)
        Me.SaveAsCtl.TabIndex = 28
        Me.SaveAsCtl.Text = "Save As..."
        Me.SaveAsCtl.UseVisualStyleBackColor = True
        Me.SaveAsCtl.Visible = False
        '
        'ImportCtl
        '
        Me.ImportCtl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImportCtl.Location = New System.Drawing.Point(576, 40)
        Me.ImportCtl.Name = "ImportCtl"
        Me.ImportCtl.Size = New System.Drawing.Size(73, 23)
        Me.ImportCtl.TabIndex = 29
        Me.ImportCtl.Text = "Import..."
        Me.ImportCtl.UseVisualStyleBackColor = True
        Me.ImportCtl.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadMenu, Me.OpenMenu, Me.SaveMenu, Me.SaveAsMenu})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(656, 25)
        Me.ToolStrip1.TabIndex = 30
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'LoadMenu
        '
        Me.LoadMenu.Image = CType(resources.GetObject("LoadMenu.Image"), System.Drawing.Image)
        Me.LoadMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LoadMenu.Name = "LoadMenu"
        Me.LoadMenu.Size = New System.Drawing.Size(62, 22)
        Me.LoadMenu.Text = "Load..."
        '
        'OpenMenu
        '
        Me.OpenMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenMenu.Image = CType(resources.GetObject("OpenMenu.Image"), System.Drawing.Image)
        Me.OpenMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenMenu.Name = "OpenMenu"
        Me.OpenMenu.Size = New System.Drawing.Size(23, 22)
        Me.OpenMenu.Text = "Open..."
        '
        'SaveMenu
        '
        Me.SaveMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveMenu.Image = CType(resources.GetObject("SaveMenu.Image"), System.Drawing.Image)
        Me.SaveMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveMenu.Name = "SaveMenu"
        Me.SaveMenu.Size = New System.Drawing.Size(23, 22)
        Me.SaveMenu.Text = "Save"
        '
        'SaveAsMenu
        '
        Me.SaveAsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveAsMenu.Image = CType(resources.GetObject("SaveAsMenu.Image"), System.Drawing.Image)
        Me.SaveAsMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveAsMenu.Name = "SaveAsMenu"
        Me.SaveAsMenu.Size = New System.Drawing.Size(23, 22)
        Me.SaveAsMenu.Text = "Save As..."
        '
        'Configuration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(656, 582)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.ImportCtl)
        Me.Controls.Add(Me.SaveAsCtl)
        Me.Controls.Add(Me.SaveCtl)
        Me.Controls.Add(Me.OpenCtl)
        Me.Controls.Add(Me.LoadCtl)
        Me.Controls.Add(Me.DataDeleteCtl)
        Me.Controls.Add(Me.DataEditCtl)
        Me.Controls.Add(Me.DataAddCtl)
        Me.Controls.Add(Me.DataCtl)
        Me.KeyPreview = True
        Me.Name = "Configuration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataCtl As System.Windows.Forms.ListView
    Friend WithEvents DataAddCtl As System.Windows.Forms.Button
    Friend WithEvents DataEditCtl As System.Windows.Forms.Button
    Friend WithEvents DataDeleteCtl As System.Windows.Forms.Button
    Friend WithEvents LoadCtl As System.Windows.Forms.Button
    Friend WithEvents OpenCtl As System.Windows.Forms.Button
    Friend WithEvents SaveCtl As System.Windows.Forms.Button
    Friend WithEvents SaveAsCtl As System.Windows.Forms.Button
    Friend WithEvents C_Name As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImportCtl As System.Windows.Forms.Button
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents LoadMenu As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenMenu As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveMenu As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveAsMenu As System.Windows.Forms.ToolStripButton
End Class
End Namespace
