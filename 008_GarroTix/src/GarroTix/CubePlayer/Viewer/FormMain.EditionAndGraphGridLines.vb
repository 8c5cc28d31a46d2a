' Applies license-edition rules to the main form and toggles chart options on the active docked
' document. The edition methods read MainForm.ProductEdition. One stores it as a short text code
' in PEdition, and the other enables or disables menu items and ribbon buttons for the PE, SE and
' DE editions. The three toggle handlers share one pattern: they return at once when no document
' is active or its form has no Tag, call SetGraph2DSettings(False), pick the graph source by the
' exact full type name of the form, invert one Boolean when a measure is selected, and call
' SetGraph2DSettings(True). A separate settings handler forwards to OnMenuViewGraph2DSettings.
Imports GarroTix.Common.Licensing

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

    ''' <summary>
    ''' Maps the license edition to a short code in PEdition. Only the seven listed values are
    ''' matched, so any other edition leaves PEdition holding whatever it already had.
    ''' </summary>
    Private Sub SetMainFormEdition()
        ' Each comparison reads the same property, so the chain stops at the first equal value and
        ' at most one assignment runs.
        If MainForm.ProductEdition = License.ProductLevelEnum.EE Then
            Me.PEdition = "EE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.PE Then
            Me.PEdition = "PE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.SE Then
            Me.PEdition = "SE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.HE Then
            Me.PEdition = "HE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.DE Then
            Me.PEdition = "DE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.SubScriptE Then
            Me.PEdition = "SubScriptE"
        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.TE Then
            Me.PEdition = "TE"
        End If
    End Sub
    ''' <summary>
    ''' Enables or disables commands by edition. Only the PE, SE and DE branches exist, so for any
    ''' other edition no control is touched. The method only writes Enabled on the controls each
    ''' branch names. A control disabled by one call stays disabled under a later call for another
    ''' edition unless that branch sets it True, so the result depends on the controls' state before
    ''' the call.
    ''' </summary>
    Public Sub SetMainFormEditionRestrictions()

        ' PE blocks creating and opening connection, designer, editor and workspace items, but
        ' leaves the extended table settings button on.
        If MainForm.ProductEdition = License.ProductLevelEnum.PE Then
            Me.MenuFileNewConnection.Enabled = False
            Me.MenuFileNewDesignerItem.Enabled = False
            Me.MenuFileNewEditorItem.Enabled = False
            Me.MenuFileOpenEditor.Enabled = False
            Me.MenuFileOpenWorkspace.Enabled = False
            Me.MenuFileOpenDesigner.Enabled = False
            Me.MenuFileOpenEditor.Enabled = False

            ' RTEdit is disabled in each of the three branches of this method.
            Me.RTEdit.Enabled = False
            ' Set True here, whereas the SE and DE branches set it False.
            Me.rbtTableSettingsExtended.Enabled = True

            ' RBCLCube is turned off in PE and SE, while the DE branch leaves it as it is.
            Me.RBCLCube.Enabled = False

        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.SE Then
            ' SE repeats every PE restriction except that rbtTableSettingsExtended ends up False.
            ' It also adds the table, save, import, export, analysis and view restrictions below.
            Me.MenuFileNewConnection.Enabled = False
            Me.MenuFileNewDesignerItem.Enabled = False
            Me.MenuFileNewEditorItem.Enabled = False
            Me.MenuFileOpenEditor.Enabled = False
            Me.MenuFileOpenWorkspace.Enabled = False
            Me.MenuFileOpenDesigner.Enabled = False
            Me.MenuFileOpenEditor.Enabled = False

            ' For SE, table editing commands and saving as RDL or MDX are turned off along with
            ' RTEdit.
            Me.RTEdit.Enabled = False
            Me.MenuTableAddCubeDimensions.Enabled = False
            Me.MenuTableOrganizeMembers.Enabled = False
            Me.MenuFileSaveAsRDL.Enabled = False
            Me.MenuFileSaveAsMDX.Enabled = False

            ' SE also loses new ABC analysis, the designer and ABC imports, export to the report
            ' server and editing in the editor.
            Me.MenuFileNewABCAnalysis.Enabled = False
            Me.MenuFileImportDesignerLocal.Enabled = False
            Me.MenuFileImportDesignerMaster.Enabled = False
            Me.MenuFileImportABCLocal.Enabled = False
            Me.MenuFileImportABCMaster.Enabled = False
            Me.MenuFileExportToReportServer.Enabled = False
            Me.MenuEditInEditor.Enabled = False
            Me.MenuAnalysisABC.Enabled = False

            ' The ribbon buttons for distribution, range and ABC analysis, enumeration and SE
            ' functions are disabled to match the menus.
            Me.RBAnalysisDistribution.Enabled = False
            Me.RBAnalysisRange.Enabled = False
            Me.RBAnalysisABC.Enabled = False
            Me.RBTableEnumerate.Enabled = False
            Me.RBTableSeFunctions.Enabled = False

            ' Unlike PE and DE, SE also turns off the measure, member, cube and function panes
            ' under the View menu.
            Me.MenuViewMeasureArea.Enabled = False
            Me.MenuViewMemberArea.Enabled = False
            Me.MenuViewCubeExplorer.Enabled = False
            Me.MenuViewFunctionExplorer.Enabled = False
            Me.rbtTableSettingsExtended.Enabled = False

            Me.RBCLCube.Enabled = False

        ElseIf MainForm.ProductEdition = License.ProductLevelEnum.DE Then
            ' DE explicitly turns on new connection, new designer item and open designer, so these
            ' three are enabled after this branch even if an earlier call disabled them.
            Me.MenuFileNewConnection.Enabled = True
            Me.MenuFileNewDesignerItem.Enabled = True
            ' MenuFileNewReportGroup and the two Add Document items are set only in this branch,
            ' and PE and SE leave them in their current state.
            Me.MenuFileNewReportGroup.Enabled = False
            Me.MenuFileNewEditorItem.Enabled = False
            Me.MenuFileOpenEditor.Enabled = False
            Me.MenuFileOpenWorkspace.Enabled = False
            Me.MenuFileOpenDesigner.Enabled = True
            Me.MenuFileOpenEditor.Enabled = False

            ' From here on, DE disables the same commands as SE, but it leaves the View pane items
            ' and RBCLCube untouched.
            Me.RTEdit.Enabled = False
            Me.MenuTableAddCubeDimensions.Enabled = False
            Me.MenuTableOrganizeMembers.Enabled = False
            Me.MenuFileSaveAsRDL.Enabled = False
            Me.MenuFileSaveAsMDX.Enabled = False

            Me.MenuFileNewABCAnalysis.Enabled = False
            Me.MenuFileImportDesignerLocal.Enabled = False
            Me.MenuFileImportDesignerMaster.Enabled = False
            Me.MenuFileImportABCLocal.Enabled = False
            Me.MenuFileImportABCMaster.Enabled = False
            Me.MenuFileExportToReportServer.Enabled = False
            Me.MenuEditInEditor.Enabled = False
            Me.MenuAnalysisABC.Enabled = False
            ' These two document generator commands are restricted only for DE.
            Me.MenuAddDocumenttoDocumentGenerator.Enabled = False
            Me.MenuAddDocumenttoStaticReportGenerator.Enabled = False

            Me.RBAnalysisDistribution.Enabled = False
            Me.RBAnalysisRange.Enabled = False
            Me.RBAnalysisABC.Enabled = False
            Me.RBTableEnumerate.Enabled = False
            Me.RBTableSeFunctions.Enabled = False

            ' As in SE, the extended table settings button is disabled.
            Me.rbtTableSettingsExtended.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Reuses the View menu's 2D graph settings handler with the same sender and arguments.
    ''' </summary>
    Private Sub OnMenuGraph2DSettings1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DSettings1.Click
        OnMenuViewGraph2DSettings(sender, e)
        ' Clears Pressed on this button after the settings handler returns, so the button does not
        ' stay shown as pressed after the click.
        Me.MenuGraph2DSettings1.Pressed = False
    End Sub
    ''' <summary>
    ''' Flips the X-axis grid line flag on the graph of the active document. For example, if
    ''' GridLinesAxisX reads True it is written back as False, and a second click restores True.
    ''' </summary>
    Private Sub OnMenuGraph2DShowGridLinesX(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DShowGridLinesX.Click
        ' Holds the value read before the write, so the new value is the inverse of the current
        ' one rather than a fixed state.
        Dim GridLinesAxisX As Boolean

        ' With no active document the method returns before SetGraph2DSettings is reached, so
        ' neither the False call nor the True call happens.
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub

        ' A form without a Tag is skipped in the same way, before any call to SetGraph2DSettings.
        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

        ' The False call comes before the flag changes and the True call after it. Both run
        ' whenever the two guards pass, even when no Case matches or no measure is selected.
        SetGraph2DSettings(False)

        ' Dispatch uses the exact full type name of the docked form, so a form of any other type,
        ' including a subclass of one of these five, matches no Case and the flag is unchanged.
        ' Each Case casts ActiveDocument itself to the matched form type, which requires the
        ' active document to be that same form object; otherwise CType throws
        ' InvalidCastException.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                ' If the graph source is missing or no measure is selected, the toggle is skipped,
                ' so the flag only changes while a measure is chosen on the graph.
                If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        ' The read and the write go through the same cast chain, so both act on
                        ' the one graph source of the active document.
                        GridLinesAxisX = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisX
                        CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisX = Not GridLinesAxisX

                    End If
                End If
            ' The designer form follows the dashboard pattern with the same graph source type.
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisX = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisX
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisX = Not GridLinesAxisX

                    End If
                End If
            ' The results form also exposes a CubePlayerGraph2DSource and is handled identically.
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisX = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisX
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisX = Not GridLinesAxisX

                    End If
                End If
            ' The two static report forms expose their graph as
            ' CubePlayerStaticReportGraph2DSource rather than CubePlayerGraph2DSource, so these
            ' Cases cast to that type. The checks and the inversion are otherwise the same as
            ' above.
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisX = CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisX
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisX = Not GridLinesAxisX

                    End If
                End If
            ' The multi-source static report form uses the same static report graph type as the
            ' single-source one.
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisX = CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisX
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisX = Not GridLinesAxisX

                    End If
                End If
        End Select

        ' This call is reached on every path past the two guards, matching the False call above.
        SetGraph2DSettings(True)

    End Sub
    ''' <summary>
    ''' Follows the same steps as the X-axis handler, applied to GridLinesAxisY. It returns early
    ''' when there is no document or no Tag, calls SetGraph2DSettings(False), inverts the flag per
    ''' form type when a measure is selected, then calls SetGraph2DSettings(True).
    ''' </summary>
    Private Sub OnMenuGraph2DShowGridLinesY(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DShowGridLinesY.Click
        Dim GridLinesAxisY As Boolean

        ' Returning here skips both SetGraph2DSettings calls, as in the X-axis handler.
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub

        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

        SetGraph2DSettings(False)

        ' Only the five listed form type names are handled, and a match changes only the Y flag,
        ' leaving GridLinesAxisX as it was.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisY = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisY
                        CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisY = Not GridLinesAxisY

                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisY = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisY
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisY = Not GridLinesAxisY

                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisY = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisY
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).GridLinesAxisY = Not GridLinesAxisY

                    End If
                End If
            ' The static report forms again cast to CubePlayerStaticReportGraph2DSource.
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisY = CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisY
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisY = Not GridLinesAxisY

                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).SelectedMeasure Is Nothing Then

                        GridLinesAxisY = CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisY
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).GridLinesAxisY = Not GridLinesAxisY

                    End If
                End If
        End Select

        ' This call runs whether or not a Case matched.
        SetGraph2DSettings(True)
    End Sub
    ''' <summary>
    ''' Toggles ShowLegend with the same guards, bracketing calls and per-type dispatch as the grid
    ''' line handlers. For example, a hidden legend (False) becomes shown (True) on the first click
    ''' and hidden again on the next.
    ''' </summary>
    Private Sub OnMenuGraph2DShowLegends(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DShowLegends.Click
        Dim ShowLegend As Boolean

        ' No active document or no Tag means neither bracketing call is made.
        If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub

        If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

        SetGraph2DSettings(False)
        ' As in the axis handlers, a form type not listed here leaves ShowLegend unchanged but
        ' still gets both SetGraph2DSettings calls.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        ShowLegend = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowLegend
                        CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowLegend = Not ShowLegend

                    End If
                End If
            ' The designer and results forms share the CubePlayerGraph2DSource cast used for the
            ' dashboard.
            Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        ShowLegend = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowLegend
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowLegend = Not ShowLegend

                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).SelectedMeasure Is Nothing Then

                        ShowLegend = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowLegend
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource).ShowLegend = Not ShowLegend

                    End If
                End If
            ' The static report forms cast to CubePlayerStaticReportGraph2DSource, whose
            ' ShowLegend is inverted in the same way.
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).SelectedMeasure Is Nothing Then

                        ShowLegend = CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).ShowLegend
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).ShowLegend = Not ShowLegend

                    End If
                End If
            Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource) Is Nothing Then
                    If Not CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).SelectedMeasure Is Nothing Then

                        ShowLegend = CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).ShowLegend
                        CType(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource).ShowLegend = Not ShowLegend

                    End If
                End If
        End Select

        ' Closes the bracket opened by the False call before the dispatch.
        SetGraph2DSettings(True)
    End Sub

End Class
End Namespace
