' Shows a dialog where the user picks a whole number and either accepts or cancels it. The
' constructor turns on key preview and matches the ribbon visual style to the active toolstrip
' renderer. Enter and Escape go to the same handlers as the OK and Cancel buttons, which record
' the choice and hide the form. Callers read DialogOk and Index once the form is hidden.
' SetButtonIcons must be called separately to apply images, the icon and localized texts.
Namespace Controls.MSOlap80.InteropAdomd
Public Class DialogSelectLag
    ' Variables...
    '' Class
    ''''' Vars
    Private mvarDialogOk As Boolean

    ' Methods...
    '' Class
    ''''' Constructor(s)/Destructor(s)
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The form sees keys before the focused control does, so Enter and Escape work from any
        ' control on it.
        Me.KeyPreview = True
        InitColors()
    End Sub

    ''''' Init

    Public Sub InitColors()
        Try
            Select Case True
                ' Types are compared exactly, so a subclass of a listed renderer falls through to
                ' Case Else.
                Case (ToolStripManager.Renderer).GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case (ToolStripManager.Renderer).GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case (ToolStripManager.Renderer).GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case (ToolStripManager.Renderer).GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = System.Drawing.Color.White
                Case (ToolStripManager.Renderer).GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
            End Select
            ' Every path sets a white background, including the Catch.
            Me.BackColor = System.Drawing.Color.White
        Catch ExceptionInfo As Exception
            Me.BackColor = System.Drawing.Color.White
        End Try
    End Sub

    'Events

    Private Sub OnButtonOkClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        mvarDialogOk = True
        ' Hiding instead of closing keeps the form alive, so the caller can still read Index and
        ' DialogOk.
        Me.Hide()
    End Sub

    Private Sub OnButtonCancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Return
                ' Enter does nothing while OK is disabled, so the keyboard cannot accept what the
                ' button would not.
                If Not cmdOk.Enabled Then
                    Exit Sub
                Else
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                End If
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            ' F1 is matched but does nothing.
            Case Keys.F1
        End Select
    End Sub

    ' Properties...
    '' Class
    ''''' Public:
    Public ReadOnly Property DialogOk() As Boolean
        Get
            DialogOk = mvarDialogOk
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            ' CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
            Index = CInt(NUDIndex.Value)
        End Get
    End Property

    Public Sub SetButtonIcons()
        Try
            cmdOk.Image = Me.ImageList16.Images.Item(AdomdControlBase.GeneralIcons16.icoButtonOK)
            cmdCancel.Image = Me.ImageList16.Images.Item(AdomdControlBase.GeneralIcons16.icoButtonCancel)
            Me.Icon = AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()

            cmdOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            cmdCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL

        Catch ExceptionInfo As Exception

        End Try
    End Sub

End Class
End Namespace
