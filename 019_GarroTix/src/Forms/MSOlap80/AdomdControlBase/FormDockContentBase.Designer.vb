Namespace Forms.MSOlap80.AdomdControlBase
    Partial Class FormDockContentBase
        Inherits GarroTix.DockingManager.DockContent

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Protected Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
        Private components As System.ComponentModel.IContainer

#Region "Windows Form Designer generated code"
        '''<summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        '''</summary>
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
            '
            'ImageList16
            '
            Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
            Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
            '
            'FormDockContentBase
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(192, 478)
            Me.Name = "FormDockContentBase"
            Me.Text = "FormDockContentBase"

        End Sub

#End Region

    End Class
End Namespace
