' Builds a Server.Connection from the typed fields and asks the solution client's server client to
' register it. The caller sets ImageList16 and then calls InitialiseControlState, which sets the
' button icons and runs the required-field check once so OK starts disabled. Connection stays
' Nothing until a registration succeeds, so it only holds a value when the dialog closed with OK.
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace GarroTix.Dialogs.MSOlap80.InteropAdomd

''' <summary>
''' Registers a new cube connection with the solution client's server client: display name,
''' server, instance, database, cube and the credentials. On accept the connection is registered
''' and returned in Connection; a refused registration keeps the dialog open with its message.
''' </summary>
Public Class DialogCreateCubeConnection
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Public ImageList16 As ImageList
    Public ImageList16Olap As ImageList
    Private ReadOnly mvarClient As Solutions.Client
    Private ReadOnly mvarLanguage As LanguageEnum
    Private mvarConnection As Server.Connection
    Private WithEvents TextDisplayName As New TextBox
    Private WithEvents TextServerName As New TextBox
    Private ReadOnly TextInstanceName As New TextBox
    Private WithEvents TextDatabaseName As New TextBox
    Private WithEvents TextCubeName As New TextBox
    Private ReadOnly TextUserName As New TextBox
    Private ReadOnly TextPassword As New TextBox With {.UseSystemPasswordChar = True}

    Public Sub New(ByVal MyClient As Solutions.Client, ByVal MyLanguage As LanguageEnum)
        MyBase.New()
        mvarClient = MyClient
        mvarLanguage = MyLanguage
        Me.Text = "New connection"
        Dim table As TableLayoutPanel = GarroTix.CubePlayer.Viewer.CreateFieldTable(Me)
        GarroTix.CubePlayer.Viewer.AddField(table, "Name:", TextDisplayName)
        GarroTix.CubePlayer.Viewer.AddField(table, "Server:", TextServerName)
        GarroTix.CubePlayer.Viewer.AddField(table, "Instance:", TextInstanceName)
        GarroTix.CubePlayer.Viewer.AddField(table, "Database:", TextDatabaseName)
        GarroTix.CubePlayer.Viewer.AddField(table, "Cube:", TextCubeName)
        GarroTix.CubePlayer.Viewer.AddField(table, "User:", TextUserName)
        GarroTix.CubePlayer.Viewer.AddField(table, "Password:", TextPassword)
    End Sub

    Public Sub InitialiseControlState()
        Try
            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)
        Catch ex As Exception
        End Try
        ' Runs the field check by hand because no text has changed yet, so empty required fields
        ' leave OK disabled.
        OnFieldChanged(Nothing, EventArgs.Empty)
    End Sub

    Public ReadOnly Property Connection() As Server.Connection
        Get
            Return mvarConnection
        End Get
    End Property

    ''' <summary>
    ''' Only name, server, database and cube are watched; instance, user and password may stay
    ''' empty. For example, with name, server and database filled but cube blank, OK stays disabled.
    ''' </summary>
    Private Sub OnFieldChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextDisplayName.TextChanged, TextServerName.TextChanged, TextDatabaseName.TextChanged, TextCubeName.TextChanged
        ButtonOk.Enabled = TextDisplayName.Text.Trim <> "" AndAlso TextServerName.Text.Trim <> "" AndAlso TextDatabaseName.Text.Trim <> "" AndAlso TextCubeName.Text.Trim <> ""
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Dim errorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
        Dim serverClient As Server.Client = mvarClient.InteropAdomdServerClient
        ' Every field is trimmed except user and password, which pass as typed so their spaces are
        ' kept. The connection is stamped with the current time.
        Dim newConnection As New Server.Connection(serverClient, TextDisplayName.Text.Trim, "", TextServerName.Text.Trim, TextInstanceName.Text.Trim, _
            TextDatabaseName.Text.Trim, TextCubeName.Text.Trim, Date.Now, TextUserName.Text, TextPassword.Text)
        ' A refused registration shows the returned error's description, or a general message when
        ' none came back. It then exits without closing, so the user can correct the fields and
        ' try again.
        If Not serverClient.RegisterConnection(newConnection, errorInfo) Then
            MessageBox.Show(If(errorInfo Is Nothing, "The connection could not be registered.", errorInfo.Description), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Connection is set only after a successful registration.
        mvarConnection = newConnection
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
