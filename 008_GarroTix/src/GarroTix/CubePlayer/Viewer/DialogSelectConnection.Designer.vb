Imports GarroTix.CubePlayer.CubesPlayer.Viewer

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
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
        Me.PanelTop = New GarroTix.Controls.ControlBase.SuperPanelView()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonNewConnection = New System.Windows.Forms.Button()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonOk = New System.Windows.Forms.Button()
        Me.ListViewControl = New System.Windows.Forms.ListView()
        Me.CHPropertyName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.Color.Transparent
        Me.PanelTop.BackColor1 = System.Drawing.Color.SteelBlue
        Me.PanelTop.BackColor2 = System.Drawing.Color.LightSteelBlue
        Me.PanelTop.CurveMode = GarroTix.Controls.ControlBase.CornerCurveMode.All
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 492, 50)
        Me.PanelTop.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.Vertical
        Me.PanelTop.Image = Nothing
        Me.PanelTop.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PanelTop.ImageList = Nothing
        Me.PanelTop.ImagePositionLeft = True
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.PanelBackgroundImage = Nothing
        Me.PanelTop.PanelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.PanelTop.PanelForeColor = System.Drawing.Color.White
        Me.PanelTop.PanelText = "Select Connection"
        Me.PanelTop.Size = New System.Drawing.Size(492, 50)
        Me.PanelTop.SuperGradientColors = Nothing
        Me.PanelTop.TabIndex = 3
        Me.PanelTop.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.LightSteelBlue
        Me.PanelBottom.Controls.Add(Me.ButtonNewConnection)
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonOk)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 384)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(492, 40)
        Me.PanelBottom.TabIndex = 4
        '
        'ButtonNewConnection
        '
        Me.ButtonNewConnection.Location = New System.Drawing.Point(92, 7)
        Me.ButtonNewConnection.Name = "ButtonNewConnection"
        Me.ButtonNewConnection.Size = New System.Drawing.Size(141, 26)
        Me.ButtonNewConnection.TabIndex = 3
        Me.ButtonNewConnection.Text = "New Connection..."
        Me.ButtonNewConnection.UseVisualStyleBackColor = True
        '
        'ButtonHelp
        '
        Me.ButtonHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonHelp.Location = New System.Drawing.Point(5, 7)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(81, 26)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonCancel.Location = New System.Drawing.Point(392, 7)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(88, 26)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonOk
        '
        Me.ButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ButtonOk.Location = New System.Drawing.Point(298, 7)
        Me.ButtonOk.Name = "ButtonOk"
        Me.ButtonOk.Size = New System.Drawing.Size(88, 26)
        Me.ButtonOk.TabIndex = 0
        Me.ButtonOk.Text = "Accept"
        Me.ButtonOk.UseVisualStyleBackColor = True
        '
        'ListViewControl
        '
        Me.ListViewControl.BackColor = System.Drawing.Color.White
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 50)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(492, 334)
        Me.ListViewControl.TabIndex = 6
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 490
        '
        'DialogSelectConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 424)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListViewControl)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimizeBox = False
        Me.Name = "DialogSelectConnection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Connection"
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelTop As GarroTix.Controls.ControlBase.SuperPanelView
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonNewConnection As System.Windows.Forms.Button
End Class
End Namespace
