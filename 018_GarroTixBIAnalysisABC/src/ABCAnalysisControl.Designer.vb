Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ABCAnalysisControl
    Inherits ABCAnalysisScrollableControl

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
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripGeneral = New System.Windows.Forms.ToolStrip
        Me.AbcAnalysisContainerControl = New ABCAnalysisContainer
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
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
        'ToolStripGeneral
        '
        Me.ToolStripGeneral.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripGeneral.Name = "ToolStripGeneral"
        Me.ToolStripGeneral.Size = New System.Drawing.Size(329, 25)
        Me.ToolStripGeneral.TabIndex = 0
        Me.ToolStripGeneral.Text = "ToolStrip1"
        '
        'AbcAnalysisContainerControl
        '
        Me.AbcAnalysisContainerControl.ABCAnalysisControl = Nothing
        Me.AbcAnalysisContainerControl.CustomScrollArea = New System.Drawing.Size(0, 0)
        Me.AbcAnalysisContainerControl.CustomScrollPosition = New System.Drawing.Point(0, 0)
        Me.AbcAnalysisContainerControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AbcAnalysisContainerControl.Location = New System.Drawing.Point(0, 25)
        Me.AbcAnalysisContainerControl.Name = "AbcAnalysisContainerControl"
        Me.AbcAnalysisContainerControl.Size = New System.Drawing.Size(329, 290)
        Me.AbcAnalysisContainerControl.TabIndex = 1
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'ABCAnalysisControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.AbcAnalysisContainerControl)
        Me.Controls.Add(Me.ToolStripGeneral)
        Me.Name = "ABCAnalysisControl"
        Me.Size = New System.Drawing.Size(329, 315)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripGeneral As System.Windows.Forms.ToolStrip
    Friend WithEvents AbcAnalysisContainerControl As ABCAnalysisContainer
    Protected Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
End Class
