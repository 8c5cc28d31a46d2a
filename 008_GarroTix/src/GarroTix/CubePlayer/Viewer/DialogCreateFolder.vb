' Collects a folder name from the user, checks it, and creates that folder under a directory the
' caller supplies beforehand through DefaultDirectory. The constructor picks a banner image to
' match the active tool strip renderer and loads button images and localized captions. Typing in
' the name box turns the OK button on or off, and OK or Enter runs the check, the existence test
' and the creation. The dialog hides rather than closes, so the caller reads DialogOk and
' ItemLocation afterwards to learn whether a folder was made and where.
Imports GarroTix.WinForms
Imports System.Windows.Forms

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogCreateFolder

    ''' <summary>
    ''' Parent directory that ItemLocation joins the typed name onto; it is never checked here.
    ''' </summary>
    Private mvarDefaultDirectory As String
    ''' <summary>
    ''' Becomes True only after a folder is actually created, and Cancel or Escape sets it back to
    ''' False.
    ''' </summary>
    Private mvarDialogOk As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.txtItemName.Select()

        ' Lets the form's KeyDown handler see Enter and Escape before the focused text box does.
        Me.KeyPreview = True

        Try

            ' Select Case True takes the first case whose test holds, and each test compares exact
            ' types with Is, so a subclass of any listed renderer falls through to Case Else.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Dim MyAssembly As System.Reflection.Assembly
                    MyAssembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim MyImageStream As System.IO.Stream = MyAssembly.GetManifestResourceStream("Banner_Black.bmp")
                    Dim MyBitmap As New Bitmap(MyImageStream)
                    If MyBitmap Is Nothing = False Then
                        Me.PanelTop.PanelBackgroundImage = MyBitmap
                    End If

                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Dim MyAssembly As System.Reflection.Assembly
                    MyAssembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim MyImageStream As System.IO.Stream = MyAssembly.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim MyBitmap As New Bitmap(MyImageStream)
                    If MyBitmap Is Nothing = False Then
                        Me.PanelTop.PanelBackgroundImage = MyBitmap
                    End If

                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Dim MyAssembly As System.Reflection.Assembly
                    MyAssembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim MyImageStream As System.IO.Stream = MyAssembly.GetManifestResourceStream("Banner_Silver.bmp")
                    Dim MyBitmap As New Bitmap(MyImageStream)
                    If MyBitmap Is Nothing = False Then
                        Me.PanelTop.PanelBackgroundImage = MyBitmap
                    End If
                ' Any other renderer gets the same blue banner as the standard Office 2007
                ' renderer.
                Case Else
                    Dim MyAssembly As System.Reflection.Assembly
                    MyAssembly = System.Reflection.Assembly.GetExecutingAssembly()
                    Dim MyImageStream As System.IO.Stream = MyAssembly.GetManifestResourceStream("Banner_Blue.bmp")
                    Dim MyBitmap As New Bitmap(MyImageStream)
                    If MyBitmap Is Nothing = False Then
                        Me.PanelTop.PanelBackgroundImage = MyBitmap
                    End If
            End Select
        Catch ex As Exception
        End Try

        ' Any exception here is swallowed, so the assignments after the failing line are skipped
        ' and those controls keep their designer values.
        Try
            Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)

            'Localized Ui Options
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.Labelname.Text = My.Resources.CubePlayerLocalization.ELEMENT_NAME
            Me.Text = My.Resources.CubePlayerLocalization.MENU_NEW_FOLDER
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.MENU_NEW_FOLDER
            Me.Icon = FormMain.MainForm.Icon

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Read-only for callers; only the button handlers change the backing field.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

    Public Property DefaultDirectory() As String
        Get
            Return mvarDefaultDirectory
        End Get
        Set(ByVal Value As String)
            mvarDefaultDirectory = Value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed, so a name typed as "  Music " is returned as "Music".
    ''' </summary>
    Public ReadOnly Property ItemName() As String
        Get
            Return Me.txtItemName.Text.Trim
        End Get
    End Property

    ''' <summary>
    ''' With DefaultDirectory "C:\Data" and the text "  Music ", this gives "C:\Data\Music"; a
    ''' DefaultDirectory of Nothing joins as an empty string, giving "\Music".
    ''' </summary>
    Public ReadOnly Property ItemLocation() As String
        Get
            Return mvarDefaultDirectory & "\" & Me.ItemName
        End Get
    End Property

    Private Sub OnTextBoxChanged(ByVal MySender As Object, ByVal e As System.EventArgs) Handles txtItemName.TextChanged
        UpdateButtonStatus()

    End Sub

    ''' <summary>
    ''' OK stays disabled while the box holds only spaces, because the trimmed length is then zero.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim MyEnabled As Boolean = Me.txtItemName.Text.Trim.Length > 0
        Me.ButtonOk.Enabled = MyEnabled
    End Sub

    ''' <summary>
    ''' Shows a warning and returns False when the trimmed name holds any character from the array,
    ''' which are the characters the message lists; otherwise it returns True.
    ''' </summary>
    Private Function CheckItemName() As Boolean
        Dim MyString As String = Me.txtItemName.Text.Trim
        Dim MyArray() As Char = {Chr(92), Chr(47), Chr(58), Chr(42), Chr(63), Chr(34), Chr(60), Chr(62), Chr(124)}
        ' IndexOfAny returns -1 only when no character from the array occurs anywhere in the
        ' string.
        If MyString.IndexOfAny(MyArray) <> -1 Then
            MessageBox.Show("Invalid item name." & Chr(13) & "Since item naming is strictly followed." & _
                            "Item cannot contain any of the following character." & Chr(13) & _
                            "The invalid characters are: '\','/', ':', '*','?','" & Chr(34) & "','<','>',|'", _
                             "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

#Region "Button Events"

    Private Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Hiding rather than closing keeps the instance alive, so the caller can still read
        ' DialogOk after ShowDialog returns.
        mvarDialogOk = False
        Me.Hide()

    End Sub

    Private Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click

    End Sub

    Private Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click

        Dim MyMessage As String = String.Empty
        Dim MyDirectoryInfo As System.IO.DirectoryInfo
        ' An empty trimmed name does nothing and leaves the dialog open; Enter cannot reach this
        ' case because OK is disabled then.
        If Me.ItemName = "" Then

        ElseIf CheckItemName() = False Then
            Exit Sub
        Else
            Try
            MyDirectoryInfo = New System.IO.DirectoryInfo(ItemLocation)
            ' An existing folder is reported and the dialog stays open with DialogOk unchanged, so
            ' the user can type another name.
            If MyDirectoryInfo.Exists Then
                MyMessage = "Folder by this name " & Chr(13) & Chr(10)
                MyMessage = MyMessage & "'" & Me.ItemLocation & "'" & Chr(13) & Chr(10)
                MyMessage = MyMessage & "already exists. " & Chr(13) & Chr(10)
                System.Windows.Forms.MessageBox.Show(MyMessage, _
                                                        "CubePlayer", _
                                                        Windows.Forms.MessageBoxButtons.OK, _
                                                        Windows.Forms.MessageBoxIcon.Information)
            Else
                MyDirectoryInfo.Create()
                ' DialogOk is set only after Create succeeds, so a caller never sees True for a
                ' folder that was not made.
                mvarDialogOk = True
                Me.Hide()
            End If
            Catch ex As Exception
                ' The folder could not be created, so the dialog stays open.
                System.Windows.Forms.MessageBox.Show(ex.Message, _
                                                        "CubePlayer", _
                                                        Windows.Forms.MessageBoxButtons.OK, _
                                                        Windows.Forms.MessageBoxIcon.Exclamation)
            End Try
        End If

    End Sub

#End Region

    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter follows the OK button's enabled state, so it is ignored while the trimmed
                ' name is empty.
                If Not ButtonOk.Enabled Then
                    Exit Sub
                End If
                ' The sender passed is Nothing, and neither button handler reads its sender.
                OnButtonOkClick(Nothing, EventArgs.Empty)

            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)

        End Select

    End Sub


End Class
End Namespace
