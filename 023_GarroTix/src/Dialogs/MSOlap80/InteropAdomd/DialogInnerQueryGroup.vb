' Shows a small dialog that asks for a group name and, on OK, has the cube passed to the
' constructor create a CPInnerQueryGroup with that name. The caller reads the new group afterwards
' from the CPInnerQueryGroup property. The text box keeps the OK button enabled only while the
' trimmed name is non-empty. Enter, Escape and F1 are routed to the same handlers as the buttons.
' The caller must call SetButtonIcons itself, and that call also applies the theme colours.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogInnerQueryGroup
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private mvarItemName As String
    ''' <summary>
    ''' Cube that creates the group; when it is Nothing, OK never closes the dialog.
    ''' </summary>
    Private mvarCube As Connectors.MSOlap80.AdomdInterop.Server.Cube
#Region " Life & Death "

    ''' <summary>
    ''' The cube reference is stored as given and used only later, when OK is pressed.
    ''' </summary>
    Public Sub New(ByRef MyCube As Connectors.MSOlap80.AdomdInterop.Server.Cube)

        ' cet appel est requis par le concepteur.
        InitializeComponent()

        '' Initialisation des membres privés
        mvarItemName = String.Empty
        ' Starts as Nothing, so CPInnerQueryGroup returns Nothing until an OK attempt gets a group
        ' back from the cube.
        mvarCPInnerQueryGroup = Nothing
        mvarCube = MyCube
        '' Initialisation Contrôles
        txtItemName.Select()
        ' Lets the form see key presses before the focused text box does, so OnFormKeyDown can
        ' handle Enter, Escape and F1.
        Me.KeyPreview = True

        ' Any failure while loading the localized strings is swallowed, and the controls keep
        ' their designer text.
        Try
            Me.LabelName.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_GROUP_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_NAMED_SET_GROUP_TITLE
        Catch exc As Exception
        End Try

    End Sub

#End Region

#Region " Accessors "

    ''' <summary>
    ''' Every failure path leaves mvarDialogOk unchanged and the dialog visible: no cube, a blank
    ''' name, a Nothing result, or an exception.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If mvarCube Is Nothing Then
                Exit Sub
            End If
            '' Récupére le nom du group
            If txtItemName.Text.Trim.Equals(String.Empty) Then
                Exit Sub
            End If
            '' Crée le nouveau group 
            mvarCPInnerQueryGroup = mvarCube.CreateCPInnerQueryGroup(txtItemName.Text)
            If mvarCPInnerQueryGroup Is Nothing Then
                Exit Sub
            End If
        Catch exc As Exception
            Exit Sub
        Finally
        End Try
        mvarDialogOk = True
        ' The form is hidden rather than closed, so the caller can still read CPInnerQueryGroup
        ' and the OK flag.
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub

#End Region

#Region " Event Handlers "

    Private Sub txtItemName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtItemName.TextChanged
        '' Update Ok button status 
        UpdateButtonStatus()
    End Sub
    ''' <summary>
    ''' Blank or whitespace-only text gives a trimmed length of 0, which disables OK.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim bolFlag As Boolean
        '' Determine flag 
        bolFlag = txtItemName.Text.Trim.Length > 0
        '' Update Ok button
        Me.ButtonOk.Enabled = bolFlag
    End Sub

#End Region

#Region " Getters "

    ''' <summary>
    ''' Set only in OnButtonOkClick, to whatever the cube returned.
    ''' </summary>
    Private mvarCPInnerQueryGroup As Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup

    Public ReadOnly Property CPInnerQueryGroup() As Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup
        Get
            Return mvarCPInnerQueryGroup
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Must be called by the owner after construction, because the constructor neither sets the
    ''' icons nor calls InitColors.
    ''' </summary>
    Public Sub SetButtonIcons()

        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images(167)
            Me.ButtonOk.Image = Me.ImageList16.Images(168)
            Me.ButtonCancel.Image = Me.ImageList16.Images(169)
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32
        Catch exc As Exception

        End Try

        '' Init colors 
        InitColors()
    End Sub

    Private Sub InitColors()

        Try
            ' Cases are tested in order and the first exact renderer type match wins. Because the
            ' test uses Is on GetType, a subclass of any listed renderer falls through to Case
            ' Else.
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver

                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Color.White

                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver

                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select

            ' Runs after every branch, so the form background always ends white, while the panels
            ' keep any colour a branch gave them.
            Me.BackColor = Color.White

        Catch exc As Exception
            ' If reading the renderer or applying a style throws, the form still ends with a white
            ' background.
            Me.BackColor = Color.White
        End Try

    End Sub

#End Region

    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Mirrors the button state, so Enter cannot submit a blank name that the disabled
                ' button would refuse.
                If Me.ButtonOk.Enabled = True Then
                    OnButtonOkClick(Nothing, EventArgs.Empty)
                End If
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select

    End Sub

End Class
End Namespace
