Namespace Dialogs.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogSelectAnalysisIsolateMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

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
        Me.components = New System.ComponentModel.Container()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TSUncheckAll = New System.Windows.Forms.Button()
        Me.TSCheckAll = New System.Windows.Forms.Button()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.ListViewControl = New System.Windows.Forms.ListView()
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader()
        Me.PanelBottom.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = "...Members"
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 376)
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
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel1.Controls.Add(Me.TSUncheckAll)
        Me.Panel1.Controls.Add(Me.TSCheckAll)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(372, 50)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(120, 326)
        Me.Panel1.TabIndex = 8
        '
        'TSUncheckAll
        '
        Me.TSUncheckAll.Location = New System.Drawing.Point(8, 38)
        Me.TSUncheckAll.Name = "TSUncheckAll"
        Me.TSUncheckAll.Size = New System.Drawing.Size(104, 26)
        Me.TSUncheckAll.TabIndex = 1
        Me.TSUncheckAll.Text = "Uncheck All"
        Me.TSUncheckAll.UseVisualStyleBackColor = True
        '
        'TSCheckAll
        '
        Me.TSCheckAll.Location = New System.Drawing.Point(8, 6)
        Me.TSCheckAll.Name = "TSCheckAll"
        Me.TSCheckAll.Size = New System.Drawing.Size(104, 26)
        Me.TSCheckAll.TabIndex = 0
        Me.TSCheckAll.Text = "Check All"
        Me.TSCheckAll.UseVisualStyleBackColor = True
        '
        'Splitter2
        '
        Me.Splitter2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter2.Location = New System.Drawing.Point(368, 50)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(4, 326)
        Me.Splitter2.TabIndex = 9
        Me.Splitter2.TabStop = False
        '
        'ListViewControl
        '
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.CheckBoxes = True
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 50)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(368, 326)
        Me.ListViewControl.TabIndex = 11
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        Me.CHPropertyName.Width = 365
        '
        'DialogSelectAnalysisIsolateMembers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(492, 416)
        Me.Controls.Add(Me.ListViewControl)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "DialogSelectAnalysisIsolateMembers"
        Me.Text = "Select..."
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.Splitter2, 0)
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TSUncheckAll As System.Windows.Forms.Button
    Friend WithEvents TSCheckAll As System.Windows.Forms.Button
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
End Class
End Namespace
