Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalculatedDimensionSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.DimensionAllSource

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not PopupMenu Is Nothing Then
                    Try
                        If PopupMenu.Items.Count > 0 Then
                            Dim items(PopupMenu.Items.Count - 1) As ToolStripItem
                            PopupMenu.Items.CopyTo(items, 0)
                            For Each mnu As ToolStripItem In items
                                mnu.Dispose()
                            Next
                        End If
                    Catch ex As Exception
                    End Try
                    If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
                End If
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
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(153, 26)
        '
        'CalculatedDimensionSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "CalculatedDimensionSource"
        Me.Controls.SetChildIndex(Me.TreeViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip

End Class
End Namespace
