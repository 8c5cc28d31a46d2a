Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The splash window shown during StartUpSequence: it runs on the start-up thread, so each new
''' InfoText is painted at once and Close ends it.
''' </summary>
Public Class SplashScreen
    Inherits Form_frmSplashScreen

    Public Sub New(ByVal splashImage As Bitmap, Optional ByVal whFromBitmap As Boolean = False)
        MyBase.New(splashImage, whFromBitmap)
        Me.Show()
        Me.Update()
    End Sub

    Public WriteOnly Property InfoText() As String
        Set(ByVal value As String)
            UpdateFormMethod(value)
        End Set
    End Property

End Class

End Namespace
