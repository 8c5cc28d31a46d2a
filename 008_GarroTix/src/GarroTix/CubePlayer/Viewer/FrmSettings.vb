' Offers every specific culture, sorted by display name, as the locale of the interop server
' client and writes the choice back to that client on OK. Combo items and locale strings are added
' in the same order, so one selected index picks both.
Namespace GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' Sets the locale identifier (LCID) sent with every connection to the OLAP servers. The first
''' entry, "(default)", clears the setting, so the culture of the program is used.
''' </summary>
Public Class FrmSettings
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

    Private ReadOnly ComboLocale As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    ''' <summary>
    ''' Holds the LCID text of each combo entry at the same index. Index 0 holds the empty string of
    ''' the default entry.
    ''' </summary>
    Private ReadOnly mvarLocales As New List(Of String)

    Public Sub New()
        MyBase.New()
        Me.Text = "Locale identifier"
        GarroTix.CubePlayer.Viewer.AddField(GarroTix.CubePlayer.Viewer.CreateFieldTable(Me), "Locale:", ComboLocale)
        ComboLocale.Items.Add("(default)")
        mvarLocales.Add("")
        Dim cultures As New List(Of Globalization.CultureInfo)(Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.SpecificCultures))
        cultures.Sort(Function(a, b) String.Compare(a.DisplayName, b.DisplayName, StringComparison.CurrentCulture))
        For Each culture As Globalization.CultureInfo In cultures
            ComboLocale.Items.Add(culture.DisplayName & " (" & culture.LCID & ")")
            mvarLocales.Add(culture.LCID.ToString)
        Next
        Dim client As Client = GarroTix.CubePlayer.Viewer.FormMain.MainForm.SolutionClient.InteropAdomdServerClient
        ' A configured locale missing from the list gives IndexOf -1, which Math.Max turns into 0,
        ' so the dialog then shows (default).
        ComboLocale.SelectedIndex = If(client.HasConfiguredLocale, System.Math.Max(0, mvarLocales.IndexOf(client.LocaleIdentifier)), 0)
        ButtonOk.Enabled = True
    End Sub

    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        ' With (default) selected, the empty string at index 0 is written.
        GarroTix.CubePlayer.Viewer.FormMain.MainForm.SolutionClient.InteropAdomdServerClient.LocaleIdentifier = mvarLocales(ComboLocale.SelectedIndex)
        mvarDialogOk = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class

End Namespace
