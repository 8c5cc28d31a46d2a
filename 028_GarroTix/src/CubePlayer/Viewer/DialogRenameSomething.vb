' Rename prompt: the constructor puts the current name into both text boxes and focuses the
' new-name box. Each edit to either box trims its text into the matching field and enables OK only
' while the new name is non-blank. Accepting runs a character check and then a case-insensitive
' comparison against the supplied names, and only when both pass does it set the base dialog-ok
' flag and hide the form; cancel clears the flag and hides. With KeyPreview on, Enter, Escape and
' F1 reach the same handlers as the buttons.
Imports GarroTix.Strings
Imports System.Windows.Forms

Namespace CubePlayer.Viewer
Public Class DialogRenameSomething
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab


    Private mvarOldName As String
    Private mvarNewName As String
    ''' <summary>
    ''' Names the new name is compared against on OK; Nothing or an empty collection skips that
    ''' comparison.
    ''' </summary>
    Private mvarNames As StringCollection
    ''' <summary>
    ''' Only stored and returned through IsParentMember; nothing in this class reads it.
    ''' </summary>
    Private mvarIsParentMember As Boolean

    Public Sub New(ByVal MyOldName As String, ByVal MyNames As StringCollection)
        MyBase.New()

        Me.InitializeComponent()

        mvarOldName = MyOldName
        ' Setting the box texts below raises their TextChanged handlers when the name is
        ' non-empty, so both fields end up trimmed (" Sales " becomes "Sales") and the OK button
        ' state is set from the start.
        mvarNewName = MyOldName
        mvarNames = MyNames
        TextBoxOldName.Text = mvarOldName
        TextBoxNewName.Text = MyOldName
        TextBoxNewName.Select()

        ' Lets the form's KeyDown handler see Enter, Escape and F1 before the focused text box
        ' does.
        KeyPreview = True

        ' Any failure while reading the localized resources is swallowed, so the dialog still
        ' opens with whatever captions were already assigned.
        Try
            Me.Text = "Rename"
            Me.PanelTop.PanelText = "Rename"
            Me.LabelOld.Text = "Old name"
            Me.LabelNew.Text = "New name"
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try

        InitColors()

    End Sub


    Public Sub InitButtonIcons()
        Me.ButtonHelp.Image = ImageList16.Images(167)
        Me.ButtonOk.Image = ImageList16.Images(168)
        Me.ButtonCancel.Image = ImageList16.Images(169)
    End Sub


    ''' <summary>
    ''' Matches the exact ToolStrip renderer type with Is, so a subclass of any listed renderer
    ''' falls through to Blue; every branch, and the failure path, ends with a white background.
    ''' </summary>
    Public Sub InitColors()
        Try
            If (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Black
            ElseIf (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Blue
                Me.BackColor = Color.White
            ElseIf (Windows.Forms.ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Blue
            End If
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub


    Public Property IsParentMember() As Boolean
        Get
            Return mvarIsParentMember
        End Get
        Set(ByVal Value As Boolean)
            mvarIsParentMember = Value
        End Set
    End Property


    Public ReadOnly Property OldName() As String
        Get
            Return mvarOldName
        End Get
    End Property


    Public ReadOnly Property NewName() As String
        Get
            Return mvarNewName
        End Get
    End Property


    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub


    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub


    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim s As String

        ' CheckItemName has already shown its message on failure, so the dialog just stays open.
        If CheckItemName() = False Then Exit Sub

        If Not mvarNames Is Nothing Then
            If mvarNames.Count > 0 Then
                For Each s In mvarNames
                    ' Both sides are upper-cased, so "sales" matches "Sales", a warning is shown
                    ' and the dialog stays open.
                    If s.ToUpper.Equals(mvarNewName.ToUpper) Then
                        MessageBox.Show("Name can not be the same as original name.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                Next
            End If
        End If

        ' The only place that sets the ok flag to True, reached after both checks pass.
        MyBase.mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Function CheckItemName() As Boolean
        Dim s As String = Me.TextBoxNewName.Text.Trim

        ' IndexOfAny returns -1 when none of the nine characters occurs; a blank name passes here,
        ' but OK is disabled for it.
        If s.IndexOfAny(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c}) = -1 Then
            Return True
        End If

        MessageBox.Show("Invalid item name." & vbCr & _
                        "Since item naming is strictly followed." & _
                        "Item cannot contain any of the following character." & vbCr & _
                        "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", _
                        "Item Name checking", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)

        Return False
    End Function


    Private Sub UpdateButtonStatus()
        ' Whitespace-only text counts as empty, e.g. "   " disables OK.
        ButtonOk.Enabled = (Me.TextBoxNewName.Text.Trim.Length > 0)
    End Sub


    Private Sub TextBoxNewName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxNewName.TextChanged
        mvarNewName = Me.TextBoxNewName.Text.Trim
        UpdateButtonStatus()
    End Sub


    Private Sub TextBoxOldName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxOldName.TextChanged
        mvarOldName = Me.TextBoxOldName.Text.Trim
        UpdateButtonStatus()
    End Sub


    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Enter
                ' Keeps Enter from accepting a blank name, matching the disabled button.
                If Not ButtonOk.Enabled Then Exit Select
                ' Sender is passed as Nothing; the handlers do not read it.
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Windows.Forms.Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Windows.Forms.Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

End Class
End Namespace
