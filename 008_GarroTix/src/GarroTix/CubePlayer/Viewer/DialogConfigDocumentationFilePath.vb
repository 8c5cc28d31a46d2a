' Lets the user type or browse to one folder, which RootFolder returns trimmed. OK is enabled only
' while the trimmed text is non-blank. Because TextChanged is handled, loading the configured
' folder in the constructor already applies that rule.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Picks the folder documentation files are written to. It starts from the folder the configuration holds now; the caller stores
''' the accepted folder.
''' </summary>
Public Class DialogConfigDocumentationFilePath
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private WithEvents TextBoxFolder As New TextBox
    Private WithEvents ButtonBrowse As New Button With {.Text = "...", .AutoSize = True}

    Public Sub New()
        MyBase.New()
        Me.Text = "Documentation files"
        Dim table As TableLayoutPanel = CreateFieldTable(Me)
        ' A third column is added for the browse button placed after the label and the text box.
        table.ColumnCount = 3
        AddField(table, "Folder:", TextBoxFolder)
        table.Controls.Add(ButtonBrowse)
        ' A failure reading the configuration leaves the field empty rather than stopping the
        ' dialog.
        Try
            TextBoxFolder.Text = FormMain.MainForm.CPConfiguration.DocumentationFilePath
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property RootFolder() As String
        Get
            Return TextBoxFolder.Text.Trim
        End Get
    End Property

    Private Sub OnFolderChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFolder.TextChanged
        ButtonOk.Enabled = TextBoxFolder.Text.Trim.Length > 0
    End Sub

    Private Sub OnButtonBrowseClick(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonBrowse.Click
        Using dialog As New FolderBrowserDialog
            dialog.SelectedPath = TextBoxFolder.Text
            ' Only an accepted browse replaces the text, and the browser starts from whatever
            ' folder is typed.
            If dialog.ShowDialog(Me) = DialogResult.OK Then TextBoxFolder.Text = dialog.SelectedPath
        End Using
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
