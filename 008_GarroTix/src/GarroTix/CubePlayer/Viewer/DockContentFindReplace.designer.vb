Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DockContentFindReplace
    Inherits GarroTix.DockingManager.DockContent

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'DockContentFindReplace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.DockAreas = CType((((GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight) _
                    Or GarroTix.DockingManager.DockAreas.DockTop) _
                    Or GarroTix.DockingManager.DockAreas.DockBottom), GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.HideOnClose = True
        Me.Name = "DockContentFindReplace"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
        Me.TabText = "Find and Replace"
        Me.Text = "Find and Replace"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
