<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ABCAnalysisDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.DataAreaSource

    'UserControl redefinie la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Forms
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'SHTitle
        '
        Me.SHTitle.BackColor1 = System.Drawing.Color.AliceBlue
        Me.SHTitle.BackColor2 = System.Drawing.Color.LightSteelBlue
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'ABCAnalysisDataSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "ABCAnalysisDataSource"
        Me.Controls.SetChildIndex(Me.ListViewControl, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
End Class
