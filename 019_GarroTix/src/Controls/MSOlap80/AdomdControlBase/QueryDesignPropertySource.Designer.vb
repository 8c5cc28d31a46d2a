Namespace Controls.MSOlap80.AdomdControlBase
Partial Class QueryDesignPropertySource
    Inherits BaseHeaderTab

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Friend WithEvents tpGeneral As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents tpTable As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents tpGraph2D As GarroTix.Controls.ControlBase.SuperTabPage
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tpGeneral = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.tpTable = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.tpGraph2D = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.SuspendLayout()
        '
        'TabMainControl
        '
        Me.TabMainControl.DrawSeperator = False
        Me.TabMainControl.Name = "TabMainControl"
        Me.TabMainControl.SelectedPageIndex = 2
        Me.TabMainControl.SelectedTabPage = Me.tpGraph2D
        Me.TabMainControl.Size = New System.Drawing.Size(784, 224)
        Me.TabMainControl.SuperTabPages.Add(Me.tpGeneral)
        Me.TabMainControl.SuperTabPages.Add(Me.tpTable)
        Me.TabMainControl.SuperTabPages.Add(Me.tpGraph2D)
        '
        'tpGeneral
        '
        Me.tpGeneral.BackColor = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpGeneral.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpGeneral.Control = Nothing
        Me.tpGeneral.DrawBounds = New System.Drawing.Rectangle(3, 201, 46, 23)
        Me.tpGeneral.Image = Nothing
        Me.tpGeneral.ImageList = Nothing
        Me.tpGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Selected = False
        Me.tpGeneral.Size = New System.Drawing.Size(782, 199)
        Me.tpGeneral.StartFocus = Nothing
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Title = "General"
        Me.tpGeneral.ToolTip = ""
        '
        'tpTable
        '
        Me.tpTable.BackColor = System.Drawing.SystemColors.Control
        Me.tpTable.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpTable.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpTable.Control = Nothing
        Me.tpTable.DrawBounds = New System.Drawing.Rectangle(50, 201, 35, 23)
        Me.tpTable.Image = Nothing
        Me.tpTable.ImageList = Nothing
        Me.tpTable.Location = New System.Drawing.Point(0, 0)
        Me.tpTable.Name = "tpTable"
        Me.tpTable.Selected = False
        Me.tpTable.Size = New System.Drawing.Size(782, 199)
        Me.tpTable.StartFocus = Nothing
        Me.tpTable.TabIndex = 1
        Me.tpTable.Title = "Table"
        Me.tpTable.ToolTip = ""
        '
        'tpGraph2D
        '
        Me.tpGraph2D.BackColor = System.Drawing.SystemColors.Control
        Me.tpGraph2D.BackColor1 = System.Drawing.SystemColors.Control
        Me.tpGraph2D.BackColor2 = System.Drawing.SystemColors.Control
        Me.tpGraph2D.Control = Nothing
        Me.tpGraph2D.DrawBounds = New System.Drawing.Rectangle(86, 201, 52, 23)
        Me.tpGraph2D.Image = Nothing
        Me.tpGraph2D.ImageList = Nothing
        Me.tpGraph2D.Location = New System.Drawing.Point(0, 0)
        Me.tpGraph2D.Name = "tpGraph2D"
        Me.tpGraph2D.Selected = True
        Me.tpGraph2D.Size = New System.Drawing.Size(782, 199)
        Me.tpGraph2D.StartFocus = Nothing
        Me.tpGraph2D.TabIndex = 2
        Me.tpGraph2D.Title = "Graph2D"
        Me.tpGraph2D.ToolTip = ""
        '
        'QueryDesignPropertySource
        '
        Me.Name = "QueryDesignPropertySource"
        Me.Size = New System.Drawing.Size(784, 224)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
