' Lets the user name a new named set group and creates it on the cube passed to the constructor.
' The constructor stores the cube and applies localized captions. The owner calls SetButtonIcons
' separately, which also applies the colour theme. OK validates the name, asks the cube to create
' the group, sets mvarDialogOk and hides the form; the owner then reads the NamedSetGroup
' property. Enter, Escape and F1 keys go through the same handlers as the buttons.
#Region "Imports directives"
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
#End Region

Namespace Dialogs.MSOlap80.InteropAdomd
    Public Class DialogNamedSetGroup
        Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region "Private variables"
        Private mvarItemName As String
        ''' <summary>
        ''' The group created by OK, returned by NamedSetGroup; it stays Nothing after Cancel or a
        ''' failed creation.
        ''' </summary>
        Private mvarNamedSetGroup As AdomdInterop.Server.NamedSetGroup
        ''' <summary>
        ''' When this is Nothing, OK does nothing and the dialog stays open.
        ''' </summary>
        Private mvarCube As AdomdInterop.Server.Cube
#End Region

#Region "Construction/Destruction"
        Public Sub New(ByRef MyCube As AdomdInterop.Server.Cube)
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            mvarItemName = String.Empty
            mvarNamedSetGroup = Nothing
            mvarCube = MyCube
            txtItemName.Select()

            ' With KeyPreview on, the form gets KeyDown before the focused text box, so
            ' OnFormKeyDown can handle Enter, Escape and F1.
            Me.KeyPreview = True

            ' If one resource lookup throws, that caption and the ones after it keep their
            ' designer text.
            Try
                Me.LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
                Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
                Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
                Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
                Me.Text = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_GROUP_CAPTION
                Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_GROUP_TITLE
            Catch ex As Exception
            End Try
        End Sub
#End Region

#Region "Overridables"
        Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)

            Try
                If mvarCube Is Nothing = True Then Exit Sub
                If txtItemName.Text.Trim.Equals(String.Empty) = True Then Exit Sub
                mvarNamedSetGroup = mvarCube.CreateNamedSetGroup(txtItemName.Text)
                If mvarNamedSetGroup Is Nothing = True Then Exit Sub

            Catch ex As Exception
                ' A creation error also leaves the dialog open, and mvarDialogOk is left
                ' unchanged.
                Exit Sub
            Finally

            End Try

            ' Reached only when a group was returned. Hide, not Close, keeps the instance alive so
            ' the caller can still read NamedSetGroup.
            mvarDialogOk = True
            Me.Hide()
        End Sub

        Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
            mvarDialogOk = False
            Me.Hide()
        End Sub

        Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)
            Try
                ' A null culture and every culture name except "hr-HR" open help topic 530001 in
                ' English; only "hr-HR" selects Croatian.
                If My.Resources.CubePlayerLocalization.Culture Is Nothing = False Then
                    Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                        Case "hr-HR"
                            Call GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 530001, Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Case ""
                            Call GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 530001, Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Case Else
                            Call GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 530001, Connectors.MSOlap80.Constants.LanguageEnum.English)
                    End Select
                Else
                    Call GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 530001, Connectors.MSOlap80.Constants.LanguageEnum.English)
                End If
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "Event handlers"
        Private Sub txtItemName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtItemName.TextChanged
            Call UpdateButtonStatus()
        End Sub
#End Region

#Region "Interface Methods"
        Private Sub UpdateButtonStatus()
            ' Enabled only for a name with non-blank characters. OnFormKeyDown checks this flag
            ' before acting on Enter.
            ButtonOk.Enabled = txtItemName.Text.Trim.Length > 0
        End Sub

#End Region

#Region "Interface Properties"
        Public ReadOnly Property NamedSetGroup() As AdomdInterop.Server.NamedSetGroup
            Get
                Return mvarNamedSetGroup
            End Get
        End Property
#End Region

#Region "Interface methods"
        ''' <summary>
        ''' Images are taken from ImageList16 by fixed index. If one fails, the rest of the icons
        ''' are skipped, but InitColors still runs because it sits outside the Try.
        ''' </summary>
        Public Sub SetButtonIcons()
            Try
                ButtonHelp.Image = ImageList16.Images(167)
                ButtonOk.Image = ImageList16.Images(168)
                ButtonCancel.Image = ImageList16.Images(169)
                Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
            Catch ex As Exception

            End Try

            Call InitColors()
        End Sub

        ''' <summary>
        ''' Picks the visual style from the exact runtime type of the current
        ''' ToolStripManager.Renderer. Because the comparison is by exact type, a subclass of these
        ''' renderers falls through to the Office2010Blue branch.
        ''' </summary>
        Private Sub InitColors()
            Try
                If ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) = True Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer) = True Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Black
                    ' All three top-panel colour properties get the same gray, so the panel shows
                    ' one flat colour instead of a gradient.
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer) = True Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) = True Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                    Me.BackColor = Color.White
                ElseIf ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) = True Then
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Silver
                Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                End If

                ' Runs after every branch, and the Catch does the same, so the form background
                ' ends up white in every case.
                Me.BackColor = Color.White
            Catch ex As Exception
                Me.BackColor = Color.White
            End Try
        End Sub
#End Region

#Region "Private methods"
        ''' <summary>
        ''' The handlers are called with a Nothing sender and EventArgs.Empty, so they must not
        ''' depend on those arguments.
        ''' </summary>
        Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
            Select Case e.KeyCode
                Case Keys.Enter
                    ' Enter submits only while OK is enabled, so the keyboard cannot get past the
                    ' blank-name check either.
                    If ButtonOk.Enabled = True Then
                        OnButtonOkClick(Nothing, EventArgs.Empty)
                    End If

                Case Keys.Escape
                    OnButtonCancelClick(Nothing, EventArgs.Empty)

                Case Keys.F1
                    OnButtonHelpClick(Nothing, EventArgs.Empty)

                Case Else
                    'nista
            End Select
        End Sub

#End Region

    End Class

End Namespace
