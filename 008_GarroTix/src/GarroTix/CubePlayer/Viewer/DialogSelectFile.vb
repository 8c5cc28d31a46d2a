' A dialog that lists the given file paths, leaving out any ending in .zip or .rar, so the user
' can pick entries that the caller then reads through SelectedFiles. The constructor first
' localizes captions and images, then binds the filtered list and matches the visual style to the
' active ToolStrip renderer. OK or Enter sets mvarDialogOk to True and DialogResult to OK before
' hiding, while Cancel or Escape sets mvarDialogOk to False and hides. Double-clicking an item
' closes the dialog with OK, and the OK button stays enabled only while an item is selected.
Imports GarroTix.Forms.FormBase.DialogBase
Imports GarroTix.Utility
Imports C1.Win.C1Ribbon


Namespace GarroTix.CubePlayer.Viewer
Public Class DialogSelectFile
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab
    ''' <summary>
    ''' Picks the ribbon visual style by the exact runtime type of the current ToolStrip renderer,
    ''' so a subclass of these renderers falls through to Blue.
    ''' </summary>
    Public Sub InitColors()
        Try
            If ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = Color.White
            ElseIf ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If
            ' Every branch and the Catch end with a white background, so even a failed type check
            ' leaves the form readable.
            Me.BackColor = Color.White
        Catch Err As Exception
            Me.BackColor = Color.White
        End Try
    End Sub


    Public Sub New(ByVal files As String())
        MyBase.New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Localization()
        ' If every entry turns out to be an archive, the constructor clears the list before
        ' exiting early; otherwise this unfiltered array is replaced below.
        lstFiles.DataSource = files
        InitColors()
        ' The loop joins the kept paths into one pipe-delimited string, and later steps split it
        ' back into an array.
        Dim _string As String = ""
        Dim _split() As String
        Dim _xstring As String = ""
        For Each item As String In files
            ' The match ignores case, so names ending in ".ZIP" or ".RAR" are skipped as well.
            If item.ToString.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) OrElse item.ToString.EndsWith(".rar", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If
            _string = _string & item.ToString & "|"
        Next
        ' Reached when files is empty or every entry is a .zip or .rar archive.
        If _string.Length <= 0 Then
            MessageBox.Show("Documentation folder is empty." & vbNewLine & "There is no available documentation.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            lstFiles.DataSource = New String() {}
            Exit Sub
        End If
        ' Every kept entry adds a trailing pipe, so the last one is dropped by copying all but the
        ' final character; for example, "a.pdf|b.doc|" becomes "a.pdf|b.doc", which splits into
        ' {"a.pdf", "b.doc"}.
        If _string(_string.Length - 1) = "|" Then
            For i As Integer = 0 To _string.Length - 2
                _xstring = _xstring + _string(i)
            Next
        End If
        _split = Split(_xstring, "|")
        lstFiles.DataSource = _split
    End Sub

    ''' <summary>
    ''' Returns the text of each selected list entry in selection order, or an empty array when
    ''' nothing is selected.
    ''' </summary>
    Public ReadOnly Property SelectedFiles() As String()
        Get
            Dim _lst As New List(Of String)
            For Each item As Object In lstFiles.SelectedItems
                _lst.Add(item.ToString())
            Next
            Return _lst.ToArray
        End Get
    End Property

    Private Sub Localization()
        ' Any failure here, such as a missing resource or an unloaded main form, is swallowed, and
        ' the assignments after it are skipped.
        Try
            'titulos
            Me.Text = My.Resources.CubePlayerLocalization.Z00002_DIALOG_EXTERNAL_HELP

            PanelTop.PanelText = My.Resources.CubePlayerLocalization.Z00002_DIALOG_EXTERNAL_HELP

            'elementos predefinidos
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            'imagenes
            ButtonHelp.Image = CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = CubePlayer.Viewer.FormMain.MainForm.ImageList16.Images.Item(ImageIndexes.ImageIndexCancel)

            'icono de la ventana
            Me.Icon = CubePlayer.Viewer.FormMain.MainForm.Icon

        Catch _exception As Exception

        End Try
        ' Set outside the Try so it always runs, letting OnMeKeyDown see Enter, Escape and F1
        ' before the focused list does.
        Me.KeyPreview = True
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        ' Hiding keeps the instance alive so the caller can still read SelectedFiles.
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' This guard keeps Enter from accepting while nothing is selected, matching the
                ' disabled OK button.
                If Not ButtonOk.Enabled Then
                    Return
                End If
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape
                OnButtonCancelClick(Nothing, EventArgs.Empty)

            Case Keys.F1
                OnButtonHelpClick(Nothing, EventArgs.Empty)

        End Select
    End Sub

    Private Sub lstFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFiles.SelectedIndexChanged
        ButtonOk.Enabled = (lstFiles.SelectedItem IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Sets DialogResult directly without calling OnButtonOkClick, so mvarDialogOk is not changed
    ''' on this path.
    ''' </summary>
    Private Sub lstFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFiles.DoubleClick
        If lstFiles.SelectedItem IsNot Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub


End Class
End Namespace
