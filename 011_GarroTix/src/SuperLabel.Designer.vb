<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SuperLabel
    Inherits System.Windows.Forms.UserControl

#Region "Dispose"

    ''' <summary>Calls the Dispose method of the parent class.</summary>
    ''' <param name="disposing"><c>True</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If (disposing AndAlso (Not (components) Is Nothing)) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#Region "Private Sub InitializeComponent()"

    ''' <summary>Sets the Visual Studio Controlbox component.</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font 'Set form AutoScaleMode to Font

    End Sub

#End Region

    'ContainerControl
    ''' <summary>Defines a required container.</summary>
    Private components As System.ComponentModel.IContainer

End Class
