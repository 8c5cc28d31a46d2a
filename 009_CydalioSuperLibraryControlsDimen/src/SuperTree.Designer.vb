<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SuperTree
    Inherits ScrollableControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try

            If disposing Then
                If (Not Me.SuperTreeContainerControl Is Nothing) Then RemoveHandler Me.SuperTreeContainerControl.Paint, New PaintEventHandler(AddressOf OnSuperTreeContainerPaint)

                If (Not Me.mvarSuperLevels Is Nothing) Then
                    If Me.mvarSuperLevels.Count > 0 Then Me.mvarSuperLevels.Clear()
                    RemoveHandler Me.mvarSuperLevels.Clearing, New LevelCollectionClear(AddressOf OnClearingLevels)
                    RemoveHandler Me.mvarSuperLevels.Cleared, New LevelCollectionClear(AddressOf OnClearedLevels)
                    RemoveHandler Me.mvarSuperLevels.Inserting, New LevelCollectionChange(AddressOf OnInsertingLevel)
                    RemoveHandler Me.mvarSuperLevels.Inserted, New LevelCollectionChange(AddressOf OnInsertedLevel)
                    RemoveHandler Me.mvarSuperLevels.Removing, New LevelCollectionChange(AddressOf OnRemovingLevel)
                    RemoveHandler Me.mvarSuperLevels.Removed, New LevelCollectionChange(AddressOf OnRemovedLevel)
                End If

                If (Not components Is Nothing) Then components.Dispose()
            End If
        Catch ex As Exception
            'Move along
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolStripGeneral = New System.Windows.Forms.ToolStrip
        Me.SuperTreeContainerControl = New SuperTreeContainer
        Me.SuspendLayout()
        '
        'ToolStripGeneral
        '
        Me.ToolStripGeneral.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripGeneral.Name = "ToolStripGeneral"
        Me.ToolStripGeneral.Size = New System.Drawing.Size(329, 25)
        Me.ToolStripGeneral.TabIndex = 0
        Me.ToolStripGeneral.Text = "ToolStrip1"
        '
        'SuperTreeContainerControl
        '
        Me.SuperTreeContainerControl.CustomScrollArea = New System.Drawing.Size(0, 0)
        Me.SuperTreeContainerControl.CustomScrollPosition = New System.Drawing.Point(0, 0)
        Me.SuperTreeContainerControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTreeContainerControl.Location = New System.Drawing.Point(0, 25)
        Me.SuperTreeContainerControl.Name = "SuperTreeContainerControl"
        Me.SuperTreeContainerControl.Size = New System.Drawing.Size(329, 290)
        Me.SuperTreeContainerControl.SuperTree = Nothing
        Me.SuperTreeContainerControl.TabIndex = 1
        '
        'SuperTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SuperTreeContainerControl)
        Me.Controls.Add(Me.ToolStripGeneral)
        Me.Name = "SuperTree"
        Me.Size = New System.Drawing.Size(329, 315)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents SuperTreeContainerControl As SuperTreeContainer
    Protected Friend WithEvents ToolStripGeneral As System.Windows.Forms.ToolStrip

End Class
