' Fills the server list from the main form's report client when the dialog is built and selects
' the first server. OK is enabled only while the trimmed name is not empty and a server is
' selected. After a DialogResult of OK, the caller reads ItemName, ItemServer, ItemLocation and
' the state of ChkOverwrite. The folder is passed on trimmed and is not checked.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Asks where a report is published: the registered report server, the folder on it and the
''' report's name, and whether an existing report of that name is overwritten.
''' </summary>
Public Class DialogExportToReportServer
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private WithEvents TextBoxName As New TextBox
    Private WithEvents ComboServer As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly TextBoxLocation As New TextBox With {.Text = "/"}
    Public ReadOnly ChkOverwrite As New CheckBox With {.Text = "Overwrite an existing report", .AutoSize = True}

    Public Sub New()
        MyBase.New()
        Me.Text = "Publish to report server"
        Dim table As TableLayoutPanel = CreateFieldTable(Me)
        AddField(table, "Name:", TextBoxName)
        AddField(table, "Server:", ComboServer)
        AddField(table, "Folder:", TextBoxLocation)
        AddField(table, "", ChkOverwrite)
        ' Any failure while reading the servers is swallowed. The list then stays empty, and every
        ' later name change leaves OK disabled because ItemServer returns "".
        Try
            Dim servers As GarroTix.ReportingServices.ObjectModel.Servers = FormMain.MainForm.ReportClient.Servers
            For i As Integer = 0 To servers.Count - 1
                ComboServer.Items.Add(servers(i).Name)
            Next
        Catch ex As Exception
        End Try
        ' Selecting here raises SelectedIndexChanged, so OnFieldChanged runs while the name is
        ' still empty.
        If ComboServer.Items.Count > 0 Then ComboServer.SelectedIndex = 0
    End Sub

    Public Property ItemName() As String
        Get
            Return TextBoxName.Text.Trim
        End Get
        Set(ByVal value As String)
            TextBoxName.Text = value
        End Set
    End Property

    Public ReadOnly Property ItemServer() As String
        Get
            ' Returns an empty string when nothing is selected, which is the value the OK check
            ' compares against.
            Return If(ComboServer.SelectedItem Is Nothing, "", CStr(ComboServer.SelectedItem))
        End Get
    End Property

    Public ReadOnly Property ItemLocation() As String
        Get
            Return TextBoxLocation.Text.Trim
        End Get
    End Property

    Private Sub OnFieldChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxName.TextChanged, ComboServer.SelectedIndexChanged
        ButtonOk.Enabled = ItemName <> "" AndAlso ItemServer <> ""
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Nothing is validated here. The enable rule in OnFieldChanged is the only check.
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
