Imports GarroTix.Utility.Documents.Parameters

Namespace Global.GarroTix.WinForms

    ''' <summary>
    ''' Edits a query parameter that takes a typed value rather than cube elements, beside the
    ''' ElementFinder of the parameter dialogs: the displayed value (the caption), the value the
    ''' query receives, and whether the parameter is used. With CopyDisplayValueIntoCurrentValue
    ''' set, the displayed value is the value too and only it is asked for. Accept writes them
    ''' into the DocumentParameter and raises OnAccept.
    ''' </summary>
    Public Class ElementEditor
        Inherits System.Windows.Forms.UserControl

        Public Event OnAccept()

        Private mvarParameter As DocumentParameter
        Private ReadOnly mvarCaption As New TextBox With {.Dock = DockStyle.Top}
        Private ReadOnly mvarValue As New TextBox With {.Dock = DockStyle.Top}
        Private ReadOnly mvarValueLabel As New Label With {.Dock = DockStyle.Top, .Text = "Value", .AutoSize = True}
        Private ReadOnly mvarEnabled As New CheckBox With {.Dock = DockStyle.Top, .Text = "Include", .Checked = True}
        Private ReadOnly mvarAccept As New Button With {.Dock = DockStyle.Top, .Text = "Accept"}

        Public Sub New()
            ' Docked to the top in reverse, so they stand caption, value, include, accept.
            Controls.AddRange(New Control() {mvarAccept, mvarEnabled, mvarValue, mvarValueLabel, mvarCaption, New Label With {.Dock = DockStyle.Top, .Text = "Displayed value", .AutoSize = True}})
            AddHandler mvarAccept.Click, Sub() Accept()
        End Sub

        ''' <summary>
        ''' Shows the parameter's values for editing; nothing is written back before Accept.
        ''' </summary>
        Public Sub UseParameter(ByVal MyParameter As DocumentParameter)
            mvarParameter = MyParameter
            If MyParameter Is Nothing Then Exit Sub
            mvarCaption.Text = If(MyParameter.Value.DisplayValue, "").ToString
            mvarValue.Text = If(MyParameter.Value.CurrentValue, "").ToString
            mvarValueLabel.Visible = Not MyParameter.CopyDisplayValueIntoCurrentValue
            mvarValue.Visible = Not MyParameter.CopyDisplayValueIntoCurrentValue
            mvarEnabled.Checked = MyParameter.Enabled
        End Sub

        Public Sub Accept()
            If mvarParameter Is Nothing Then Exit Sub
            mvarParameter.Value.DisplayValue = mvarCaption.Text
            mvarParameter.Value.CurrentValue = If(mvarParameter.CopyDisplayValueIntoCurrentValue, mvarCaption.Text, mvarValue.Text)
            mvarParameter.Enabled = mvarEnabled.Checked
            RaiseEvent OnAccept()
        End Sub

    End Class

End Namespace
