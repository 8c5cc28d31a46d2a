Imports GarroTix.DockingManager

Namespace Forms.MSOlap80.AdomdControlBase
Partial Public Class FormDCDesignSource
    Inherits FormDockContentBase

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FormDCDesignSource
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(192, 478)
        Me.DockAreas = GarroTix.DockingManager.DockAreas.Document
        Me.HideOnClose = True
        Me.Name = "FormDCDesignSource"
        Me.ShowHint = GarroTix.DockingManager.DockState.Document
        Me.TabText = "Design"
        Me.Text = "Design"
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
