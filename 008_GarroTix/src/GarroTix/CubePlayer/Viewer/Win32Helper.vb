Namespace GarroTix.CubePlayer.Viewer
    ''' <summary>
    ''' Window helpers of the main form, done through Windows Forms so that they run where the
    ''' Win32 user library is not there.
    ''' </summary>
    Friend NotInheritable Class Win32Helper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Brings the form that owns the handle to the front and activates it; False when the
        ''' handle belongs to no form of this program.
        ''' </summary>
        Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
            Dim MyForm As Form = TryCast(Control.FromHandle(hWnd), Form)
            If MyForm Is Nothing Then Return False
            If MyForm.WindowState = FormWindowState.Minimized Then MyForm.WindowState = FormWindowState.Normal
            MyForm.BringToFront()
            MyForm.Activate()
            Return True
        End Function

    End Class
End Namespace
