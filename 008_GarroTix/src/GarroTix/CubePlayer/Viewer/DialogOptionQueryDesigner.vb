' Loads the designer options from the main form's configuration, and the two auto-size thresholds
' from the solution client, when the dialog is built. OK writes the check boxes and texts back
' into the configuration's Designer settings. It does not write the thresholds; the caller reads
' AutoSizeColTreshold and AutoSizeRowTreshold instead. Cancel writes nothing. The licence combo
' starts disabled, and only setting LicMod to "EE" enables it. That same setting decides whether
' OK stores the chosen licence mode.
Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Edits the query designer's options. On accept they are written back to the configuration's
''' Designer settings; the auto-size thresholds are read by the caller from this dialog. The
''' licence mode can only be picked when the caller's LicMod is "EE" (the enterprise edition).
''' </summary>
Public Class DialogOptionQueryDesigner
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private ReadOnly CheckNonFormatedValue As New CheckBox With {.Text = "Use non-formatted values", .AutoSize = True}
    Private ReadOnly CheckHeirarchyShortName As New CheckBox With {.Text = "Use short hierarchy names", .AutoSize = True}
    Private ReadOnly CheckDoubleBlanks As New CheckBox With {.Text = "Use double blanks", .AutoSize = True}
    Private ReadOnly CheckX5 As New CheckBox With {.Text = "X5", .AutoSize = True}
    Private ReadOnly CheckX6 As New CheckBox With {.Text = "X6", .AutoSize = True}
    Private ReadOnly TextForcedLineBreak As New TextBox
    Private ReadOnly TextHelpFilePath As New TextBox
    Private ReadOnly TextOpenWithApplication As New TextBox
    Private ReadOnly ComboLicenseMod As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly NumericColTreshold As New NumericUpDown With {.Maximum = 100000}
    Private ReadOnly NumericRowTreshold As New NumericUpDown With {.Maximum = 100000}
    Private mvarLicMod As String = ""

    Public Sub New()
        MyBase.New()
        Me.Text = "Query designer options"
        Dim table As TableLayoutPanel = CreateFieldTable(Me)
        AddField(table, "", CheckNonFormatedValue)
        AddField(table, "", CheckHeirarchyShortName)
        AddField(table, "", CheckDoubleBlanks)
        AddField(table, "", CheckX5)
        AddField(table, "", CheckX6)
        AddField(table, "Forced line break:", TextForcedLineBreak)
        AddField(table, "Help file:", TextHelpFilePath)
        AddField(table, "Open files with:", TextOpenWithApplication)
        AddField(table, "Licence mode:", ComboLicenseMod)
        AddField(table, "Auto-size columns under:", NumericColTreshold)
        AddField(table, "Auto-size rows under:", NumericRowTreshold)
        ' Only the height changes here; the width stays as the base form set it.
        Me.ClientSize = New Size(Me.ClientSize.Width, 460)
        ComboLicenseMod.Items.AddRange(New Object() {"PE", "SE", "EE"})
        ' Stays disabled until LicMod is set, so a caller that never sets LicMod gets a licence
        ' mode that cannot be changed.
        ComboLicenseMod.Enabled = False

        Dim designer As DesignerConfiguration = FormMain.MainForm.CPConfiguration.Designer
        ' With no Designer settings, the controls keep their defaults: boxes unchecked, texts
        ' empty and no licence mode selected.
        If designer IsNot Nothing Then
            CheckNonFormatedValue.Checked = designer.UseNonFormatedValue
            CheckHeirarchyShortName.Checked = designer.UseHeirarchyShortName
            CheckDoubleBlanks.Checked = designer.UseDoubleBlanks
            CheckX5.Checked = designer.UseX5
            CheckX6.Checked = designer.UseX6
            TextForcedLineBreak.Text = designer.StringForcedLineBreak
            TextHelpFilePath.Text = designer.SX2
            TextOpenWithApplication.Text = designer.SX4
            ComboLicenseMod.SelectedItem = designer.SX1
        End If
        ' The value is clamped into the control's 0 to 100000 range, because assigning a Value
        ' outside Minimum and Maximum throws. For example, -5 becomes 0 and 250000 becomes 100000.
        NumericColTreshold.Value = System.Math.Min(NumericColTreshold.Maximum, System.Math.Max(0, FormMain.MainForm.SolutionClient.AutoSizeColTreshold))
        NumericRowTreshold.Value = System.Math.Min(NumericRowTreshold.Maximum, System.Math.Max(0, FormMain.MainForm.SolutionClient.AutoSizeRowTreshold))
        ButtonOk.Enabled = True
    End Sub

    ''' <summary>"EE" lets the user pick the licence mode; any other value keeps it as stored.</summary>
    Public Property LicMod() As String
        Get
            Return mvarLicMod
        End Get
        Set(ByVal value As String)
            mvarLicMod = value
            ' Setting any value other than "EE" disables the combo again, for example "SE" after
            ' "EE".
            ComboLicenseMod.Enabled = (value = "EE")
        End Set
    End Property

    Public ReadOnly Property AutoSizeColTreshold() As Integer
        Get
            Return CInt(NumericColTreshold.Value)
        End Get
    End Property

    Public ReadOnly Property AutoSizeRowTreshold() As Integer
        Get
            Return CInt(NumericRowTreshold.Value)
        End Get
    End Property

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        With FormMain.MainForm.CPConfiguration
            ' Created on demand, so a configuration without Designer settings gains them on the
            ' first OK.
            If .Designer Is Nothing Then .Designer = New DesignerConfiguration
            .Designer.UseNonFormatedValue = CheckNonFormatedValue.Checked
            .Designer.UseHeirarchyShortName = CheckHeirarchyShortName.Checked
            .Designer.UseDoubleBlanks = CheckDoubleBlanks.Checked
            .Designer.UseX5 = CheckX5.Checked
            .Designer.UseX6 = CheckX6.Checked
            ' The line-break text is stored exactly as typed, while the two paths below are
            ' trimmed.
            .Designer.StringForcedLineBreak = TextForcedLineBreak.Text
            .Designer.SX2 = TextHelpFilePath.Text.Trim
            .Designer.SX4 = TextOpenWithApplication.Text.Trim
            ' If the combo is disabled or nothing is selected, the stored licence mode stays
            ' unchanged.
            If ComboLicenseMod.Enabled AndAlso ComboLicenseMod.SelectedItem IsNot Nothing Then .Designer.SX1 = CStr(ComboLicenseMod.SelectedItem)
        End With
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Only DialogResult is set here; no option is written back.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
