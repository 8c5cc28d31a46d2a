Namespace Controls.ControlBase
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SuperPanelView
    Inherits SuperPanel

#Region "Dispose"

    ''' <summary>Calls the Dispose method of the parent class.</summary>
    ''' <param name="disposing"><c>True</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#Region "Private Sub InitializeComponent()"

    ''' <summary>Defines a required container.</summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>Sets the Visual Studio Controlbox component.</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ' 
        ' Panel
        ' 
        Me.SuspendLayout()
        Me.BackColor1 = System.Drawing.Color.White
        Me.BackColor2 = System.Drawing.Color.White
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
