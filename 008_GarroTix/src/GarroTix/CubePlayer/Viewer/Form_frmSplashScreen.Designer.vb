Namespace GarroTix.CubePlayer.Viewer
Partial Class Form_frmSplashScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    '''  Clean up any resources being used.
    ''' 
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"
    Friend WithEvents m_SplashPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents lblInfo As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents m_Timer As System.Windows.Forms.Timer

    '''
    ''' NOTE: The following procedure is required by the Windows Form Designer
    ''' It can be modified using the Windows Form Designer.  
    ''' Do not modify it using the code editor.
    '''
    <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.m_SplashPictureBox = New System.Windows.Forms.PictureBox
        Me.m_Timer = New System.Windows.Forms.Timer(Me.components)
        Me.lblInfo = New System.Windows.Forms.Label
        CType(Me.m_SplashPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'm_SplashPictureBox
        '
        Me.m_SplashPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.m_SplashPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_SplashPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.m_SplashPictureBox.Name = "m_SplashPictureBox"
        Me.m_SplashPictureBox.Size = New System.Drawing.Size(280, 280)
        Me.m_SplashPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.m_SplashPictureBox.TabIndex = 0
        Me.m_SplashPictureBox.TabStop = False
        '
        'm_Timer
        '
        Me.m_Timer.Enabled = True
        Me.m_Timer.Interval = 500
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = (((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right))
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Location = New System.Drawing.Point(10, 240)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(260, 25)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "GarroTix CubePlayer is starting..."
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form_frmSplashScreen
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(280, 280)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.m_SplashPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "Form_frmSplashScreen"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        CType(Me.m_SplashPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
End Namespace
