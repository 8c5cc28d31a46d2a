' Collects server, instance, user name and password in a modal dialog and reports whether the user
' accepted. Before showing it, the caller runs InitMe, which moves focus to the first empty
' credential and copies the language of the open FormMain onto the dialog's captions. Accept and
' Cancel, by button or by Enter and Escape, set the result flag and end the modal loop. The caller
' then reads DialogOk and the trimmed field values.
Imports System.Resources
Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Sign-in dialog. After the dialog closes, the caller reads DialogOk and the trimmed field
''' values.
''' </summary>
Public Class DialogPassword
    Implements ILocalization

    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' Starts at the enum's default value, so the SelectedLanguage setter does nothing when first
    ''' given that same value.
    ''' </summary>
    Private mvarSelectedLanguage As Constants.LanguageEnum = Nothing
    Private mvarCulture As CultureInfo

    Public Sub New()

        InitializeComponent()
    End Sub

    Public ReadOnly Property DialogOk() As Boolean
        Get
            DialogOk = mvarDialogOk
        End Get
    End Property

    ''' <summary>
    ''' Values are returned trimmed, so "  srv  " is read back as "srv".
    ''' </summary>
    Public Property ServerName() As String
        Get
            ServerName = TextBoxServer.Text.Trim
        End Get

        Set(ByVal value As String)
            TextBoxServer.Text = value
        End Set
    End Property

    Public Property InstanceName() As String
        Get
            InstanceName = TextBoxInstance.Text.Trim
        End Get
        Set(ByVal value As String)
            TextBoxInstance.Text = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = TextBoxUser.Text.Trim
        End Get
        Set(ByVal value As String)
            TextBoxUser.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only and trimmed, so a typed " abc " is returned as "abc".
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Password = TextBoxPassword.Text.Trim
        End Get
    End Property

    ''' <summary>
    ''' Focus goes to the user box when the trimmed user name is empty; otherwise to the password
    ''' box when the password is empty; otherwise it is left alone.
    ''' </summary>
    Public Sub InitMe()
        If String.IsNullOrEmpty(Me.UserName) Then
            Me.TextBoxUser.Focus()
            Me.TextBoxUser.Select()
        ElseIf String.IsNullOrEmpty(Me.Password) Then
            Me.TextBoxPassword.Focus()
            Me.TextBoxPassword.Select()
        End If

        ' Any failure in the lookup ends the block at once, before ResetLocalization. One case is
        ' when no form named "FormMain" is open. The captions then keep their earlier text.
        Try

            Dim formMain As Form = Application.OpenForms("FormMain")
            Dim prop As PropertyInfo = formMain.GetType.GetProperty("SelectedLanguage")
            Dim val As Object = prop.GetValue(formMain, Nothing)
            Dim mainLanguage As Constants.LanguageEnum = CType(val, Constants.LanguageEnum)

            ' The resource culture is switched only on a real change, before the captions are
            ' reloaded from it.
            If mainLanguage <> Me.SelectedLanguage Then
                Me.SelectedLanguage = mainLanguage
                My.Resources.CubePlayerLocalization.Culture = mvarCulture
            End If

            ResetLocalization()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause. It is reached through ButtonAccept_Click_1 and the Enter
    ''' key.
    ''' </summary>
    Private Sub ButtonAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        ' Ending the modal loop by its result keeps the form alive, so the caller can still read
        ' DialogOk and the fields afterwards (a hidden modal form leaves the other windows disabled).
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Accept is enabled only while the trimmed user name has text. An empty password is still
    ''' accepted.
    ''' </summary>
    Private Sub TextBoxUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxUser.TextChanged
        If Me.TextBoxUser.Text.Trim.Length > 0 Then
            Me.ButtonAccept.Enabled = True
        Else
            Me.ButtonAccept.Enabled = False
        End If
    End Sub

    Private Sub ButtonAccept_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAccept.Click
        Me.ButtonAccept_Click(sender, e)
    End Sub

    Private Sub ButtonCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.ButtonCancel_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Reloads all six captions from the resource set. The culture set on it beforehand decides
    ''' their language.
    ''' </summary>
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
        Me.ButtonAccept.Text = My.Resources.CubePlayerLocalization.Z00004_OK
        Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.Z00004_CANCEL
        Me.Label1.Text = My.Resources.CubePlayerLocalization.Z00001_SERVER_NAME
        Me.Label2.Text = My.Resources.CubePlayerLocalization.Z00004_INSTANCE
        Me.Label3.Text = My.Resources.CubePlayerLocalization.Z00004_USERNAME
        Me.Label4.Text = My.Resources.CubePlayerLocalization.Z00004_PASSSWORD
    End Sub

    Public Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As Constants.LanguageEnum)
            ' Setting the same language again leaves the culture unchanged. A value not listed
            ' below keeps the previous culture.
            If mvarSelectedLanguage <> value Then
                mvarSelectedLanguage = value

                If mvarCulture Is Nothing Then
                    mvarCulture = CultureInfo.CurrentCulture
                    mvarCulture = CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case Constants.LanguageEnum.English
                        mvarCulture = CultureInfo.CreateSpecificCulture("")
                    Case Constants.LanguageEnum.French
                        mvarCulture = CultureInfo.CreateSpecificCulture("fr-FR")
                    Case Constants.LanguageEnum.Croatian
                        mvarCulture = CultureInfo.CreateSpecificCulture("hr-HR")
                    Case Constants.LanguageEnum.Spanish
                        mvarCulture = CultureInfo.CreateSpecificCulture("es-ES")
                    Case Constants.LanguageEnum.German
                        mvarCulture = CultureInfo.CreateSpecificCulture("de-DE")
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Enter follows the Accept button's enabled state, so an empty user name cannot be accepted
    ''' from the keyboard. Escape always cancels.
    ''' </summary>
    Private Sub DialogPassword_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                If Me.ButtonAccept.Enabled Then
                    ButtonAccept_Click(Nothing, EventArgs.Empty)
                End If
            Case Keys.Escape
                ButtonCancel_Click(Nothing, EventArgs.Empty)
        End Select
    End Sub

    Private Sub DialogPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub DialogPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub DialogPassword_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim jj As Integer = 0
    End Sub

    Private Sub DialogPassword_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown

    End Sub
End Class
