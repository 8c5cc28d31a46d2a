' Shows a supplied bitmap with a status label as a splash window, closing it once another thread
' sets HideSplash. The bitmap constructor chains to the parameterless one, which loads the icon
' from an embedded resource, then hooks the timer and sizes the form to the picture box. Each
' timer tick reads the flag under a lock and closes the form through Invoke.
Imports GarroTix.CubesPlayer

Namespace GarroTix.CubePlayer.Viewer
Public Class Form_frmSplashScreen

    ''' <summary>
    ''' Shared across threads, so it is read and written only under SyncLock Me through HideSplash.
    ''' </summary>
    Private m_HideSplash As Boolean = False

    Public Sub New()
        MyBase.New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

        Dim executing_assembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        Dim form_icon As Icon
        Dim icon_stream As IO.Stream = executing_assembly.GetManifestResourceStream("CubePlayer16.ico")
        form_icon = New Icon(icon_stream)
        If Not form_icon Is Nothing Then
            Me.Icon = form_icon
        End If

    End Sub

    Public Sub New(ByVal splashImage As Bitmap, Optional ByVal whFromBitmap As Boolean = False)
        Me.New()
        AddHandler m_Timer.Tick, AddressOf OnTick
        ' Even when this is false, the form still ends up at the picture box's size.
        If (whFromBitmap) Then
            Me.Width = splashImage.Width
            Me.Height = splashImage.Height
            m_SplashPictureBox.SizeMode = PictureBoxSizeMode.AutoSize
        End If

        m_SplashPictureBox.Image = splashImage
        Me.Size = m_SplashPictureBox.Size
    End Sub

    Private Sub OnTick(ByVal sender As Object, ByVal e As System.EventArgs)
        If (Me.HideSplash) Then
            ' The timer is stopped before closing so later ticks cannot request another close.
            m_Timer.Enabled = False
            Me.Invoke(New Action(Of Object)(AddressOf CloseFormMethod_26), New Object())
        End If

    End Sub

    Public Property HideSplash() As Boolean
        Get
            SyncLock Me
                Return m_HideSplash
            End SyncLock
        End Get
        Set(ByVal Value As Boolean)
            SyncLock Me
                m_HideSplash = Value
            End SyncLock
        End Set
    End Property

    Public Sub CloseFormMethod_26(ByVal x As Object)
        Me.Close()
    End Sub

    Public Sub CloseFormMethod()
        Me.Close()
    End Sub

    Public Sub UpdateFormMethod(ByVal info As String)
        Me.lblInfo.Text = info
        Me.Update()
        ' Processing pending messages lets the new label text paint while the caller keeps the UI
        ' thread busy.
        Application.DoEvents()
    End Sub

End Class
End Namespace
