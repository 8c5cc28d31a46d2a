Imports GarroTix.Connectors.MSOlap80.Constants

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Asks for the language of the user interface on the first start.
''' </summary>
Public Class DialogLocalization
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private ReadOnly ComboLanguage As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}

    Public Sub New()
        MyBase.New()
        Me.Text = "Language"
        AddField(CreateFieldTable(Me), "Language:", ComboLanguage)
        ' Default shares its value with English, so only the named languages are offered.
        For Each name As String In [Enum].GetNames(GetType(LanguageEnum))
            If name <> "Default" Then ComboLanguage.Items.Add(name)
        Next
        If ComboLanguage.Items.Count > 0 Then ComboLanguage.SelectedIndex = 0
        ButtonOk.Enabled = True
    End Sub

    Public ReadOnly Property SelectedLanguae() As LanguageEnum
        Get
            If ComboLanguage.SelectedItem Is Nothing Then Return LanguageEnum.Default
            Return CType([Enum].Parse(GetType(LanguageEnum), CStr(ComboLanguage.SelectedItem)), LanguageEnum)
        End Get
    End Property

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
