' Brings the main form's menus, ribbon buttons, toggles and tool windows into line with the active
' document, the licensed edition and the product version. InitialiseMenuState first sets each
' leading item from its own Is...Enabled predicate and copies that result to dependent items. It
' then refines the state by the active document's type, the drill-through mode, the edition and
' the version. Order is significant because later blocks overwrite earlier assignments: the
' drill-through rule, the edition block, the results-table block and the version block each
' replace values set above them. Tool windows that are already shown are either refreshed through
' their menu handlers or hidden. Any exception stops the refresh at that point and is handed to
' Ostalo.E.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports GarroTix.CP3.Expressions
Imports Microsoft.ReportingServices.RdlExpressions.ExpressionHostObjectModel
Imports CPConstants = GarroTix.Connectors.MSOlap80.Constants
Imports AMO = Microsoft.AnalysisServices

Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common
Imports GarroTix.Common.Licensing
Imports GarroTix.WinForms
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.Protocol
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MeasureSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FunctionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Cube
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeSet
Imports GarroTix.Utility
Imports GarroTix.Forms.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Utility.Common
Imports GarroTix.CP3.Expressions.Tokens
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits MainFormBase
        Implements CPConstants.ILocalization, _
                   GarroTix.Orion.Applications.IApplication, _
                   GarroTix.Orion.Core.IParticle


#Region "Menu Initialisation"

        ''' <summary>
        ''' Recomputes the whole state from the current predicates on each call rather than
        ''' adjusting the previous state. The one exception is the culture, which is fixed on the
        ''' first call. Texts that get a suffix appended are first reset to their base strings, so
        ''' repeated calls give the same result.
        ''' </summary>
        Friend Sub InitialiseMenuState()
            ' These locals are assigned only in the two static-report branches, where they read
            ' the current zoom of the report's results table.
            Dim mydoc As FormQueryStaticReportSingleSource
            Dim current_zoom As Single
            Dim mydoc_multi As FormQueryStaticReportMultiSource
            Dim current_multizoom As Single
            Try


                ' The status bar value panel is cleared on every refresh.
                SBPanelValue.Text = ""

                ' The tooltip toggle mirrors the form's ShowToolTip setting.
                Me.MenuViewToolTips.Pressed = Me.ShowToolTip

                ' With no configuration object, save-on-exit defaults to pressed; otherwise it
                ' mirrors SaveWindowLayout.
                If Not Me.CPConfiguration Is Nothing Then
                    If Me.CPConfiguration.SaveWindowLayout Then
                        Me.MenuWindowsSaveOnExit.Pressed = True
                    Else
                        Me.MenuWindowsSaveOnExit.Pressed = False
                    End If
                Else
                    Me.MenuWindowsSaveOnExit.Pressed = True
                End If

                ' New connection and new dashboard start out enabled unconditionally. The edition
                ' block further down disables new connection again for the Reader and Designer
                ' editions.
                Me.MenuFileNewConnection.Enabled = True
                Me.MenuFileNewDashBoard.Enabled = True
                Me.MenuFileNewDesignerItem.Enabled = IsNewQueryDesignerEnabled()
                Me.MenuFileNewEditorItem.Enabled = IsNewQueryEditorEnabled()
                Me.MenuFileNewReportGroup.Enabled = IsReportGroupEnabled()
                ' The three start-page buttons share the report-group predicate, read back from
                ' the menu item instead of being evaluated three times.
                Me.ToolButtonStartPageSkins.Enabled = MenuFileNewReportGroup.Enabled
                Me.ToolButtonStartPageNodeSize.Enabled = MenuFileNewReportGroup.Enabled
                Me.ToolButtonStartPageOptions.Enabled = MenuFileNewReportGroup.Enabled
                ' Only while node size is available, the button matching DCStartPage's
                ' SuperNodeSize is pressed. A size outside the three cases leaves every pressed
                ' state as it was. This block only presses; it never releases the other two
                ' buttons itself.
                If ToolButtonStartPageNodeSize.Enabled = True Then
                    Select Case DCStartPage.MainPanel.SuperNodeSize
                        Case Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Large
                            ToolButtonStartPageNodeSizeLarge.Pressed = True
                        Case Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Medium
                            ToolButtonStartPageNodeSizeMedium.Pressed = True
                        Case Cydalio.SuperLibrary.Controls.DimensionTree.SuperTree.SuperNodeSizeEnum.Small
                            ToolButtonStartPageNodeSizeSmall.Pressed = True
                    End Select
                End If
                ' Open editor and open designer are enabled here, but the Reader and Designer
                ' edition block later turns them off.
                Me.MenuFileOpenEditor.Enabled = True
                Me.MenuFileOpenDesigner.Enabled = True
                ' Each file command takes its own predicate, so any combination of these items can
                ' be enabled.
                Me.MenuFileClose.Enabled = IsCloseEnabled()
                Me.MenuFileSave.Enabled = IsSavedEnabled()
                Me.MenuFileSaveAsStaticReport.Enabled = IsSaveAsStaticReportEnabled()
                Me.MenuFilePrint.Enabled = IsPrintEnabled()
                Me.MenuFilePrintDocument.Enabled = IsPrintDocumentEnabled()
                ' Print setup follows the print-preview predicate, and page setup has its own; all
                ' four print items feed the combined print button below.
                Me.MenuFilePrintSetup.Enabled = IsPrintPreviewEnabled()

                Me.MenuFilePageSetup.Enabled = IsPageSetupEnabled()

                Me.MenuFileExportToExcel.Enabled = IsExportToExcelEnabled()

                ' Export to report server and save as RDL share one predicate, and export to Excel
                ' and save as Excel share another, so each pair is always enabled together.
                Me.MenuFileExportToReportServer.Enabled = IsExporttoReportServerEnabled()

                Me.MenuFileSaveAsExcel.Enabled = IsExportToExcelEnabled()
                Me.MenuFileSaveAsRDL.Enabled = IsExporttoReportServerEnabled()
                Me.MenuFileSaveAsMDX.Enabled = IsSaveAsMDXEnabled()
                Me.MenuFileRun.Enabled = IsRunEnabled()

                ' Each edit command takes its own predicate, except delete and rename, which are
                ' always disabled by this method.
                Me.MenuEditUndo.Enabled = IsUndoEnabled()
                Me.MenuEditRedo.Enabled = IsRedoEnabled()
                Me.MenuEditCut.Enabled = IsCutEnabled()
                Me.MenuEditCopy.Enabled = IsCopyEnabled()
                Me.MenuEditPaste.Enabled = IsPasteEnabled()
                Me.MenuEditDelete.Enabled = False
                Me.MenuEditRefresh.Enabled = IsRefreshEnabled()
                ' Both refresh items evaluate the same predicate, so they always agree.
                Me.MenuEditRefresh1.Enabled = IsRefreshEnabled()
                Me.MenuEditFind.Enabled = IsFindEnabled()
                Me.RTBEditorEnableFolding.Enabled = IsEditorFoldingEnabled()
                Me.MenuEditReplace.Enabled = IsReplaceEnabled()
                Me.MenuEditRename.Enabled = False
                Me.MenuEditInEditor.Enabled = IsEditInEditorEnabled()
                ' Copying the grid to the clipboard depends on whether a table display is
                ' available, the same predicate that later drives the document generator items.
                Me.MenuEditCopyGridToClipboard.Enabled = IsTableDisplayEnabled()

                Me.MenuFileSend.Enabled = IsSendMailEnabled()

                ' These submenus and the move icons are rebuilt on every refresh, before the
                ' explorer and table items are set.
                PrepareFunctionMenus()
                PrepareOrganizeMembersMenus()

                SetMoveIcons()

                ' The project and workspace explorers are always available. The cube, function,
                ' member, measure and member property explorers each depend on their own
                ' predicate.
                Me.MenuViewProjectExplorer.Enabled = True
                Me.MenuViewWorkspaceExplorer.Enabled = True
                Me.MenuViewCubeExplorer.Enabled = IsCubeExplorerEnabled()

                Me.MenuViewFunctionExplorer.Enabled = IsFunctionDataExplorerEnabled()
                Me.MenuViewMemberArea.Enabled = IsMemberDataExplorerEnabled()
                Me.MenuViewMeasureArea.Enabled = IsMeasureDataExplorerEnabled()
                Me.MenuViewMemberPropertyArea.Enabled = IsMemberPropertyExplorerEnabled()

                ' The query command view controls both the menu item here and the query editor
                ' window handling further down.
                Me.MenuViewMdxCommandArea.Enabled = IsQueryCommandExplorerEnabled()
                Me.MenuViewTableSettings.Enabled = IsTableSettingsExplorerEnabled()
                ' Loading table settings is tied to the table settings view, so both are on or off
                ' together.
                Me.MenuLoadTableSettings.Enabled = Me.MenuViewTableSettings.Enabled

                Me.MenuTableDisplaySimple.Enabled = IsTableDisplayEnabled()
                ' Partial display copies simple display, while full display has a separate
                ' predicate.
                Me.MenuTableDisplayPartial.Enabled = Me.MenuTableDisplaySimple.Enabled
                Me.MenuTableDisplayFull.Enabled = IsTableFullDisplayEnabled()

                ' All twelve show-as items first copy the result computed for the Average item.
                Me.MenuTableResultsDisplayAverage.Enabled = IsTableShowAsEnabled()
                Me.MenuTableResultsDisplayDifference.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplayMaxMin.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplayPercentSeries.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplayPercentSet.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplayQueryResults.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplayRank.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplaySums.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplayDissapation.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplaySumsBoth.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplaySumsRight.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                Me.MenuTableResultsDisplaySumsBottom.Enabled = Me.MenuTableResultsDisplayAverage.Enabled
                ' In drill-through mode, the show-as items ignore IsTableShowAsEnabled and take a
                ' fixed pattern. Average, MaxMin, PercentSeries, QueryResults, Sums and SumsBottom
                ' are on; Difference, PercentSet, Rank, Dissapation, SumsBoth and SumsRight are
                ' off. The show-as tool button is set by the same drill-through rule twice more
                ' below.
                If IsDrillThrough() = True Then
                    MenuTableResultsDisplayAverage.Enabled = True
                    MenuTableResultsDisplayDifference.Enabled = False
                    Me.MenuTableResultsDisplayMaxMin.Enabled = True
                    Me.MenuTableResultsDisplayPercentSeries.Enabled = True
                    Me.MenuTableResultsDisplayPercentSet.Enabled = False
                    Me.MenuTableResultsDisplayQueryResults.Enabled = True
                    Me.MenuTableResultsDisplayRank.Enabled = False
                    Me.MenuTableResultsDisplaySums.Enabled = True
                    Me.MenuTableResultsDisplayDissapation.Enabled = False
                    Me.MenuTableResultsDisplaySumsBoth.Enabled = False
                    Me.MenuTableResultsDisplaySumsRight.Enabled = False
                    Me.MenuTableResultsDisplaySumsBottom.Enabled = True
                    Me.ToolButtonTableShowAs.Enabled = True
                End If

                ' Adding cube dimensions, analysis exceptions and filtering each depend on their
                ' own predicate.
                Me.MenuTableAddCubeDimensions.Enabled = IsTableAddCubeDimensionEnabled()
                Me.RBAnalysisExceptions.Enabled = IsTableExceptionEnabled()
                Me.MenuTableFilter.Enabled = IsTableFilterEnabled()

                ' Organize members and enumerate column follow the filter item, while enumerate
                ' row and enumerate both follow change-axes. The enumerate buttons keep the
                ' change-axes value copied here even if MenuTableChangeAxis is overwritten later
                ' by the results-table block.
                Me.MenuTableChangeAxis.Enabled = IsTableChangeAxesEnabled()
                Me.MenuTableSubtotals.Enabled = IsTableSubTotalsEnabled()
                Me.MenuTableOrganizeMembers.Enabled = Me.MenuTableFilter.Enabled
                Me.ToolButtonTableEnumerateColumn.Enabled = Me.MenuTableFilter.Enabled
                Me.ToolButtonTableEnumerateRow.Enabled = Me.MenuTableChangeAxis.Enabled
                Me.ToolButtonTableEnumerateBoth.Enabled = Me.MenuTableChangeAxis.Enabled

                ' The enumerate menu is enabled when at least one of the three enumerate buttons
                ' is; drill-through mode later forces it off.
                RMEnumerate.Enabled = IIf( _
                    Me.ToolButtonTableEnumerateColumn.Enabled = True OrElse _
                    Me.ToolButtonTableEnumerateRow.Enabled = True OrElse _
                    Me.ToolButtonTableEnumerateBoth.Enabled = True, _
                    True, False)
                ' ShowMe and HowMany start out following subtotals; when enabled, their submenus
                ' are built and then the item is re-checked. ShowMe stays enabled with one or more
                ' entries, but HowMany only with exactly one: two entries disable it, just as zero
                ' does.
                Me.MenuTableAnalysisShowMe.Enabled = Me.MenuTableSubtotals.Enabled
                Me.MenuTableAnalysisHowMany.Enabled = Me.MenuTableSubtotals.Enabled
                If Me.MenuTableAnalysisShowMe.Enabled = True Then
                    PrepareShowMeAnalysisMenus()
                    Me.MenuTableAnalysisShowMe.Enabled = (Me.MenuTableAnalysisShowMe.Items.Count > 0)
                End If
                If Me.MenuTableAnalysisHowMany.Enabled = True Then
                    PrepareHowManyAnalysisMenus()
                    Me.MenuTableAnalysisHowMany.Enabled = (Me.MenuTableAnalysisHowMany.Items.Count = 1)
                End If

                ' This predicate is called only for its effects; its return value is not used.
                IsTGSEnabled()

                'graphs 
                Me.MenuGraph2DDisplay.Enabled = IsGraph2DEnabled()
                ' The graph type buttons depend on whether a graph panel is present, while the 2D
                ' display item uses a separate predicate that also drives the ABC and Distribution
                ' analysis buttons.
                Me.ToolButtonGraphBar.Enabled = IsGraphPanelPresent()
                Me.ToolButtonGraphStackedBar.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.ToolButtonGraphPie.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.ToolButtonGraphLine.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.ToolButtonGraphArea.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.ToolButtonGraphOthers.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.RBAnalysisABC.Enabled = Me.MenuGraph2DDisplay.Enabled
                Me.RBAnalysisDistribution.Enabled = Me.MenuGraph2DDisplay.Enabled
                ' Range analysis follows the subtotals item.
                Me.RBAnalysisRange.Enabled = IIf(Me.MenuTableSubtotals.Enabled = True, True, False)

                ' The More menu is enabled when any of the four analysis buttons is, so it never
                ' offers an empty set of choices.
                Me.RMAnalysisMore.Enabled = If(Me.RBAnalysisExceptions.Enabled = True OrElse Me.RBAnalysisABC.Enabled = True OrElse Me.RBAnalysisDistribution.Enabled = True OrElse Me.RBAnalysisRange.Enabled = True, True, False)

                ' From here on, each graph option, the Pareto and standard deviation toggles and
                ' the graph copy item follow the bar button. In practice that means they follow
                ' whether a graph panel is present.
                Me.MenuGraph2DSettings.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DLoadSettings.Enabled = Me.MenuGraph2DSettings.Enabled
                Me.MenuGraph2DSelectedMeasure.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowGridLinesX.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowGridLinesY.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowLegends.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowOutline.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowPointLabels.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowStacked.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowInverted.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShow3D.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowAxisX.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowAxisY.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowAxisXReversed.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowAxisYReversed.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DShowDataValues.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.RibbonToggleButtonPareto.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.RibbonToggleButtonStDev.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DSettings1.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DReset.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DSchema.Enabled = Me.ToolButtonGraphBar.Enabled

                Me.MenuEditCopyGraphToClipboard.Enabled = Me.ToolButtonGraphBar.Enabled
                'Dashboard
                Me.MenuAddtoDocumentGenerator.Enabled = IsTableDisplayEnabled()
                ' The add-to-generator items for the table come from the table display predicate.
                ' The document and panel variants each have their own predicate.
                Me.MenuAddDocumenttoDocumentGenerator.Enabled = IsAddDocumentToDocumentGeneratorEnabled()
                Me.MenuAddPanelstoDocumentGenerator.Enabled = IsAddPanelstoDocumentGenerator()
                Me.MenuAddtoStaticReportGenerator.Enabled = Me.MenuAddtoDocumentGenerator.Enabled
                Me.MenuAddDocumenttoStaticReportGenerator.Enabled = IsAddDocumentToStaticGeneratorEnabled()
                Me.MenuAddPanelstoStaticReportGenerator.Enabled = IsAddPanelstoStaticGenerator()


                ' New document follows the add-to-document-generator item. Further down, the local
                ' cube buttons copy it and the two add-to-generator items copy it back, so all of
                ' them end equal.
                Me.MenuWindowsNewDocument.Enabled = Me.MenuAddtoDocumentGenerator.Enabled

                ' The group panel predicate gates all four dashboard layout items. Only when it is
                ' true are remove group and remove panel refined by their own properties;
                ' otherwise all four are off.
                Me.MenuWindowsAddGroup.Enabled = IsGroupPanelEnabled()

                Me.MenuWindowsAddPanel.Enabled = Me.MenuWindowsAddGroup.Enabled
                Me.MenuWindowsRemovePanel.Enabled = Me.MenuWindowsAddGroup.Enabled
                Me.MenuWindowsRemoveGroup.Enabled = Me.MenuWindowsAddGroup.Enabled
                If Me.MenuWindowsAddGroup.Enabled = True Then
                    Me.MenuWindowsRemoveGroup.Enabled = IsRemoveGroupEnabled
                    Me.MenuWindowsRemovePanel.Enabled = IsRemovePanelEnabled
                End If
                ' The docking mode items are always disabled by this method.
                Me.MenuWindowsDockable.Enabled = False
                Me.MenuWindowsHide.Enabled = False
                Me.MenuWindowsFloating.Enabled = False
                Me.MenuWindowsAutoHide.Enabled = False
                Me.MenuWindowsAutoHideAll.Enabled = False


                Me.MenuWindowsCloseAll.Enabled = IsCloseAllEnabled()
                'Table Displays
                If Me.MenuViewTableSettings.Enabled = True Then
                    ' If table settings are allowed and the window is shown, its handler is re-run
                    ' so the window reflects the new active document. If they are not allowed, a
                    ' shown window is hidden. A hidden or absent window is left alone in both
                    ' cases.
                    If Not Me.DCQuerySettingsTableExplorer Is Nothing AndAlso Not Me.DCQuerySettingsTableExplorer.IsHidden Then
                        OnMenuViewTableSettings(Nothing, EventArgs.Empty)
                    End If
                Else
                    If Not Me.DCQuerySettingsTableExplorer Is Nothing AndAlso Not Me.DCQuerySettingsTableExplorer.IsHidden Then
                        Me.DCQuerySettingsTableExplorer.IsHidden = True
                    End If
                End If
                'Graph Displays
                If Me.MenuGraph2DSettings.Enabled = True Then
                    ' The graph settings window gets the same refresh-or-hide treatment, keyed on
                    ' the graph settings item.
                    If Not Me.DCQuerySettingsGraph2DExplorer Is Nothing AndAlso Not Me.DCQuerySettingsGraph2DExplorer.IsHidden Then
                        OnMenuViewGraph2DSettings(Nothing, EventArgs.Empty)
                    End If
                Else
                    If Not Me.DCQuerySettingsGraph2DExplorer Is Nothing AndAlso Not Me.DCQuerySettingsGraph2DExplorer.IsHidden Then
                        Me.DCQuerySettingsGraph2DExplorer.IsHidden = True
                    End If
                End If
                'QueryEditor View 
                If Me.MenuViewMdxCommandArea.Enabled = True Then
                    ' The query editor window is handled only while it is shown and some document
                    ' is active. What happens next depends on the document's form type.
                    If Not Me.DCQueryEditorExplorer Is Nothing AndAlso Not Me.DCQueryEditorExplorer.IsHidden AndAlso Not Me.DockingManager.ActiveDocument Is Nothing Then
                        ' flag_design is always True, so each comparison below simply tests
                        ' whether the form's exact type matches; a subclass of these forms matches
                        ' none of the branches.
                        Dim flag_design As Boolean = True
                        If flag_design = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)) Then
                            ' For a designer document, the data source window is activated only
                            ' when its dock state is AutoHide, Dockable, Floating or Hide. A shown
                            ' data source window in any other state is not touched.
                            If Not Me.DCDesignerDataSource Is Nothing AndAlso Not Me.DCDesignerDataSource.IsHidden Then
                                Select Case Me.DCDesignerDataSource.DockState
                                    Case GarroTix.DockingManager.DockState.AutoHide, GarroTix.DockingManager.DockState.Dockable, GarroTix.DockingManager.DockState.Floating, GarroTix.DockingManager.DockState.Hide
                                        Me.DCDesignerDataSource.Activate()
                                End Select
                            End If
                        ElseIf flag_design = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)) Then
                            ' Dashboard and results documents re-run the command explorer handler
                            ' to refresh its contents.
                            OnMenuViewMdxCommandExplorer(Nothing, EventArgs.Empty)
                        ElseIf flag_design = (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)) Then
                            OnMenuViewMdxCommandExplorer(Nothing, EventArgs.Empty)
                        End If

                    End If
                Else
                    ' When the query command view is not allowed, a shown query editor window is
                    ' hidden.
                    If Not Me.DCQueryEditorExplorer Is Nothing AndAlso Not Me.DCQueryEditorExplorer.IsHidden Then
                        Me.DCQueryEditorExplorer.IsHidden = True
                    End If
                End If

                ' The table display button follows simple display. The show-as button then either
                ' follows it or, in drill-through mode, is forced on and the enumerate menu forced
                ' off.
                Me.ToolButtonTableDisplay.Enabled = Me.MenuTableDisplaySimple.Enabled
                If IsDrillThrough() = True Then
                    Me.ToolButtonTableShowAs.Enabled = True
                    RMEnumerate.Enabled = False
                Else
                    Me.ToolButtonTableShowAs.Enabled = Me.ToolButtonTableDisplay.Enabled
                End If

                ' Both local cube buttons follow the new document item, which was derived from the
                ' table display predicate.
                Me.ToolButtonCreateLocalCube.Enabled = Me.MenuWindowsNewDocument.Enabled
                Me.ToolButtonCreateLocalCube1.Enabled = Me.MenuWindowsNewDocument.Enabled
                Me.MenuAddtoDocumentGenerator.Enabled = Me.MenuWindowsNewDocument.Enabled
                Me.MenuAddtoStaticReportGenerator.Enabled = Me.MenuWindowsNewDocument.Enabled


                ' The combined print button is reset and then enabled if any of the four print
                ' items is. Select Case True takes the first true case, and every case sets the
                ' same value, so the result is their logical OR; with all four off, it stays off.
                Me.MenuFilePrintPrint.Enabled = False
                Select Case True
                    Case Me.MenuFilePrint.Enabled
                        Me.MenuFilePrintPrint.Enabled = True

                    Case Me.MenuFilePrintDocument.Enabled
                        Me.MenuFilePrintPrint.Enabled = True

                    Case Me.MenuFilePrintSetup.Enabled
                        Me.MenuFilePrintPrint.Enabled = True
                    Case Me.MenuFilePageSetup.Enabled
                        Me.MenuFilePrintPrint.Enabled = True
                End Select
                ' The dashboard change button is reset so that the Select Case below can only turn
                ' it on, making it the OR of the four dashboard layout items.
                Me.ToolButtonDashBoardChange.Enabled = False

                ' The Pareto and standard deviation toggles show the current graph state, while
                ' their enabled state was taken from the bar button above.
                Me.RibbonToggleButtonPareto.Pressed = IsGraphPareto()
                Me.RibbonToggleButtonStDev.Pressed = IsStDev()

                Select Case True
                    Case Me.MenuWindowsAddGroup.Enabled
                        Me.ToolButtonDashBoardChange.Enabled = True
                    Case Me.MenuWindowsAddPanel.Enabled
                        Me.ToolButtonDashBoardChange.Enabled = True
                    Case Me.MenuWindowsRemovePanel.Enabled
                        Me.ToolButtonDashBoardChange.Enabled = True
                    Case Me.MenuWindowsRemoveGroup.Enabled
                        Me.ToolButtonDashBoardChange.Enabled = True
                End Select

                ' Showing filters follows the filter menu item.
                Me.ToolButtonShowFilters.Enabled = Me.MenuTableFilter.Enabled
                'Comments
                Me.ToolButtonShowComments.Enabled = IsCommentsEnabled()
                Me.rbtComment.Enabled = Me.ToolButtonShowComments.Enabled

                ' Images are assigned only when the image list has been populated, so an empty
                ' list leaves the buttons' previous images in place.
                If Me.ImageList32.Images.Count > 0 Then
                    Me.ToolButtonCreateLocalCube.LargeImage = Me.ImageList32.Images.Item(73)
                    Me.ToolButtonCreateLocalCube1.LargeImage = Me.ImageList32.Images.Item(73)
                End If

                If Me.ImageList16.Images.Count > 0 Then
                    Me.ToolButtonCreateLocalCube.SmallImage = Me.ImageList16.Images(133)
                    Me.ToolButtonCreateLocalCube1.SmallImage = Me.ImageList16.Images(133)
                End If

                ' Only on the first call, while no culture has been chosen, does mvarCulture
                ' become the specific culture created from Languages.English, and the localization
                ' resources then use it. Later calls keep whatever culture is already set.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture(Languages.English)
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                End If

                If Me.ImageList16.Images.Count > 0 Then
                    ' The new document image and the text of the new document and local cube items
                    ' are reset to their defaults on every call. The type-specific block below
                    ' then relabels them for static reports and the report viewer.
                    Me.MenuWindowsNewDocument.SmallImage = Me.ImageList16.Images(133)
                End If

                Me.MenuWindowsNewDocument.Text = My.Resources.CubePlayerLocalization.Z00126_DESIGNER_NEWWINDOW_QUERY
                Me.ToolButtonCreateLocalCube.Text = My.Resources.CubePlayerLocalization.Z00126_DESIGNER_NEWWINDOW_QUERY
                Me.ToolButtonCreateLocalCube1.Text = My.Resources.CubePlayerLocalization.Z00126_DESIGNER_NEWWINDOW_QUERY
                If Me.ImageList16.Images.Count > 0 Then
                    Me.MenuAddtoDocumentGenerator.SmallImage = Me.ImageList16.Images(151)
                    Me.MenuAddtoStaticReportGenerator.SmallImage = Me.ImageList16.Images(152)
                End If
                ' Resetting these texts to the base strings before the type-specific block stops
                ' the appended active-panel suffix from accumulating. For example, two refreshes
                ' with a dashboard active still give one "(…)" suffix, not two.
                Me.MenuAddtoDocumentGenerator.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_TO_DOCUMENT_GENERATOR
                Me.MenuAddtoStaticReportGenerator.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_TO_STATIC_GENERATOR
                Me.MenuAddtoDocumentGenerator.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_TO_DOCUMENT_GENERATOR
                Me.MenuAddtoStaticReportGenerator.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_DOCUMENT_ADD_TO_STATIC_GENERATOR

                ' Font-size buttons default to off. They are turned on for static reports, and
                ' again when a results table with a query result is active.
                FontSize_Buttons_State(False)

                ' The branch is chosen by the full type name of the active document's form, and
                ' only when that form has a non-Nothing Tag. Without an active document or with a
                ' Tag of Nothing, the defaults set above stay in force.
                If Not Me.DockingManager.ActiveDocument Is Nothing AndAlso Not (Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing) Then
                    Dim placao As String
                    placao = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                    ' A single-source static report relabels new document as connect-to-cube, with
                    ' other images and a leading space on the button texts. It also turns off the
                    ' local cube, auto-play and dashboard buttons, enables font size and presses
                    ' the zoom button matching the report's current zoom.
                    If placao = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                        Me.MenuWindowsNewDocument.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        If Me.ImageList16.Images.Count > 0 Then
                            Me.MenuWindowsNewDocument.SmallImage = Me.ImageList16.Images(109)
                        End If
                        If Me.ImageList32.Images.Count > 0 Then
                            Me.ToolButtonCreateLocalCube.LargeImage = Me.ImageList32.Images.Item(10)
                            Me.ToolButtonCreateLocalCube1.LargeImage = Me.ImageList32.Images.Item(10)
                        End If
                        Me.ToolButtonCreateLocalCube.Text = " " & My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        Me.ToolButtonCreateLocalCube1.Text = " " & My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        LOCAL_CUBE_Set_Buttons_State(False)
                        AutoExecutionPlaye_Pause_Enabled(False)
                        DASHBOARD_Buttons_State(False)

                        FontSize_Buttons_State(True)
                        ' The zoom is read only if the cast document and its results table source
                        ' are both present; otherwise the zoom buttons keep their previous state.
                        mydoc = CType(Me.ActiveDocument, FormQueryStaticReportSingleSource)
                        If Not mydoc Is Nothing AndAlso Not mydoc.CubePlayerResultsTableSource Is Nothing Then
                            current_zoom = mydoc.CubePlayerResultsTableSource.ZoomActual
                            ' Exactly one of the three zoom buttons is pressed when ZoomActual
                            ' equals Zoom1, Zoom2 or Zoom3. The Single comparison is exact, so any
                            ' other value leaves all three unchanged.
                            If current_zoom = Zoom1 Then
                                Me.RBA.Pressed = True
                                Me.RBAA.Pressed = False
                                Me.RBAAA.Pressed = False
                            ElseIf current_zoom = Zoom2 Then
                                Me.RBA.Pressed = False
                                Me.RBAA.Pressed = True
                                Me.RBAAA.Pressed = False
                            ElseIf current_zoom = Zoom3 Then
                                Me.RBA.Pressed = False
                                Me.RBAA.Pressed = False
                                Me.RBAAA.Pressed = True
                            End If
                        End If

                    ElseIf placao = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then


                        ' A multi-source static report gets the same relabelling and zoom handling
                        ' as the single-source one. In addition, it uses different generator
                        ' images and appends the active-panel suffix to both add-to-generator
                        ' texts.
                        Me.MenuWindowsNewDocument.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        If Me.ImageList16.Images.Count > 0 Then
                            Me.MenuWindowsNewDocument.SmallImage = Me.ImageList16.Images(109)
                        End If
                        If Me.ImageList32.Images.Count > 0 Then
                            Me.ToolButtonCreateLocalCube.LargeImage = Me.ImageList32.Images.Item(10)
                            Me.ToolButtonCreateLocalCube1.LargeImage = Me.ImageList32.Images.Item(10)
                        End If
                        Me.ToolButtonCreateLocalCube.Text = " " & My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        Me.ToolButtonCreateLocalCube1.Text = " " & My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        If Me.ImageList16.Images.Count > 0 Then
                            Me.MenuAddtoDocumentGenerator.SmallImage = Me.ImageList16.Images(194)
                            Me.MenuAddtoStaticReportGenerator.SmallImage = Me.ImageList16.Images(195)
                        End If
                        Me.MenuAddtoDocumentGenerator.Text &= "(" & My.Resources.CubePlayerLocalization.Z00055_ACTIVE_PANEL & ")"
                        Me.MenuAddtoStaticReportGenerator.Text &= "(" & My.Resources.CubePlayerLocalization.Z00055_ACTIVE_PANEL & ")"
                        LOCAL_CUBE_Set_Buttons_State(False)
                        AutoExecutionPlaye_Pause_Enabled(False)
                        DASHBOARD_Buttons_State(False)

                        FontSize_Buttons_State(True)

                        mydoc_multi = CType(Me.ActiveDocument, FormQueryStaticReportMultiSource)
                        If Not mydoc_multi Is Nothing AndAlso Not mydoc_multi.CubePlayerResultsTableSource Is Nothing Then
                            current_multizoom = mydoc_multi.CubePlayerResultsTableSource.ZoomActual
                            If current_multizoom = Zoom1 Then
                                Me.RBA.Pressed = True
                                Me.RBAA.Pressed = False
                                Me.RBAAA.Pressed = False
                            ElseIf current_multizoom = Zoom2 Then
                                Me.RBA.Pressed = False
                                Me.RBAA.Pressed = True
                                Me.RBAAA.Pressed = False
                            ElseIf current_multizoom = Zoom3 Then
                                Me.RBA.Pressed = False
                                Me.RBAA.Pressed = False
                                Me.RBAAA.Pressed = True
                            End If
                        End If

                    ElseIf placao = "GarroTix.CubePlayer.Viewer.FormReportViewer" Then
                        ' The report viewer gets the connect-to-cube relabelling and turns off the
                        ' local cube, auto-play and dashboard buttons, but has no font-size or
                        ' zoom handling.
                        Me.MenuWindowsNewDocument.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        If Me.ImageList16.Images.Count > 0 Then
                            Me.MenuWindowsNewDocument.SmallImage = Me.ImageList16.Images(109)
                        End If
                        If Me.ImageList32.Images.Count > 0 Then
                            Me.ToolButtonCreateLocalCube.LargeImage = Me.ImageList32.Images.Item(10)
                            Me.ToolButtonCreateLocalCube1.LargeImage = Me.ImageList32.Images.Item(10)
                        End If
                        Me.ToolButtonCreateLocalCube.Text = " " & My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        Me.ToolButtonCreateLocalCube1.Text = " " & My.Resources.CubePlayerLocalization.MENU_TABLE_CONNECT_TO_CUBE
                        LOCAL_CUBE_Set_Buttons_State(False)
                        AutoExecutionPlaye_Pause_Enabled(False)
                        DASHBOARD_Buttons_State(False)
                    ElseIf placao = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                        ' A dashboard keeps the default new document labels, appends the
                        ' active-panel suffix to the generator items and is the only branch that
                        ' enables the dashboard buttons.
                        If Me.ImageList16.Images.Count > 0 Then
                            Me.MenuAddtoDocumentGenerator.SmallImage = Me.ImageList16.Images(194)
                            Me.MenuAddtoStaticReportGenerator.SmallImage = Me.ImageList16.Images(195)
                        End If
                        Dim panelText As String = "(" & My.Resources.CubePlayerLocalization.Z00055_ACTIVE_PANEL & ")"
                        Me.MenuAddtoDocumentGenerator.Text &= panelText
                        Me.MenuAddtoStaticReportGenerator.Text &= panelText

                        LOCAL_CUBE_Set_Buttons_State(False)
                        AutoExecutionPlaye_Pause_Enabled(False)
                        DASHBOARD_Buttons_State(True)
                    ElseIf placao = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                        ' A designer document is the only branch that enables local cube and
                        ' auto-play. Both cell-properties toggles mirror the designer's
                        ' IsUseCell_Properties flag.
                        LOCAL_CUBE_Set_Buttons_State(True)
                        AutoExecutionPlaye_Pause_Enabled(True)
                        If CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).IsUseCell_Properties = True Then
                            Me.RBCellProperties.Pressed = True
                            Me.rbtCELL_PROPERTIES.Pressed = True
                        Else
                            Me.RBCellProperties.Pressed = False
                            Me.rbtCELL_PROPERTIES.Pressed = False
                        End If
                        DASHBOARD_Buttons_State(False)
                    Else
                        ' Any other document type turns off the local cube, auto-play and
                        ' dashboard button groups.
                        LOCAL_CUBE_Set_Buttons_State(False)
                        AutoExecutionPlaye_Pause_Enabled(False)
                        DASHBOARD_Buttons_State(False)
                    End If
                End If

                ' Each generator tool button is reset and then enabled when any of its three
                ' add-to-generator items is, using the same first-true Select Case pattern as the
                ' print button.
                Me.ToolButtonDocumentGenerator.Enabled = False
                Me.ToolButtonStaticReportGenerator.Enabled = False
                Select Case True
                    Case Me.MenuAddtoDocumentGenerator.Enabled
                        Me.ToolButtonDocumentGenerator.Enabled = True
                    Case Me.MenuAddDocumenttoDocumentGenerator.Enabled
                        Me.ToolButtonDocumentGenerator.Enabled = True
                    Case Me.MenuAddPanelstoDocumentGenerator.Enabled
                        Me.ToolButtonDocumentGenerator.Enabled = True

                End Select
                Select Case True
                    Case Me.MenuAddtoStaticReportGenerator.Enabled
                        Me.ToolButtonStaticReportGenerator.Enabled = True

                    Case Me.MenuAddDocumenttoStaticReportGenerator.Enabled
                        Me.ToolButtonStaticReportGenerator.Enabled = True

                    Case Me.MenuAddPanelstoStaticReportGenerator.Enabled
                        Me.ToolButtonStaticReportGenerator.Enabled = True
                End Select

                ' A shown filter window is hidden when no table display is available, and
                ' otherwise refreshed through its handler. A hidden or absent filter window is not
                ' touched.
                If Not Me.DCFilterExplorer Is Nothing AndAlso Not Me.DCFilterExplorer.IsHidden Then
                    If IsTableDisplayEnabled() = False Then
                        Me.DCFilterExplorer.IsHidden = True
                    Else
                        Me.OnMenuShowFilters(Nothing, EventArgs.Empty)
                    End If
                End If

                ' Graph measures, table checked states and panel filter menus are refreshed after
                ' the enabled flags above have been settled.
                SetGraph2DMeasures()

                SetCheckedStateForTable()

                InitialisePanelFilterMenus()

                ' The 2D display toggle is pressed exactly when a graph panel is present.
                Me.MenuGraph2DDisplay.Pressed = IsGraphPanelPresent()

                ' This inner Try discards any failure while assigning the subtotal image, so that
                ' failure cannot abort the rest of the refresh. Both the large and small images
                ' come from the 32-pixel list.
                Try
                    If Me.ImageList32.Images.Count > 0 Then
                        Me.MenuTableResultsDisplayNormalSubTotal.LargeImage = Me.ImageList32.Images(47)
                        Me.MenuTableResultsDisplayNormalSubTotal.SmallImage = Me.ImageList32.Images(47)
                    End If
                Catch ex As Exception
                End Try


                ' The Reader and Designer editions turn off the new and open file commands after
                ' all earlier enabling, and Designer also turns off the local cube buttons. Other
                ' editions keep the values computed above.
                If MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Reader Then
                    Me.MenuFileNewConnection.Enabled = False
                    Me.MenuFileNewDesignerItem.Enabled = False
                    Me.MenuFileNewEditorItem.Enabled = False
                    Me.MenuFileOpenEditor.Enabled = False
                    Me.MenuFileOpenWorkspace.Enabled = False
                    Me.MenuFileOpenDesigner.Enabled = False
                    Me.MenuFileOpenEditor.Enabled = False
                ElseIf MainForm.ProductEdition = GarroTix.Common.Licensing.License.ProductLevelEnum.Designer Then
                    Me.MenuFileNewConnection.Enabled = False
                    Me.MenuFileNewDesignerItem.Enabled = False
                    Me.MenuFileNewEditorItem.Enabled = False
                    Me.MenuFileOpenEditor.Enabled = False
                    Me.MenuFileOpenWorkspace.Enabled = False
                    Me.MenuFileOpenDesigner.Enabled = False
                    Me.MenuFileOpenEditor.Enabled = False
                    LOCAL_CUBE_Set_Buttons_State(False)
                End If
                ' With an active results table, change-axes no longer follows its predicate:
                ' DrillMembers mode turns it off and any other mode turns it on.
                If Not Me.ActiveCubePlayerResultsTableSource Is Nothing Then
                    If CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerTableSource).ResultsMode = GridResultsModeEnum.DrillMembers Then
                        Me.MenuTableChangeAxis.Enabled = False
                    Else
                        Me.MenuTableChangeAxis.Enabled = True
                    End If
                    ' When the results table has a query result, font size is enabled and extended
                    ' table settings are enabled unless the selected cube's server type is
                    ' BI_Server. Without a query result, extended settings are enabled. Without a
                    ' results table, they are off and the local cube buttons are too.
                    If Not CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing Then
                        FontSize_Buttons_State(True)
                        If CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.SelectedCube.ServerType <> Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.BI_Server Then
                            Me.rbtTableSettingsExtended.Enabled = True
                        Else
                            Me.rbtTableSettingsExtended.Enabled = False
                        End If
                        ' The zoom buttons are pressed from the active results table using the
                        ' same exact Zoom1 to Zoom3 mapping as for static reports.
                        If CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerTableSource).ZoomActual = Zoom1 Then
                            Me.RBA.Pressed = True
                            Me.RBAA.Pressed = False
                            Me.RBAAA.Pressed = False
                        ElseIf CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerTableSource).ZoomActual = Zoom2 Then
                            Me.RBA.Pressed = False
                            Me.RBAA.Pressed = True
                            Me.RBAAA.Pressed = False
                        ElseIf CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerTableSource).ZoomActual = Zoom3 Then
                            Me.RBA.Pressed = False
                            Me.RBAA.Pressed = False
                            Me.RBAAA.Pressed = True
                        End If
                    Else
                        Me.rbtTableSettingsExtended.Enabled = True
                    End If

                Else
                    Me.rbtTableSettingsExtended.Enabled = False
                    LOCAL_CUBE_Set_Buttons_State(False)
                End If


                ' Normal subtotal display follows the subtotals item.
                Me.MenuTableResultsDisplayNormalSubTotal.Enabled = Me.MenuTableSubtotals.Enabled

                ' The edition settings and restrictions run after the per-document and
                ' edition-specific states are settled. The mini graph, version and drill-through
                ' adjustments below still come after them.
                SetMainFormEdition()
                SetMainFormEditionRestrictions()

                ' Mini graph menus are initialised for an active results table first. Otherwise
                ' they use the static variant for either static report type; for other documents
                ' they are not touched.
                If Not Me.ActiveCubePlayerResultsTableSource Is Nothing Then
                    Me.MiniGraph_InitializeMenu()
                ElseIf Me.ActiveDocumentType Is GetType(FormQueryStaticReportSingleSource) Then
                    Me.MiniGraph_InitializeMenu_Static()
                ElseIf Me.ActiveDocumentType Is GetType(FormQueryStaticReportMultiSource) Then
                    Me.MiniGraph_InitializeMenu_Static()

                End If

                ' For ProductVer "2.0", the measures tab is hidden (turning off the local cube
                ' buttons if it was visible), extended settings are disabled, and pair measures
                ' and trend are disabled. Other versions enable pair measures and trend and make
                ' extended settings follow RBA's enabled state, discarding the value computed
                ' above.
                If ProductVer = "2.0" Then
                    If RTMeasures.Visible = True Then
                        RTMeasures.Visible = False
                        LOCAL_CUBE_Set_Buttons_State(False)
                    End If
                    Me.rbtTableSettingsExtended.Enabled = False

                    Me.MenuGraph2DPairMeasures.Enabled = False
                    Me.MenuGraph2DTrend.Enabled = False
                Else
                    Me.MenuGraph2DPairMeasures.Enabled = True
                    Me.MenuGraph2DTrend.Enabled = True
                    Me.rbtTableSettingsExtended.Enabled = Me.RBA.Enabled
                    ' When hidden, the measures tab is shown only for a results table whose
                    ' display mode is not ModeLineOLAP. When already visible, it also stays
                    ' visible for either static report type. For example, a visible tab with a
                    ' single-source static report active stays visible, but a hidden one is not
                    ' shown for it.
                    If Not Me.RTMeasures.Visible Then
                        If Not (Me.ActiveCubePlayerResultsTableSource Is Nothing) AndAlso CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerBaseSource).DisplayMode <> DisplayModeEnum.ModeLineOLAP Then
                            Me.RTMeasures.Visible = True
                        Else
                            Me.RTMeasures.Visible = False
                        End If
                    Else
                        If Not (Me.ActiveCubePlayerResultsTableSource Is Nothing) AndAlso CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerBaseSource).DisplayMode <> DisplayModeEnum.ModeLineOLAP Then
                            If Not Me.RTMeasures.Visible Then
                                Me.RTMeasures.Visible = True
                            Else
                                Me.RTMeasures.Visible = True
                            End If
                        Else
                            If Me.ActiveDocumentType Is GetType(FormQueryStaticReportSingleSource) Then
                                If Not Me.RTMeasures.Visible Then
                                    Me.RTMeasures.Visible = True
                                Else
                                    Me.RTMeasures.Visible = True
                                End If
                            ElseIf Me.ActiveDocumentType Is GetType(FormQueryStaticReportMultiSource) Then
                                If Not Me.RTMeasures.Visible Then
                                    Me.RTMeasures.Visible = True
                                Else
                                    Me.RTMeasures.Visible = True
                                End If
                            Else
                                Me.RTMeasures.Visible = False
                            End If
                        End If
                    End If
                    ' A results table in DrillMembers mode always hides the measures tab, whatever
                    ' the checks above decided.
                    If Not Me.ActiveCubePlayerResultsTableSource Is Nothing Then
                        If CType(Me.ActiveCubePlayerResultsTableSource, CubePlayerTableSource).ResultsMode = GridResultsModeEnum.DrillMembers Then
                            Me.RTMeasures.Visible = False
                        End If
                    End If

                End If
                ' When the ribbon is minimized, no tab is left selected.
                If Me.CPRibbon.Minimized = True Then
                    Me.CPRibbon.SelectedTab = Nothing
                End If
                ' This final drill-through rule has the last word on the show-as button and the
                ' enumerate menu, and in drill-through mode it also disables extended table
                ' settings.
                If IsDrillThrough() = True Then
                    Me.ToolButtonTableShowAs.Enabled = True
                    RMEnumerate.Enabled = False
                    Me.rbtTableSettingsExtended.Enabled = False

                Else
                    Me.ToolButtonTableShowAs.Enabled = Me.ToolButtonTableDisplay.Enabled
                End If

                ' The Windows submenu is always hidden and disabled.
                Me.MenuWindowsWindows.Enabled = False
                Me.MenuWindowsWindows.Visible = False

                ' These assignments replace the values set in the version block, so the final
                ' state of pair measures and trend depends only on the graph bar button.
                Me.MenuGraph2DPairMeasures.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.MenuGraph2DTrend.Enabled = Me.ToolButtonGraphBar.Enabled
                Me.rbtComment1.Enabled = Me.rbtComment.Enabled

                ' TypeOf matches the designer form and any subclass, and gives False when no
                ' document is active. Unlike the exact type checks above, this check therefore
                ' also covers subclasses.
                Dim flag_design2 As Boolean = TypeOf Me.DockingManager.ActiveDocument Is FormQueryDesignerSource

                ' The three cube view items are shown only while a designer document is active.
                Me.MenuTGSSelectedCubeView.Visible = flag_design2
                Me.MenuTGSManageCubeViews.Visible = flag_design2
                Me.MenuTGSUseDimensionMeasureCompatibility.Visible = flag_design2

            Catch ex As Exception

                ' A failure anywhere above leaves the items already updated in their new state and
                ' the rest unchanged.
                Ostalo.E(ex)
            End Try

        End Sub

#End Region


    End Class

End Namespace
