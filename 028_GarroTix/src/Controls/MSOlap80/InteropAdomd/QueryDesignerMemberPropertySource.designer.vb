Namespace Controls.MSOlap80.InteropAdomd
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QueryDesignerMemberPropertySource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.MemberPropertySource

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CHPropertyName = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'ListViewControl
        '
        Me.ListViewControl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CHPropertyName})
        '
        'CHPropertyName
        '
        Me.CHPropertyName.Text = "Name"
        '
        'QueryDesignerMemberPropertySource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "QueryDesignerMemberPropertySource"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CHPropertyName As System.Windows.Forms.ColumnHeader
End Class
End Namespace
