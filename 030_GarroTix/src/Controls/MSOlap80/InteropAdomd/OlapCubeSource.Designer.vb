Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Namespace Controls.MSOlap80.InteropAdomd
Partial Class OlapCubeSource
    Inherits CubeSource

    ''' <summary>
    ''' Dispose of the object and all resources
    ''' </summary>
    ''' <param name="disposing">True if being called as result of disposemethod, else false.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components Is Nothing)) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Initialises this instance and as much of the component as possible.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()

    End Sub

End Class
End Namespace
