Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Forms.MSOlap80.InteropAdomd


Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormQueryDesignerSource
       Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            mvarIsDisposing = disposing
            If disposing Then
                If Not Me.TabPagePopupMenu.Items Is Nothing AndAlso Me.TabPagePopupMenu.Items.Count > 0 Then
                    TabPagePopupMenu.Items.Clear()
                End If
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch ex As Exception

        Finally
            MyBase.Dispose(disposing)
        End Try
        Try
            Dim generation As Integer = GC.GetGeneration(Me)
            If generation > 0 Then GC.Collect(generation)
        Catch ex As Exception

        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TabPagePopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuNewWindow = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuNewDashboard = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuRun = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuSeperator10 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuRename = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuChangeOrientation = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuClose = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAll = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuCloseAllExceptMe = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuNewWindowQuery = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPagePopupMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanelViewer
        '
        Me.MainPanelViewer.ParamDisplayWidth = 300
        Me.MainPanelViewer.Size = New System.Drawing.Size(292, 266)
        Me.MainPanelViewer.SplitterbarSize = 4
        '
        'TabPagePopupMenu
        '
        Me.TabPagePopupMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuNewWindowQuery, Me.ToolStripSeparator5, Me.MenuNewWindow, Me.ToolStripSeparator1, Me.MenuNewDashboard, Me.ToolStripSeparator3, Me.MenuRun, Me.ToolStripMenuItem9, Me.MenuEdit, Me.MenuSeperator10, Me.MenuRename, Me.ToolStripSeparator2, Me.MenuChangeOrientation, Me.ToolStripSeparator4, Me.MenuClose, Me.MenuCloseAll, Me.MenuCloseAllExceptMe})
        Me.TabPagePopupMenu.Name = "PopupMenu"
        Me.TabPagePopupMenu.Size = New System.Drawing.Size(211, 266)
        '
        'MenuNewWindow
        '
        Me.MenuNewWindow.Name = "MenuNewWindow"
        Me.MenuNewWindow.Size = New System.Drawing.Size(210, 22)
        Me.MenuNewWindow.Text = "New Window"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(207, 6)
        '
        'MenuNewDashboard
        '
        Me.MenuNewDashboard.Name = "MenuNewDashboard"
        Me.MenuNewDashboard.Size = New System.Drawing.Size(210, 22)
        Me.MenuNewDashboard.Text = "New Window (Dashboard)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(207, 6)
        '
        'MenuRun
        '
        Me.MenuRun.Name = "MenuRun"
        Me.MenuRun.Size = New System.Drawing.Size(210, 22)
        Me.MenuRun.Text = "Run"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(207, 6)
        '
        'MenuEdit
        '
        Me.MenuEdit.Name = "MenuEdit"
        Me.MenuEdit.Size = New System.Drawing.Size(210, 22)
        Me.MenuEdit.Text = "Edit..."
        '
        'MenuSeperator10
        '
        Me.MenuSeperator10.Name = "MenuSeperator10"
        Me.MenuSeperator10.Size = New System.Drawing.Size(207, 6)
        '
        'MenuRename
        '
        Me.MenuRename.Name = "MenuRename"
        Me.MenuRename.Size = New System.Drawing.Size(210, 22)
        Me.MenuRename.Text = "Rename..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(207, 6)
        '
        'MenuChangeOrientation
        '
        Me.MenuChangeOrientation.Name = "MenuChangeOrientation"
        Me.MenuChangeOrientation.Size = New System.Drawing.Size(210, 22)
        Me.MenuChangeOrientation.Text = "Change Orientation"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(207, 6)
        '
        'MenuClose
        '
        Me.MenuClose.Name = "MenuClose"
        Me.MenuClose.Size = New System.Drawing.Size(210, 22)
        Me.MenuClose.Text = "Close"
        '
        'MenuCloseAll
        '
        Me.MenuCloseAll.Name = "MenuCloseAll"
        Me.MenuCloseAll.Size = New System.Drawing.Size(210, 22)
        Me.MenuCloseAll.Text = "Close All"
        '
        'MenuCloseAllExceptMe
        '
        Me.MenuCloseAllExceptMe.Name = "MenuCloseAllExceptMe"
        Me.MenuCloseAllExceptMe.Size = New System.Drawing.Size(210, 22)
        Me.MenuCloseAllExceptMe.Text = "Close All But This"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(207, 6)
        '
        'MenuNewWindowQuery
        '
        Me.MenuNewWindowQuery.Name = "MenuNewWindowQuery"
        Me.MenuNewWindowQuery.Size = New System.Drawing.Size(210, 22)
        Me.MenuNewWindowQuery.Text = "New Window (Query)"
        '
        'FormQueryDesignerSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Name = "FormQueryDesignerSource"
        Me.Controls.SetChildIndex(Me.MainPanelViewer, 0)
        CType(Me.MainPanelViewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPagePopupMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabPagePopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuNewWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRun As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeperator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCloseAllExceptMe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuNewDashboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuChangeOrientation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuNewWindowQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
