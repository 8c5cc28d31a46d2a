Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormQueryHistoryEditorSource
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
    Friend WithEvents QueryHistorySourceControl As QueryHistorySource

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.QueryHistorySourceControl = New QueryHistorySource
        Me.SuspendLayout()
        '
        'QueryHistorySourceControl
        '
        Me.QueryHistorySourceControl.BackColor = System.Drawing.SystemColors.Control
        Me.QueryHistorySourceControl.Caption = "History"
        Me.QueryHistorySourceControl.ControlBottomOffset = 0
        Me.QueryHistorySourceControl.ControlLeftOffset = 0
        Me.QueryHistorySourceControl.ControlRightOffset = 0
        Me.QueryHistorySourceControl.ControlTopOffset = 0
        Me.QueryHistorySourceControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QueryHistorySourceControl.DrawBorder = False
        Me.QueryHistorySourceControl.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.QueryHistorySourceControl.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World)
        Me.QueryHistorySourceControl.Location = New System.Drawing.Point(0, 0)
        Me.QueryHistorySourceControl.MdxCommand = ""
        Me.QueryHistorySourceControl.Name = "QueryHistorySourceControl"
        Me.QueryHistorySourceControl.ShowHeaders = True
        Me.QueryHistorySourceControl.ShowMenu = True
        Me.QueryHistorySourceControl.ShowToolTip = True
        Me.QueryHistorySourceControl.Size = New System.Drawing.Size(292, 266)
        Me.QueryHistorySourceControl.TabIndex = 0
        '
        'FormQueryHistoryEditorSource
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.QueryHistorySourceControl)
        Me.DockAreas = GarroTix.DockingManager.DockAreas.Document
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormQueryHistoryEditorSource"
        Me.Text = "History Source"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
