Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectMeasureGroup
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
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
        Me.components = New System.ComponentModel.Container()
        Me.ListViewControl = New System.Windows.Forms.ListView()
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonNewGroup = New System.Windows.Forms.Button()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.DrawBounds = New System.Drawing.Rectangle(0, 0, 526, 50)
        Me.PanelTop.PanelText = "Measure Group"
        Me.PanelTop.Size = New System.Drawing.Size(526, 50)
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonNewGroup)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 313)
        Me.PanelBottom.Size = New System.Drawing.Size(526, 40)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonNewGroup, 0)
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Location = New System.Drawing.Point(426, 7)
        '
        'ButtonOk
        '
        Me.ButtonOk.Location = New System.Drawing.Point(324, 7)
        '
        'ListViewControl
        '
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 50)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(526, 263)
        Me.ListViewControl.TabIndex = 8
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 445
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
        'ButtonNewGroup
        '
        Me.ButtonNewGroup.Location = New System.Drawing.Point(92, 7)
        Me.ButtonNewGroup.Name = "ButtonNewGroup"
        Me.ButtonNewGroup.Size = New System.Drawing.Size(158, 26)
        Me.ButtonNewGroup.TabIndex = 5
        Me.ButtonNewGroup.Text = "New Group..."
        Me.ButtonNewGroup.UseVisualStyleBackColor = True
        '
        'DialogSelectMeasureGroup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 353)
        Me.Controls.Add(Me.ListViewControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "DialogSelectMeasureGroup"
        Me.Text = "Select..."
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ButtonNewGroup As System.Windows.Forms.Button
End Class
End Namespace
