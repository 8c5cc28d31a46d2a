' Handles the menu actions that change the zoom of the active docked document's table, apply or
' load table styles, show the table settings panel, and load saved 2D graph settings. Each handler
' first requires an active document whose form has a non-Nothing Tag, then switches on the form's
' full type name. Dashboard, designer and results forms hand their results table or graph source
' to shared code after the Select. The two static report forms take a static report source, pass
' it to a helper, and exit early. The zoom handlers move ZoomActual into ZoomPrevious before
' writing the new zoom, then restyle the table.
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.Utility
Imports GarroTix.Utility.Documents
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.ControlBase.PictureEx
Imports GarroTix.Forms.MSOlap80.InteropAdomd.QueryDashboardSource
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Design
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.DockingManager
Imports CubesPlayerControls = GarroTix.Controls.MSOlap80.InteropAdomd


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase
    Implements ILocalization
    Implements IApplication
    Implements IParticle


#Region "code to zoom in"

    ''' <summary>
    ''' Zoom value that OnMenuZoom2 writes into ZoomActual on the active table or static report
    ''' source.
    ''' </summary>
    Private Zoom2 As Single
    ''' <summary>
    ''' Zoom value that OnMenuZoom3 writes into ZoomActual, in the same way Zoom2 is used.
    ''' </summary>
    Private Zoom3 As Single

#Region "Method OnMenuZoom2"
    ''' <summary>
    ''' Applies Zoom2 to the active document's table and restyles it. For example, if ZoomActual is
    ''' 1.0 and Zoom2 is 1.5, the call ends with ZoomPrevious = 1.0 and ZoomActual = 1.5. Static
    ''' report forms are restyled by LoadTableSettingsForStaticReport_A. The other three form kinds
    ''' are restyled by SetTableStyle_A at the end of the method.
    ''' </summary>
    Private Sub OnMenuZoom2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBAA.Click
        ' Both guards run before any cast. Without an active document, or with a Tag of Nothing on
        ' its form, the click does nothing, and the button states are left as they were.
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        ' The other two zoom buttons are cleared before the lookup. This means they are released
        ' even when no table is found later and the method exits.
        RBAAA.Pressed = False
        RBA.Pressed = False

        Dim _MyQueryTableSource As CubePlayerResultsTableSource = Nothing
        ' The match is on the exact type name string. A form whose type is derived from one of
        ' these classes matches no Case, leaves _MyQueryTableSource as Nothing, and exits below.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            ' These three form kinds only capture their CubePlayerResultsTableSource here. The
            ' zoom itself is applied after End Select.
            Case GetType(FormQueryDashboardSource).FullName
                If Not ((CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryDesignerSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryResultsSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource
                End If

            ' Static report forms expose a CubePlayerStaticReportTableSource through the same
            ' property name. The zoom is applied in this branch, so the results-table code after
            ' the Select must not run.
            Case GetType(FormQueryStaticReportSingleSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
                End If

                If Not _MyQueryTableSource_A Is Nothing Then
                    _MyQueryTableSource_A.ZoomPrevious = _MyQueryTableSource_A.ZoomActual
                    _MyQueryTableSource_A.ZoomActual = Zoom2
                End If

                ' Called even when the source is Nothing, because that helper returns at once in
                ' that case.
                Call LoadTableSettingsForStaticReport_A(_MyQueryTableSource_A)
                ' Leaving here skips the SetTableStyle_A(Nothing, True) path, which belongs to
                ' results tables only.
                Exit Sub

            Case GetType(FormQueryStaticReportMultiSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
                End If

                If Not _MyQueryTableSource_A Is Nothing Then
                    _MyQueryTableSource_A.ZoomPrevious = _MyQueryTableSource_A.ZoomActual
                    _MyQueryTableSource_A.ZoomActual = Zoom2
                End If

                Call LoadTableSettingsForStaticReport_A(_MyQueryTableSource_A)
                Exit Sub
        End Select

        ' Also reached when the type name matched no Case, or when a matched form had no table
        ' source.
        If _MyQueryTableSource Is Nothing Then
            Exit Sub
        End If

        ' The order matters. ZoomPrevious must copy the old value before ZoomActual is
        ' overwritten, otherwise both would hold the new zoom.
        _MyQueryTableSource.ZoomPrevious = _MyQueryTableSource.ZoomActual
        _MyQueryTableSource.ZoomActual = Zoom2


        ' The wait cursor spans the restyle. Results tables are restyled with True as the second
        ' argument, while static reports get False in LoadTableSettingsForStaticReport_A.
        Me.Cursor = Cursors.WaitCursor
        _MyQueryTableSource.SetTableStyle_A(Nothing, True)
        Me.Cursor = Cursors.Default

    End Sub
#End Region


#Region "Method OnMenuZoom3"
    ''' <summary>
    ''' Mirror of OnMenuZoom2 that applies Zoom3 instead of Zoom2 and clears RBAA and RBA.
    ''' </summary>
    Private Sub OnMenuZoom3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBAAA.Click
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        Dim _MyQueryTableSource As CubePlayerResultsTableSource = Nothing
        ' Keeps RBAA, RBAAA and RBA exclusive, as in OnMenuZoom2.
        RBAA.Pressed = False
        RBA.Pressed = False

        ' Same exact-name dispatch as in OnMenuZoom2, so derived form types also fall through to
        ' the Nothing check.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            Case GetType(FormQueryDashboardSource).FullName
                If Not ((CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryDesignerSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryResultsSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource
                End If

            ' As in OnMenuZoom2, the static report branches apply the zoom and exit, so the code
            ' after End Select serves only the three results form kinds.
            Case GetType(FormQueryStaticReportSingleSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
                End If

                If Not _MyQueryTableSource_A Is Nothing Then
                    _MyQueryTableSource_A.ZoomPrevious = _MyQueryTableSource_A.ZoomActual
                    ' For example, with ZoomActual at 1.5 and Zoom3 at 2.0, the source ends with
                    ' ZoomPrevious = 1.5 and ZoomActual = 2.0.
                    _MyQueryTableSource_A.ZoomActual = Zoom3
                End If

                Call LoadTableSettingsForStaticReport_A(_MyQueryTableSource_A)
                Exit Sub

            Case GetType(FormQueryStaticReportMultiSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
                End If

                If Not _MyQueryTableSource_A Is Nothing Then
                    _MyQueryTableSource_A.ZoomPrevious = _MyQueryTableSource_A.ZoomActual
                    _MyQueryTableSource_A.ZoomActual = Zoom3
                End If

                Call LoadTableSettingsForStaticReport_A(_MyQueryTableSource_A)
                Exit Sub
        End Select

        ' Nothing here means either an unmatched form type or a matched form with no results
        ' table.
        If _MyQueryTableSource Is Nothing Then
            Exit Sub
        End If

        ' ZoomPrevious has to take the old value before the write to ZoomActual, for the same
        ' reason as in OnMenuZoom2.
        _MyQueryTableSource.ZoomPrevious = _MyQueryTableSource.ZoomActual
        _MyQueryTableSource.ZoomActual = Zoom3

        ' Same restyle call and cursor handling as OnMenuZoom2, with the True argument used for
        ' results tables.
        Me.Cursor = Cursors.WaitCursor
        _MyQueryTableSource.SetTableStyle_A(Nothing, True)
        Me.Cursor = Cursors.Default

    End Sub
#End Region


    ''' <summary>
    ''' Public and without a Handles clause, so it runs only when invoked directly. For the three
    ''' results form kinds it re-applies the table's extended properties with no dialog. For static
    ''' report forms it opens the load-table-style dialog through LoadTableSettingsForStaticReport.
    ''' </summary>
    Public Sub OnMenuLoadTableSettings_External(ByVal style As QueryTableSetting, ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        Dim _MyQueryTableSource As CubePlayerResultsTableSource = Nothing
        ' Same exact-type-name dispatch as the zoom handlers, including the fall-through to the
        ' Nothing check below.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            Case GetType(FormQueryDashboardSource).FullName
                If Not ((CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryDesignerSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryResultsSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryStaticReportSingleSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing

                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
                End If

                ' Only static report forms get the dialog. The helper returns at once if the form
                ' exposed no source.
                Call LoadTableSettingsForStaticReport(_MyQueryTableSource_A)
                Exit Sub

            Case GetType(FormQueryStaticReportMultiSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing

                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
                End If

                Call LoadTableSettingsForStaticReport(_MyQueryTableSource_A)
                Exit Sub
        End Select

        If _MyQueryTableSource Is Nothing Then
            Exit Sub
        End If

        ' Results tables re-apply their extended properties in place. No dialog is shown and no
        ' style is chosen on this path.
        _MyQueryTableSource.SetTableExtendedTableProperties_Apply_On_CPTS()
    End Sub
    ''' <summary>
    ''' Shows DialogLoadTableStyle modally and applies the chosen style to the static report table.
    ''' The parameter is ByRef but never reassigned, so the caller's variable keeps its reference.
    ''' Any exception inside the Try is caught and the method just ends.
    ''' </summary>
    Private Sub LoadTableSettingsForStaticReport(ByRef MyQueryTableSource As CubePlayerStaticReportTableSource)
        If MyQueryTableSource Is Nothing Then
            Exit Sub
        End If

        Try

            Dim _tableSty_A As QueryTableSetting = Nothing
            Dim dialog As DialogLoadTableStyle = New DialogLoadTableStyle
            dialog.InitialiseControlState()

            ' ShowDialog blocks until the dialog closes, so DialogOk and TableStyle are final when
            ' they are read next.
            dialog.ShowDialog(Me)
            If dialog.DialogOk = True Then
                _tableSty_A = dialog.TableStyle
            End If
            ' TableStyle is read before the dialog is removed and disposed. The dialog is released
            ' whether the user confirmed or cancelled.
            Me.RemoveOwnedForm(dialog)
            dialog.Dispose()
            dialog = Nothing

            ' A cancelled dialog, or a confirmed one with no style, leaves the table unchanged.
            If _tableSty_A Is Nothing Then
                Exit Sub
            End If

            MyQueryTableSource.SetTableStyle(_tableSty_A)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Restyles a static report table without any dialog, after a zoom handler has set ZoomActual.
    ''' It passes False where results tables get True. A Nothing source is ignored, and an exception
    ''' during the restyle is caught, so the zoom click ends without a message.
    ''' </summary>
    Private Sub LoadTableSettingsForStaticReport_A(ByRef MyQueryTableSource As CubePlayerStaticReportTableSource)
        If MyQueryTableSource Is Nothing Then
            Exit Sub
        End If

        Try

            MyQueryTableSource.SetTableStyle_A(Nothing, False)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the DCQuerySettingsTableExplorer panel and loads it with the active document's table
    ''' source. A static report source or a results table source is passed to
    ''' InitialiseControlState, depending on the form type.
    ''' </summary>
    Private Sub OnMenuViewTableSettings(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewTableSettings.Click
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        Dim _MyQueryTableSource As CubePlayerResultsTableSource = Nothing
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            Case GetType(FormQueryDashboardSource).FullName
                If Not ((CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryDesignerSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryResultsSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsTableSource
                End If

            Case GetType(FormQueryStaticReportSingleSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsTableSource
                End If

                ' For static reports the panel steps sit inside a Try, so a failure during
                ' initialisation is caught here and the handler simply exits.
                Try
                    If _MyQueryTableSource_A Is Nothing Then
                        Exit Sub
                    End If

                    ' If the panel field is Nothing, nothing is shown or initialised.
                    If Not DCQuerySettingsTableExplorer Is Nothing Then
                        If DCQuerySettingsTableExplorer.IsHidden = True Then
                            DCQuerySettingsTableExplorer.IsHidden = False
                        End If
                        ' Show is called only for a real click. A call with sender Nothing unhides
                        ' and re-initialises the panel without calling Show.
                        If Not sender Is Nothing Then
                            DCQuerySettingsTableExplorer.Show()
                        End If
                        ' Runs whether or not Show was called, so the panel always reflects the
                        ' current static report table.
                        DCQuerySettingsTableExplorer.InitialiseControlState(_MyQueryTableSource_A)
                    End If

                Catch ex As Exception

                End Try


                Exit Sub

            Case GetType(FormQueryStaticReportMultiSource).FullName
                Dim _MyQueryTableSource_A As CubePlayerStaticReportTableSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource Is Nothing) Then
                    _MyQueryTableSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsTableSource
                End If

                Try
                    If _MyQueryTableSource_A Is Nothing Then
                        Exit Sub
                    End If

                    If Not DCQuerySettingsTableExplorer Is Nothing Then
                        If DCQuerySettingsTableExplorer.IsHidden = True Then
                            DCQuerySettingsTableExplorer.IsHidden = False
                        End If
                        If Not sender Is Nothing Then
                            DCQuerySettingsTableExplorer.Show()
                        End If
                        DCQuerySettingsTableExplorer.InitialiseControlState(_MyQueryTableSource_A)
                    End If

                Catch ex As Exception

                End Try

                Exit Sub
        End Select

        ' Also reached by unmatched form types, which leaves the panel untouched.
        If _MyQueryTableSource Is Nothing Then
            Exit Sub
        End If


        ' Same unhide, optional Show, and initialise order as the static report branches. Here it
        ' has no Try, so an exception raised while initialising the panel reaches the caller.
        If Not DCQuerySettingsTableExplorer Is Nothing Then
            If DCQuerySettingsTableExplorer.IsHidden = True Then
                DCQuerySettingsTableExplorer.IsHidden = False
            End If
            If Not sender Is Nothing Then
                DCQuerySettingsTableExplorer.Show()
            End If
            DCQuerySettingsTableExplorer.InitialiseControlState(_MyQueryTableSource)
        End If
    End Sub

#End Region

#Region "Menu Graph 2D --> Load settings"
    ''' <summary>
    ''' Loads a saved 2D graph setting through DialogLoadGraph2DSetting. It copies the chosen
    ''' setting's inner XML into the active graph source's existing CPGraph2DSetting, then runs both
    ''' graph reset calls. Static report forms are handed to LoadGraphSettingsForStaticReport
    ''' instead.
    ''' </summary>
    Private Sub OnMenuGraph2DLoadSettings(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuGraph2DLoadSettings.Click
        If Me.DockingManager.ActiveDocument Is Nothing Then
            Exit Sub
        ElseIf Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
            Exit Sub
        End If

        Dim _MyQueryGraph2DSource As CubePlayerResultsGraph2DSource = Nothing
        ' Same exact-type-name dispatch as the table handlers, but it reads each form's
        ' CubePlayerResultsGraph2DSource.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            Case GetType(FormQueryDashboardSource).FullName
                If Not ((CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource)).CubePlayerResultsGraph2DSource Is Nothing) Then
                    _MyQueryGraph2DSource = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource
                End If

            Case GetType(FormQueryDesignerSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                    _MyQueryGraph2DSource = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource
                End If

            Case GetType(FormQueryResultsSource).FullName
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                    _MyQueryGraph2DSource = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource
                End If

            Case GetType(FormQueryStaticReportSingleSource).FullName
                Dim _MyQueryGraph2DSource_A As CubePlayerStaticReportGraph2DSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                    _MyQueryGraph2DSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource
                End If

                ' The helper returns at once when the static report form exposed no graph source.
                Call LoadGraphSettingsForStaticReport(_MyQueryGraph2DSource_A)
                Exit Sub

            Case GetType(FormQueryStaticReportMultiSource).FullName
                Dim _MyQueryGraph2DSource_A As CubePlayerStaticReportGraph2DSource = Nothing
                If Not (CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing) Then
                    _MyQueryGraph2DSource_A = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource
                End If

                Call LoadGraphSettingsForStaticReport(_MyQueryGraph2DSource_A)
                Exit Sub
        End Select

        If _MyQueryGraph2DSource Is Nothing Then
            Exit Sub
        End If

        Try

            ' The loaded setting is never assigned to the source. Only its XML is copied into the
            ' existing object, so without an existing CPGraph2DSetting there is nothing to receive
            ' it.
            If _MyQueryGraph2DSource.CPGraph2DSetting Is Nothing Then
                Exit Sub
            End If


            Dim _settings As CPGraph2DSetting = Nothing
            Dim _dialogLoadGraph2DSetting As DialogLoadGraph2DSetting = New DialogLoadGraph2DSetting
            Dim _innerXML As String
            _dialogLoadGraph2DSetting.InitialiseControlState()
            ' Control, minimise and maximise boxes are enabled only on this path. The static
            ' report helper leaves the dialog's own defaults.
            _dialogLoadGraph2DSetting.ControlBox = True
            _dialogLoadGraph2DSetting.MinimizeBox = True
            _dialogLoadGraph2DSetting.MaximizeBox = True
            _dialogLoadGraph2DSetting.ShowDialog(Me)
            If _dialogLoadGraph2DSetting.DialogOk = True Then
                _settings = _dialogLoadGraph2DSetting.CPGraph2DSetting
            End If
            ' CPGraph2DSetting is read before the dialog is released. The dialog is removed and
            ' disposed whether the user confirmed or cancelled.
            Me.RemoveOwnedForm(_dialogLoadGraph2DSetting)
            _dialogLoadGraph2DSetting.Dispose()
            _dialogLoadGraph2DSetting = Nothing

            If _settings Is Nothing Then
                Exit Sub
            End If

            ' An empty XML string means the chosen setting has nothing to copy, so the current
            ' graph setting stays as it was.
            _innerXML = ""
            _innerXML = _settings.GetInnerXML
            If _innerXML = "" Then
                Exit Sub
            End If

            ' The existing setting object is updated rather than replaced. Anything already
            ' holding a reference to this CPGraph2DSetting sees the loaded values.
            _MyQueryGraph2DSource.CPGraph2DSetting.SetnnerXML(_innerXML)
            ' Both resets run only after the XML has been replaced, so they work from the loaded
            ' setting. They are passed sender Nothing and an empty EventArgs.
            MainForm.OnMenuGraph2DReset(Nothing, System.EventArgs.Empty)
            Call OnMenuGraph2DReset(Nothing, System.EventArgs.Empty)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Static report counterpart of the graph branch in OnMenuGraph2DLoadSettings, with the same
    ''' steps and guards. It does not change the dialog's control boxes. The parameter is ByRef but
    ''' never reassigned, and any exception inside the Try is caught.
    ''' </summary>
    Private Sub LoadGraphSettingsForStaticReport(ByRef MyQueryGraph2DSource As CubePlayerStaticReportGraph2DSource)
        If MyQueryGraph2DSource Is Nothing Then
            Exit Sub
        End If

        Try
            ' Needed for the same reason as in OnMenuGraph2DLoadSettings: the XML is copied into
            ' this object, so it must already exist.
            If MyQueryGraph2DSource.CPGraph2DSetting Is Nothing Then
                Exit Sub
            End If


            Dim _settings As CPGraph2DSetting = Nothing
            Dim _dialogLoadGraph2DSetting As DialogLoadGraph2DSetting = New DialogLoadGraph2DSetting
            Dim _innerXML As String
            _dialogLoadGraph2DSetting.InitialiseControlState()
            _dialogLoadGraph2DSetting.ShowDialog(Me)
            If _dialogLoadGraph2DSetting.DialogOk = True Then
                _settings = _dialogLoadGraph2DSetting.CPGraph2DSetting
            End If
            ' The dialog is released only after its CPGraph2DSetting has been read.
            Me.RemoveOwnedForm(_dialogLoadGraph2DSetting)
            _dialogLoadGraph2DSetting.Dispose()
            _dialogLoadGraph2DSetting = Nothing

            If _settings Is Nothing Then
                Exit Sub
            End If

            _innerXML = ""
            _innerXML = _settings.GetInnerXML
            ' An empty XML string leaves the static report graph unchanged and skips both resets.
            If _innerXML = "" Then
                Exit Sub
            End If

            ' The static report graph source's existing setting takes the loaded XML in place. The
            ' two resets that follow then act on the updated values.
            MyQueryGraph2DSource.CPGraph2DSetting.SetnnerXML(_innerXML)
            MainForm.OnMenuGraph2DReset(Nothing, System.EventArgs.Empty)
            Call OnMenuGraph2DReset(Nothing, System.EventArgs.Empty)

        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
End Namespace
