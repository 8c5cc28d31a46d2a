Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogOpenedDocuments
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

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
        Me.ListViewControl = New System.Windows.Forms.ListView
        Me.CHHeader = New System.Windows.Forms.ColumnHeader
        Me.CHServer = New System.Windows.Forms.ColumnHeader
        Me.CHDatabase = New System.Windows.Forms.ColumnHeader
        Me.CHCube = New System.Windows.Forms.ColumnHeader
        Me.LabelServer = New System.Windows.Forms.Label
        Me.LabelDataBase = New System.Windows.Forms.Label
        Me.LabelCube = New System.Windows.Forms.Label
        Me.LabelServerName = New System.Windows.Forms.Label
        Me.LabelCubeName = New System.Windows.Forms.Label
        Me.LabelDBName = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.PanelBottom.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = "This dialog shows you currently opened documents in the cube player."
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.AliceBlue
        Me.PanelBottom.Controls.Add(Me.GroupBox1)
        Me.PanelBottom.Location = New System.Drawing.Point(0, 289)
        Me.PanelBottom.Size = New System.Drawing.Size(492, 126)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonOk, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonCancel, 0)
        Me.PanelBottom.Controls.SetChildIndex(Me.ButtonHelp, 0)
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Visible = False
        '
        'ButtonOk
        '
        Me.ButtonOk.Text = "Open"
        '
        'ListViewControl
        '
        Me.ListViewControl.BackColor = System.Drawing.Color.White
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHHeader, Me.CHServer, Me.CHDatabase, Me.CHCube})
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewControl.Location = New System.Drawing.Point(0, 50)
        Me.ListViewControl.MultiSelect = False
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(492, 239)
        Me.ListViewControl.TabIndex = 7
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
        '
        'CHHeader
        '
        Me.CHHeader.Text = "Name"
        Me.CHHeader.Width = 200
        '
        'CHServer
        '
        Me.CHServer.Text = "Server"
        Me.CHServer.Width = 100
        '
        'CHDatabase
        '
        Me.CHDatabase.Text = "Database"
        Me.CHDatabase.Width = 100
        '
        'CHCube
        '
        Me.CHCube.Text = "Cube"
        Me.CHCube.Width = 90
        '
        'LabelServer
        '
        Me.LabelServer.Location = New System.Drawing.Point(19, 25)
        Me.LabelServer.Name = "LabelServer"
        Me.LabelServer.Size = New System.Drawing.Size(130, 21)
        Me.LabelServer.TabIndex = 11
        Me.LabelServer.Text = "Server"
        '
        'LabelDataBase
        '
        Me.LabelDataBase.Location = New System.Drawing.Point(19, 46)
        Me.LabelDataBase.Name = "LabelDataBase"
        Me.LabelDataBase.Size = New System.Drawing.Size(130, 21)
        Me.LabelDataBase.TabIndex = 12
        Me.LabelDataBase.Text = "Data Base"
        '
        'LabelCube
        '
        Me.LabelCube.Location = New System.Drawing.Point(19, 67)
        Me.LabelCube.Name = "LabelCube"
        Me.LabelCube.Size = New System.Drawing.Size(130, 21)
        Me.LabelCube.TabIndex = 13
        Me.LabelCube.Text = "Cube"
        '
        'LabelServerName
        '
        Me.LabelServerName.Location = New System.Drawing.Point(162, 25)
        Me.LabelServerName.Name = "LabelServerName"
        Me.LabelServerName.Size = New System.Drawing.Size(291, 21)
        Me.LabelServerName.TabIndex = 14
        Me.LabelServerName.Text = "Server"
        '
        'LabelCubeName
        '
        Me.LabelCubeName.Location = New System.Drawing.Point(162, 67)
        Me.LabelCubeName.Name = "LabelCubeName"
        Me.LabelCubeName.Size = New System.Drawing.Size(267, 21)
        Me.LabelCubeName.TabIndex = 16
        Me.LabelCubeName.Text = "Server"
        '
        'LabelDBName
        '
        Me.LabelDBName.Location = New System.Drawing.Point(162, 46)
        Me.LabelDBName.Name = "LabelDBName"
        Me.LabelDBName.Size = New System.Drawing.Size(267, 21)
        Me.LabelDBName.TabIndex = 17
        Me.LabelDBName.Text = "Server"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LabelCubeName)
        Me.GroupBox1.Controls.Add(Me.LabelDBName)
        Me.GroupBox1.Controls.Add(Me.LabelServer)
        Me.GroupBox1.Controls.Add(Me.LabelCube)
        Me.GroupBox1.Controls.Add(Me.LabelServerName)
        Me.GroupBox1.Controls.Add(Me.LabelDataBase)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(484, 115)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        '
        'DialogOpenedDocuments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 415)
        Me.Controls.Add(Me.ListViewControl)
        Me.MaximizeBox = True
        Me.Name = "DialogOpenedDocuments"
        Me.ShowInTaskbar = False
        Me.Text = "Opened Documents"
        Me.TopMost = True
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListViewControl As System.Windows.Forms.ListView
    Friend WithEvents CHHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents CHServer As System.Windows.Forms.ColumnHeader
    Friend WithEvents CHDatabase As System.Windows.Forms.ColumnHeader
    Friend WithEvents CHCube As System.Windows.Forms.ColumnHeader
    Friend WithEvents LabelServerName As System.Windows.Forms.Label
    Friend WithEvents LabelCube As System.Windows.Forms.Label
    Friend WithEvents LabelDataBase As System.Windows.Forms.Label
    Friend WithEvents LabelServer As System.Windows.Forms.Label
    Friend WithEvents LabelCubeName As System.Windows.Forms.Label
    Friend WithEvents LabelDBName As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
End Namespace
