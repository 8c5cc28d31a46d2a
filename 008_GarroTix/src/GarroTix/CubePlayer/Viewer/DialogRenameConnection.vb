' Edits four connection values in one dialog. The constructor fills four text boxes with the
' values it is given. The caller reads them back through the read-only properties once the dialog
' closes with OK. Each property trims surrounding white space, so the value returned can differ
' from the text shown.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Edits a registered connection's display name, server, database and cube. The caller reads the
''' four values when the dialog returns DialogResult.OK.
''' </summary>
Public Class DialogRenameConnection
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private ReadOnly TextBoxConnectionName As New TextBox
    Private ReadOnly TextBoxServerName As New TextBox
    Private ReadOnly TextBoxDatabaseName As New TextBox
    Private ReadOnly TextBoxCubeName As New TextBox

    Public Sub New(ByVal MyConnectionName As String, ByVal MyServerName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String)
        MyBase.New()
        Me.Text = "Connection"
        Dim table As TableLayoutPanel = CreateFieldTable(Me)
        AddField(table, "Name:", TextBoxConnectionName)
        AddField(table, "Server:", TextBoxServerName)
        AddField(table, "Database:", TextBoxDatabaseName)
        AddField(table, "Cube:", TextBoxCubeName)
        TextBoxConnectionName.Text = MyConnectionName
        TextBoxServerName.Text = MyServerName
        TextBoxDatabaseName.Text = MyDatabaseName
        TextBoxCubeName.Text = MyCubeName
        ' OK is enabled at once and nothing is checked, so any of the four values can come back
        ' empty.
        ButtonOk.Enabled = True
    End Sub

    Public ReadOnly Property ConnectionName() As String
        Get
            ' Text is trimmed, so "  Sales " is returned as "Sales", and a name made only of
            ' spaces becomes an empty string.
            Return TextBoxConnectionName.Text.Trim
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return TextBoxServerName.Text.Trim
        End Get
    End Property

    Public ReadOnly Property DatabaseName() As String
        Get
            Return TextBoxDatabaseName.Text.Trim
        End Get
    End Property

    Public ReadOnly Property CubeName() As String
        Get
            Return TextBoxCubeName.Text.Trim
        End Get
    End Property

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' The flag is set before DialogResult, because setting DialogResult closes the modal
        ' dialog.
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Cancel leaves mvarDialogOk untouched, so callers can tell the two outcomes apart.
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
