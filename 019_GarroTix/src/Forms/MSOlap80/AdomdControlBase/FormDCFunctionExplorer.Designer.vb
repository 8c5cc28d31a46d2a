Imports GarroTix.DockingManager

Namespace Forms.MSOlap80.AdomdControlBase
Partial Public Class FormDCFunctionExplorer
    Inherits FormDockContentBase

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FormDCFunctionExplorer
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(216, 438)
        Me.Name = "FormDCFunctionExplorer"
        Me.TabText = "FormDCFunctionExplorer"
        Me.Text = "FormDCFunctionExplorer"
        Me.ResumeLayout(False)

    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
