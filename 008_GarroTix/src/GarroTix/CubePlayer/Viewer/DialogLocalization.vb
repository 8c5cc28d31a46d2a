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
        ' The enum gives each language several names; each language is offered once, under the
        ' first name declared for it other than Default (English for 0).
        Dim MyValues As New List(Of Integer)
        For Each MyField As System.Reflection.FieldInfo In GetType(LanguageEnum).GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Static)
            Dim MyValue As Integer = CInt(MyField.GetValue(Nothing))
            If MyField.Name <> "Default" AndAlso Not MyValues.Contains(MyValue) Then
                MyValues.Add(MyValue)
                ComboLanguage.Items.Add(MyField.Name)
            End If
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
