' The constructor builds the field table, each AddParameter call adds one labelled row to it, and
' InitialiseControlState sets the buttons. After the dialog closes, ParameterValues reads the rows
' back. Parameters must be added before the dialog is shown, and the values are read after OK,
' while the controls still hold what the user typed.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Asks for the values of a report's parameters: one row per parameter added, a list of its
''' valid values when the report gives them, a text box otherwise, both starting from the
''' parameter's default value. ParameterValues holds the values in the order the parameters were
''' added.
''' </summary>
Public Class FormReportParameter
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private mvarTable As TableLayoutPanel
    ''' <summary>
    ''' Holds one control per AddParameter call, in call order. Index i here is the row of the i-th
    ''' parameter and the i-th entry of ParameterValues.
    ''' </summary>
    Private ReadOnly mvarValueControls As New List(Of Control)

    Public Sub New()
        MyBase.New()
        Me.Text = "Report parameters"
        mvarTable = CreateFieldTable(Me)
    End Sub

    Public Sub InitialiseControlState()
        ButtonOk.Enabled = True
        Try
            ' The pictures come from the main form's image list. Any failure while fetching them
            ' is swallowed, so the dialog still opens with plain buttons.
            ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub AddParameter(ByVal MyParameter As GarroTix.ReportingServices.ObjectModel.ReportParameter)
        ' Only the first default value counts. With defaults {"A","B"}, the row starts at "A".
        ' With no defaults, or Nothing, it starts empty.
        Dim defaultValue As String = ""
        If MyParameter.DefaultValues IsNot Nothing Then
            For Each value As GarroTix.ReportingServices.ObjectModel.ReportParameterValue In MyParameter.DefaultValues
                defaultValue = value.Value
                Exit For
            Next
        End If
        Dim valueControl As Control
        If MyParameter.ValidValues IsNot Nothing AndAlso MyParameter.ValidValues.Count > 0 Then
            ' DropDown style lets the user type a value that is not in the list, so the value read
            ' back is the combo's Text, not its selected item.
            Dim combo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown}
            For Each value As GarroTix.ReportingServices.ObjectModel.ReportParameterValue In MyParameter.ValidValues
                combo.Items.Add(value.Value)
            Next
            valueControl = combo
        Else
            valueControl = New TextBox
        End If
        ' The default is set after the list is filled. A combo shows it even when it is not one of
        ' the valid values.
        valueControl.Text = defaultValue
        AddField(mvarTable, MyParameter.Name & " (" & MyParameter.DataType & "):", valueControl)
        mvarValueControls.Add(valueControl)
    End Sub

    Public ReadOnly Property ParameterValues() As GarroTix.Strings.CPStrings
        Get
            ' Each control's current Text is read every time the property is called. An untouched
            ' empty box gives "".
            Dim values As New GarroTix.Strings.CPStrings
            For Each valueControl As Control In mvarValueControls
                values.Add(valueControl.Text)
            Next
            Return values
        End Get
    End Property

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' mvarDialogOk is set before DialogResult, because setting DialogResult closes the modal
        ' dialog.
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' Cancel leaves mvarDialogOk as it was.
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
