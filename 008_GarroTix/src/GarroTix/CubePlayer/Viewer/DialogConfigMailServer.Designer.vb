Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogConfigMailServer
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelName = New System.Windows.Forms.Label
        Me.txtItemLocation = New System.Windows.Forms.TextBox
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.PanelText = "Type the name of your Microsoft Exchange Server computer. For Information, see y" & _
            "our system administrator."
        '
        'PanelBottom
        '
        Me.PanelBottom.Location = New System.Drawing.Point(0, 166)
        '
        'LabelName
        '
        Me.LabelName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.LabelName.Location = New System.Drawing.Point(6, 59)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(432, 16)
        Me.LabelName.TabIndex = 10
        Me.LabelName.Text = "Microsoft Exchange Server :"
        '
        'txtItemLocation
        '
        Me.txtItemLocation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtItemLocation.BackColor = System.Drawing.Color.White
        Me.txtItemLocation.Location = New System.Drawing.Point(6, 83)
        Me.txtItemLocation.Name = "txtItemLocation"
        Me.txtItemLocation.ReadOnly = False
        Me.txtItemLocation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtItemLocation.Size = New System.Drawing.Size(480, 21)
        Me.txtItemLocation.TabIndex = 9
        '
        'DialogConfigMailServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 206)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.txtItemLocation)
        Me.Name = "DialogConfigMailServer"
        Me.Text = "Exchange Server"
        Me.Controls.SetChildIndex(Me.PanelTop, 0)
        Me.Controls.SetChildIndex(Me.PanelBottom, 0)
        Me.Controls.SetChildIndex(Me.txtItemLocation, 0)
        Me.Controls.SetChildIndex(Me.LabelName, 0)
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents txtItemLocation As System.Windows.Forms.TextBox
End Class
End Namespace
