Namespace Controls.MSOlap80.AdomdControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BaseToolBarListView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (Me.ToolStripGeneral Is Nothing) Then
                    If (Me.ToolStripGeneral.Items.Count > 0) Then
                        Me.RemoveHandlersForToolBar()
                    End If ' If (ToolStripGeneral.Items.Count > 0)

                    If (Me.ToolStripGeneral.Items.Count > 0) Then
                        Me.ToolStripGeneral.Items.Clear()
                    End If ' if (ToolStripGeneral.Items.Count > 0)
                End If 'If Not (ToolStripGeneral Is Nothing) 

                If Not (Me.ListViewControl Is Nothing) Then
                    If (Me.ListViewControl.Items.Count > 0) Then
                        For Each myitem As ListViewItem In Me.ListViewControl.Items
                            If Not (myitem.Tag Is Nothing) Then
                                myitem.Tag = Nothing
                            End If ' If Not (myitem.Tag Is Nothing) 
                        Next ' For Each myitem As ListViewItem In Me.ListViewControl.Items
                        Me.ListViewControl.BeginUpdate()
                        Me.ListViewControl.Items.Clear()
                        Me.ListViewControl.EndUpdate()
                    End If ' If (Me.ListViewControl.Items.Count > 0) 

                    If Not (Me.ListViewControl.Columns Is Nothing) AndAlso (Me.ListViewControl.Columns.Count > 0) Then
                        Me.ListViewControl.Columns.Clear()
                    End If ' If Not (Me.ListViewControl.Columns Is Nothing) AndAlso (Me.ListViewControl.Columns.Count > 0) 

                End If ' If Not (Me.ListViewControl Is Nothing) 

                If Not (Me.mvarTooltip Is Nothing) Then
                    Me.mvarTooltip = Nothing
                End If ' If Not (Me.mvarTooltip Is Nothing) 

                If Not (Me.components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Catch exp As Exception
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
        Me.components = New System.ComponentModel.Container
        Me.ToolStripGeneral = New System.Windows.Forms.ToolStrip
        Me.SHTitle = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ListViewControl = New System.Windows.Forms.ListView
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList16Olap = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripGeneral.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripGeneral
        '
        Me.ToolStripGeneral.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SHTitle, Me.ToolStripSeparator1})
        Me.ToolStripGeneral.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripGeneral.Name = "ToolStripGeneral"
        Me.ToolStripGeneral.Size = New System.Drawing.Size(325, 25)
        Me.ToolStripGeneral.TabIndex = 0
        '
        'SHTitle
        '
        Me.SHTitle.Font = New System.Drawing.Font("Lucida Sans Unicode", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.SHTitle.Name = "SHTitle"
        Me.SHTitle.Size = New System.Drawing.Size(78, 22)
        Me.SHTitle.Text = "Column Area"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ListViewControl
        '
        Me.ListViewControl.AllowDrop = True
        Me.ListViewControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListViewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewControl.FullRowSelect = True
        Me.ListViewControl.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ListViewControl.Location = New System.Drawing.Point(0, 25)
        Me.ListViewControl.Name = "ListViewControl"
        Me.ListViewControl.Size = New System.Drawing.Size(325, 296)
        Me.ListViewControl.TabIndex = 13
        Me.ListViewControl.UseCompatibleStateImageBehavior = False
        Me.ListViewControl.View = System.Windows.Forms.View.Details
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
        'BaseToolBarListView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ListViewControl)
        Me.Controls.Add(Me.ToolStripGeneral)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "BaseToolBarListView"
        Me.Size = New System.Drawing.Size(325, 321)
        Me.ToolStripGeneral.ResumeLayout(False)
        Me.ToolStripGeneral.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ToolStripGeneral As System.Windows.Forms.ToolStrip
    Public WithEvents ImageList16 As System.Windows.Forms.ImageList
    Public WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents SHTitle As System.Windows.Forms.ToolStripLabel
    Public WithEvents ListViewControl As System.Windows.Forms.ListView
End Class
End Namespace
