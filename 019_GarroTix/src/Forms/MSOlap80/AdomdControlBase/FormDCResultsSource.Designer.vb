Namespace Forms.MSOlap80.AdomdControlBase
Partial Class FormDCResultsSource
    Inherits FormDockContentBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FormDCResultsSource
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(192, 478)
        Me.Name = "FormDCResultsSource"
        Me.TabText = "FormDCResultsSource"
        Me.Text = "FormDCResultsSource"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
