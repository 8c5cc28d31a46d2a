Option Explicit On 
Option Strict On

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormReportViewer
    Inherits GarroTix.DockingManager.DockContent

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not Me.TabPagePopupMenu.Items Is Nothing AndAlso Me.TabPagePopupMenu.Items.Count > 0 Then Me.TabPagePopupMenu.Items.Clear()
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception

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
        Me.ReportViewer = New Microsoft.Reporting.WinForms.ReportViewer()
        Me.TabPagePopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuNewWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSeperator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCloseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCloseAllExceptMe = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPagePopupMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'ReportViewer
        '
        Me.ReportViewer.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ReportViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportViewer.Location = New System.Drawing.Point(0, 0)
        Me.ReportViewer.Name = "ReportViewer"
        Me.ReportViewer.Size = New System.Drawing.Size(753, 486)
        Me.ReportViewer.TabIndex = 0
        '
        'TabPagePopupMenu
        '
        Me.TabPagePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNewWindow, Me.ToolStripMenuItem9, Me.MenuRun, Me.MenuSeperator10, Me.MenuClose, Me.MenuCloseAll, Me.MenuCloseAllExceptMe})
        Me.TabPagePopupMenu.Name = "PopupMenu"
        Me.TabPagePopupMenu.Size = New System.Drawing.Size(167, 148)
        '
        'MenuNewWindow
        '
        Me.MenuNewWindow.Name = "MenuNewWindow"
        Me.MenuNewWindow.Size = New System.Drawing.Size(166, 22)
        Me.MenuNewWindow.Text = "New Window"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(163, 6)
        '
        'MenuRun
        '
        Me.MenuRun.Name = "MenuRun"
        Me.MenuRun.Size = New System.Drawing.Size(166, 22)
        Me.MenuRun.Text = "Run..."
        '
        'MenuSeperator10
        '
        Me.MenuSeperator10.Name = "MenuSeperator10"
        Me.MenuSeperator10.Size = New System.Drawing.Size(163, 6)
        '
        'MenuClose
        '
        Me.MenuClose.Name = "MenuClose"
        Me.MenuClose.Size = New System.Drawing.Size(166, 22)
        Me.MenuClose.Text = "Close"
        '
        'MenuCloseAll
        '
        Me.MenuCloseAll.Name = "MenuCloseAll"
        Me.MenuCloseAll.Size = New System.Drawing.Size(166, 22)
        Me.MenuCloseAll.Text = "Close All"
        '
        'MenuCloseAllExceptMe
        '
        Me.MenuCloseAllExceptMe.Name = "MenuCloseAllExceptMe"
        Me.MenuCloseAllExceptMe.Size = New System.Drawing.Size(166, 22)
        Me.MenuCloseAllExceptMe.Text = "Close All But This"
        '
        'FormReportViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(753, 486)
        Me.Controls.Add(Me.ReportViewer)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormReportViewer"
        Me.TabText = "Report Viewer"
        Me.Text = "Report Viewer"
        Me.TabPagePopupMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReportViewer As Microsoft.Reporting.WinForms.ReportViewer
    Friend WithEvents TabPagePopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuNewWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuRun As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeperator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAllExceptMe As System.Windows.Forms.ToolStripMenuItem


End Class
End Namespace
