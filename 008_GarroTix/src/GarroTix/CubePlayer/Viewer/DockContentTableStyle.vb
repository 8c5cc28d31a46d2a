' Hosts the table style settings control in a docking pane and answers its requests to import,
' save, load or set a grid style as default. InitialiseControlState sets up the embedded control
' once, taking icon lists from the main form, and then passes it the grid style on every call. The
' PropertyChanged handler works through the main form's solution client and dialogs. It hands the
' chosen style back to the control through the ByRef data argument and leaves that argument
' untouched when the user cancels or no style is available.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentTableStyle
    ''' <summary>
    ''' Set to True in the constructor and cleared after the first InitialiseControlState, so the
    ''' one-time control setup runs once per instance.
    ''' </summary>
    Private mvarFirstPass1 As Boolean
    Private mvarFirstPass2 As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mvarFirstPass1 = True
        mvarFirstPass2 = True
    End Sub

    Public Sub InitialiseControlState(ByRef gridStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle)
        Try
            ' The flag is cleared even when QuerySettingsTable is Nothing, so the setup is not
            ' retried on a later call.
            If mvarFirstPass1 Then
                If (Not QuerySettingsTable Is Nothing) Then
                QuerySettingsTable.InitialiseControls()
                QuerySettingsTable.ImageList16 = FormMain.MainForm.ImageList16
                QuerySettingsTable.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                QuerySettingsTable.SetButtonIcons()
                End If
                mvarFirstPass1 = False
            End If

            ' This line and the next run on every call, unlike the block above, and always after
            ' the one-time setup.
            Me.Controls.Add(QuerySettingsTable) ' prevents resize error at runtime
            QuerySettingsTable.InitialiseControlState(gridStyle)
        Catch ex As Exception
            GarroTix.Utility.Ostalo.E(ex)
        End Try
    End Sub


    ' property change delegate
    Protected Overridable Sub OnQuerySettingsTablePropertyChanged(ByVal MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableProperty, ByVal MyProperty As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextTableProperty.PropertyEnum, ByRef MyData As Object) Handles QuerySettingsTable.PropertyChanged
        ' Each case writes MyData only on success. When a case exits early, the raiser sees the
        ' value it passed in.
        Select Case MyProperty
            Case QueryContextTableProperty.PropertyEnum.ImportLocal
                Dim lQTS As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = FormMain.MainForm.ImportLocalTableStyle()
                MyData = lQTS

            Case QueryContextTableProperty.PropertyEnum.ImportMaster

                ' For the Portal edition, a restriction message is shown instead of running a
                ' master import, and MyData is left as passed in.
                If FormMain.MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Portal Then
                    FormMain.MainForm.EditionRestrictionMessasge("Import")
                Else

                    Dim lQTS As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = FormMain.MainForm.ImportMasterTableStyle()
                    MyData = lQTS

                End If

            Case QueryContextTableProperty.PropertyEnum.DefaultStyle
                If (FormMain.MainForm.SolutionClient Is Nothing) Then Exit Sub
                If (FormMain.MainForm.SolutionClient.TableStyles.Count() < 1) Then Exit Sub

                ' The style at index 0 is returned. For example, with three styles registered, the
                ' first one is used no matter which style is currently applied.
                MyData = FormMain.MainForm.SolutionClient.TableStyles(0)
                MessageBox.Show("Current style is set as default", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Case QueryContextTableProperty.PropertyEnum.SaveStyle
                Dim sAlias As String = ""
                Dim bOverWrite As Boolean = False
                Dim bOk As Boolean = False
                Dim savedStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = Nothing
                Dim dcm As DialogCreateTableStyle = New DialogCreateTableStyle()
                dcm.ShowDialog((Me))
                If dcm.DialogOk Then
                    sAlias = dcm.ItemName
                    bOverWrite = dcm.AllowOverwrite
                    bOk = True
                End If
                ' The dialog's results are copied into locals before the dialog is detached and
                ' disposed, because the save checks below run after it is gone.
                Me.RemoveOwnedForm(dcm)
                dcm.Dispose()
                dcm = Nothing

                If sAlias = "" Then Exit Sub
                If Not bOk Then Exit Sub

                If (FormMain.MainForm.SolutionClient Is Nothing) Then Exit Sub
                ' With overwrite chosen, the alias is used to look up an existing style; otherwise
                ' a new style is registered under that alias. If either call returns Nothing, the
                ' case ends without changing MyData.
                If bOverWrite Then
                    savedStyle = FormMain.MainForm.SolutionClient.TableStyles(sAlias)
                Else
                    savedStyle = FormMain.MainForm.SolutionClient.RegisterTableStyle(sAlias)
                End If

                If savedStyle Is Nothing Then Exit Sub

                MyData = savedStyle

            Case QueryContextTableProperty.PropertyEnum.LoadStyle
                Dim lQTS As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting = Nothing
                Dim fs As DialogLoadTableStyle = New DialogLoadTableStyle()
                fs.InitialiseControlState()
                fs.ShowDialog((Me))
                If fs.DialogOk Then
                    lQTS = fs.TableStyle
                End If
                Me.RemoveOwnedForm(fs)
                fs.Dispose()
                fs = Nothing
                ' A cancelled load dialog leaves lQTS as Nothing, so MyData keeps its incoming
                ' value.
                If lQTS Is Nothing Then Exit Sub

                MyData = lQTS
        End Select
    End Sub

End Class
End Namespace
