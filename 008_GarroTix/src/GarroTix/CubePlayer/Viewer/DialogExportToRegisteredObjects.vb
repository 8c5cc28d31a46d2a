' Builds the target path from ItemLocation, the trimmed name and ItemExtension, shows it as the
' user types, and enables OK only for a name that is not empty and has no invalid file-name
' characters. On OK, whether that file exists decides the outcome. If there is no file,
' AllowReplacing is set to False. An existing file is refused unless AllowReplacing was set
' beforehand and the user confirms. Refusing or declining exits without a DialogResult, so the
' dialog stays open for another name.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Asks for the name an object is registered under in one of the client's folders (ItemLocation,
''' with ItemExtension). When a file of that name exists, it may only be replaced when
''' AllowReplacing is set and the user agrees; on return AllowReplacing tells whether an existing
''' object is being replaced.
''' </summary>
Public Class DialogExportToRegisteredObjects
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private WithEvents TextBoxName As New TextBox
    Private ReadOnly LabelFile As New Label With {.AutoSize = True}
    Private mvarItemLocation As String = ""
    Private mvarItemExtension As String = ""

    Public Sub New()
        MyBase.New()
        Me.Text = "Register"
        Dim table As TableLayoutPanel = CreateFieldTable(Me)
        AddField(table, "Name:", TextBoxName)
        AddField(table, "File:", LabelFile)
    End Sub

    Public Property AllowReplacing As Boolean

    Public Property ItemName() As String
        Get
            Return TextBoxName.Text.Trim
        End Get
        Set(ByVal value As String)
            TextBoxName.Text = value
        End Set
    End Property

    Public Property ItemLocation() As String
        Get
            Return mvarItemLocation
        End Get
        Set(ByVal value As String)
            mvarItemLocation = value
            ' Called directly so the file label and the OK state follow a change of location, not
            ' only typing. The sender is Nothing here.
            OnNameChanged(Nothing, EventArgs.Empty)
        End Set
    End Property

    Public Property ItemExtension() As String
        Get
            Return mvarItemExtension
        End Get
        Set(ByVal value As String)
            mvarItemExtension = value
            OnNameChanged(Nothing, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property ItemFile() As String
        Get
            ' For example, location "C:\Objects", name " Sales " and extension ".set" give
            ' "C:\Objects\Sales.set", because ItemName trims the name.
            Return mvarItemLocation & "\" & ItemName & mvarItemExtension
        End Get
    End Property

    Private Sub OnNameChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxName.TextChanged
        LabelFile.Text = ItemFile
        ' An empty name, or a name with a character such as "/" or "*", keeps OK disabled.
        ButtonOk.Enabled = ItemName <> "" AndAlso ItemName.IndexOfAny(IO.Path.GetInvalidFileNameChars) < 0
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        If IO.File.Exists(ItemFile) Then
            If Not AllowReplacing Then
                MessageBox.Show("'" & ItemFile & "' already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If MessageBox.Show("'" & ItemFile & "' already exists." & vbCrLf & "Do you want to replace it?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
            ' Set again on every accepted OK, so after the dialog the property tells whether a
            ' replacement happened, not only whether one was allowed.
            AllowReplacing = True
        Else
            AllowReplacing = False
        End If
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
