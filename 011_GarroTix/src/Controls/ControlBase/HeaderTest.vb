' Constructing a HeaderTest runs InitializeComponent before the new instance is returned.
Namespace Controls.ControlBase
Public Class HeaderTest

    ''' <summary>
    ''' The debugger steps over this constructor by default.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        Me.InitializeComponent()
    End Sub

End Class
End Namespace
