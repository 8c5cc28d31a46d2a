' Handles the ribbon commands that switch the active document's results table between sums at the
' bottom and sums on both sides, and rebuilds the Measures ribbon tab with one group per measure
' of the current result. Each entry point finds the active docked document, compares the full type
' name of its form against a fixed set of query form types, and casts to the matching form to
' reach its results table. ActiveCubePlayerResultsTableSource resolves that table for dashboard,
' designer and results forms, and hides the table's info panel as a side effect whenever a result
' exists. MiniGraph_InitializeMenu tears down every measure group except the first, detaching its
' event handlers, and then creates new groups from the measures of the query result. Static report
' documents use a separate rebuild path that reads QueryStaticResult instead of QueryTableResult
' and restores the ribbon tab that was selected before.
#Region " Imports "

Imports System.IO.Ports

Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1Ribbon
Imports GarroTix.CommandInfo
Imports GarroTix.Common.Forms
Imports GarroTix.Infrastructure.Orion
Imports GarroTix.Connectors.MSOlap80.Common
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Configuration
Imports GarroTix.Events.Infrastructure.Orion.Orks
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParameter
Imports GarroTix.Connectors.MSOlap80.Common.Constants
Imports GarroTix.Forms.MSOlap80.Constants
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.Common.Database
Imports GarroTix.DockingManager
Imports GarroTix.Reporting.Services.FormatExcel
Imports GarroTix.Reporting.Services
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Interop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner.Objects
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.FunctionSource
Imports GarroTix.MiniGraph
Imports System.Security.Cryptography
Imports GarroTix.Interop.Repository
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QuerySolution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParser
Imports GarroTix.Editor.MSOlap80.AdomdControlBase
Imports GarroTix.ABCAnalysis
Imports System.Runtime.InteropServices
Imports GarroTix.Common.Tooltips

#End Region ' Imports

Namespace GarroTix.CubePlayer.Viewer



    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
        Implements GarroTix.Orion.Applications.IApplication
        Implements GarroTix.Orion.Core.IParticle

#Region " Super-Context "

#End Region

#Region " Sub-Contexts "

#End Region

#Region " Docking "

#End Region ' Docking


#Region " Ribbon "

#End Region ' Ribbon

#Region "Tables Results "

#Region "Menu"

        ''' <summary>
        ''' Switches the active document's table to show sums at the bottom. It returns without
        ''' doing anything when there is no active document or its form has no Tag. Reading
        ''' ActiveCubePlayerResultsTableSource first resets that table's grid, and also hides its
        ''' info panel if it has a result. Dispatch is by the form's full type name, so a document
        ''' type not listed here is ignored.
        ''' </summary>
        Private Sub OnMenuTableResultsDisplaySumsBottom(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplaySumsBottom.Click
            If (Me.DockingManager.ActiveDocument Is Nothing) Then Return

            If (Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing) Then
                Return
            End If


            If Not (Me.ActiveCubePlayerResultsTableSource Is Nothing) Then
                Me.ActiveCubePlayerResultsTableSource.ResetGrid()
            End If


            ' The name comes from DockHandler.Form but each cast below is applied to
            ' ActiveDocument, so a match only works when ActiveDocument is itself of the named
            ' type; otherwise CType throws InvalidCastException.
            Dim DocumentTypeName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDashboardSource).OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDesignerSource).OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryResultsSource).OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryStaticReportSingleSource).OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
                ' The sums switch has already been applied at this point, so any exception from
                ' rebuilding the measure groups is swallowed and does not reach the click event.
                Try
                    Me.InitializeMiniGraphMenu()
                Catch ex As Exception

                End Try

            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryStaticReportMultiSource).OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
                Try
                    Me.InitializeMiniGraphMenu()
                Catch ex As Exception

                End Try
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDrillThrough).OnTableShowAsSumsBottom(Nothing, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>
        ''' Same flow as OnMenuTableResultsDisplaySumsBottom, but it calls OnTableShowAsSumsBoth.
        ''' Its type list covers dashboard, designer, results and the two static report forms.
        ''' </summary>
        Private Sub OnMenuTableResultsDisplaySumsBoth(ByVal sender As Object, ByVal e As EventArgs) Handles MenuTableResultsDisplaySumsBoth.Click
            If (Me.DockingManager.ActiveDocument Is Nothing) Then Return

            If (Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing) Then
                Return
            End If


            If Not (Me.ActiveCubePlayerResultsTableSource Is Nothing) Then
                Me.ActiveCubePlayerResultsTableSource.ResetGrid()
            End If


            Dim DocumentTypeName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

            If (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDashboardSource).OnTableShowAsSumsBoth(Nothing, EventArgs.Empty)
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDesignerSource).OnTableShowAsSumsBoth(Nothing, EventArgs.Empty)
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryResultsSource).OnTableShowAsSumsBoth(Nothing, EventArgs.Empty)
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryStaticReportSingleSource).OnTableShowAsSumsBoth(Nothing, EventArgs.Empty)
                ' A failure while rebuilding the menu is ignored, so the table keeps its new sums
                ' layout.
                Try
                    Me.InitializeMiniGraphMenu()
                Catch ex As Exception

                End Try
            ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource") Then
                CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryStaticReportMultiSource).OnTableShowAsSumsBoth(Nothing, EventArgs.Empty)
                Try
                    Me.InitializeMiniGraphMenu()
                Catch ex As Exception

                End Try
            End If
        End Sub

#End Region


#Region " Properties "

        ''' <summary>
        ''' Returns the results table of the active document for dashboard, designer and results
        ''' forms, and Nothing for every other form type or when no document or Tag is present. A
        ''' dashboard reaches its table through CPInternalPanel, which can be Nothing. Reading this
        ''' property is not free of side effects: when a result exists the info panel is hidden, so
        ''' every caller, including the sums handlers and the menu rebuild, triggers that.
        ''' </summary>
        Public ReadOnly Property ActiveCubePlayerResultsTableSource() As CubePlayerResultsTableSource
            Get
                If (Me.DockingManager.ActiveDocument Is Nothing) Then Return Nothing

                If (Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing) Then
                    Return Nothing
                End If

                ' Stays Nothing for static report and drill-through forms, which makes
                ' MiniGraph_InitializeMenu hide the tab and stop there for those types.
                Dim CubePlayerResultsTableSource As CubePlayerResultsTableSource = Nothing


                Dim DocumentTypeName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                If (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource") Then
                    If Not (CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDashboardSource).CPInternalPanel Is Nothing) Then
                        CubePlayerResultsTableSource = CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDashboardSource).CPInternalPanel.CubePlayerResultsTableSource
                    End If
                ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource") Then
                    CubePlayerResultsTableSource = CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource
                ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource") Then
                    CubePlayerResultsTableSource = CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource
                End If

                ' OrElse short-circuits, so QueryTableResult is read only when the table exists;
                ' the panel is hidden only when both are non-null.
                If Not (CubePlayerResultsTableSource Is Nothing OrElse CubePlayerResultsTableSource.QueryTableResult Is Nothing) Then
                    ' there is a result so let's hide the InfoPanel.
                    CubePlayerResultsTableSource.InfoPanel_Hide()
                End If

                Return CubePlayerResultsTableSource
            End Get
        End Property

#End Region ' Properties


#Region " MiniGraph "

        '''<summary>
        '''The MiniGraphEngine of the active document's results table.
        '''</summary>
        Public ReadOnly Property ActiveMiniGraph() As GarroTix.MiniGraph.MiniGraphEngine
            Get
                ' Resolves the MiniGraph of the active results table in the same way as
                ' ActiveCubePlayerResultsTableSource, but without its info panel side effect. The
                ' table is cast to CubePlayerTableSource to reach MiniGraph.
                Dim MiniGraphEngine As GarroTix.MiniGraph.MiniGraphEngine = Nothing

                If (Me.DockingManager.ActiveDocument Is Nothing) Then Return Nothing

                If (Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing) Then
                    Return Nothing
                End If

                Dim DocumentTypeName As String = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName

                If (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource") Then
                    ' For a dashboard both CPInternalPanel and its table are checked before the
                    ' cast, so a dashboard without a panel yields Nothing rather than an
                    ' exception.
                    If Not (CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDashboardSource).CPInternalPanel Is Nothing OrElse CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDashboardSource).CPInternalPanel.CubePlayerResultsTableSource Is Nothing) Then
                        MiniGraphEngine = CType(CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDashboardSource).CPInternalPanel.CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MiniGraph
                    End If
                ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource") Then
                    MiniGraphEngine = CType(CType(CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, CubePlayerResultsTableSource), Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MiniGraph
                ElseIf (DocumentTypeName = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource") Then
                    MiniGraphEngine = CType(CType(Me.DockingManager.ActiveDocument, CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource, Controls.MSOlap80.InteropAdomd.CubePlayerTableSource).MiniGraph
                End If

                Return MiniGraphEngine
            End Get
        End Property


        ''' <summary>
        ''' Public entry point used by the sums handlers. It only forwards to
        ''' MiniGraph_InitializeMenu.
        ''' </summary>
        Public Sub InitializeMiniGraphMenu()
            MiniGraph_InitializeMenu()
        End Sub

        ''' <summary>
        ''' Rebuilds the Measures tab (RTMeasures) for the active document. Static reports branch
        ''' off at once. Otherwise visibility is set from the display mode, old measure groups are
        ''' removed, and one group per measure is created if a query result exists.
        ''' </summary>
        Public Sub MiniGraph_InitializeMenu()


            ' Static report forms are not resolved by ActiveCubePlayerResultsTableSource and keep
            ' their data in QueryStaticResult, so they need their own rebuild path.
            If (Me.IsItStatic() = True) Then
                MiniGraph_InitializeMenu_Static()
                Return
            End If


            Dim tableSource As CubePlayerResultsTableSource = Me.ActiveCubePlayerResultsTableSource
            Dim groupMeasures As RibbonTab = Me.RTMeasures


            If (tableSource Is Nothing) Then
                groupMeasures.Visible = False
            Else
                ' The tab is shown only in DisplayMeasures or DisplayMeasuresMembers mode. Or
                ' evaluates both comparisons, which is harmless here because both only read
                ' DisplayMode.
                If (tableSource.DisplayMode = DisplayModeEnum.DisplayMeasures Or tableSource.DisplayMode = DisplayModeEnum.DisplayMeasuresMembers) Then
                    groupMeasures.Visible = True
                Else
                    groupMeasures.Visible = False
                End If
            End If


            ' Remove the Ribbon Items
            For i As Integer = groupMeasures.Groups.Count - 1 To 1 Step -1
                ' The loop runs backward from the last group down to index 1, so group 0 is never
                ' removed and each removal leaves the indexes not yet visited unchanged. With 4
                ' groups it visits 3, 2, 1 and keeps group 0.
                Dim groupItem As RibbonGroup = groupMeasures.Groups(i)
                If (groupItem.Items.Count > 0) Then
                    For Each item As RibbonItem In groupItem.Items
                        ' Galleries are matched by their exact runtime type name. The group's Tag
                        ' tells which handler was attached: with no Tag it is the style gallery
                        ' handler, otherwise the gallery index handler. Removing a delegate that
                        ' was never attached does nothing.
                        If (item.GetType.Name = "RibbonGallery") Then
                            Dim Gallery As RibbonGallery = CType(item, C1.Win.C1Ribbon.RibbonGallery)
                            If Not (Gallery Is Nothing) Then
                                If (groupItem.Tag Is Nothing) Then
                                    RemoveHandler Gallery.SelectedIndexChanged, AddressOf MiniGraph_MenuGaleryStyleIndexChanged
                                Else
                                    RemoveHandler Gallery.SelectedIndexChanged, AddressOf MiniGraph_MenuGaleryIndexChanged
                                End If
                            End If
                        ElseIf (TypeOf item Is RibbonToggleButton) Then
                            Dim button As RibbonToggleButton = CType(item, C1.Win.C1Ribbon.RibbonToggleButton)
                            RemoveHandler button.PressedChanged, AddressOf MiniGraph_PressedChanged
                        ElseIf (TypeOf item Is RibbonButton) Then
                            Dim button As RibbonButton = CType(item, C1.Win.C1Ribbon.RibbonButton)
                            RemoveHandler button.Click, AddressOf MiniGraph_ButtonClick
                        End If
                    Next
                End If
                ' The group is disposed only after its handlers are detached, so a disposed item
                ' no longer calls back into this form.
                groupMeasures.Groups.Remove(groupItem)
                groupItem.Dispose()
                groupItem = Nothing
            Next


            ' Clearing runs before these checks, so with no table or no result the tab is left
            ' with only its first group.
            If (tableSource Is Nothing) Then Return
            If (tableSource.QueryTableResult Is Nothing) Then Return


            Dim measures_activeResult As Dictionary(Of String, String)
            Dim measures_queryResult As QueryContext.QueryMeasures
            Dim applyMeasuresMembers As Boolean = True
            If (applyMeasuresMembers) Then
                ' Each pair is keyed by the measure's unique name. Its value is passed as the
                ' first argument to MiniGraph_CreateMenuGroup, and the key also looks up the
                ' matching QueryMeasure.
                measures_activeResult = tableSource.GetMeasures()
                measures_queryResult = CType(tableSource.QueryTableResult, QueryContext.QueryResult).QueryMeasures
                For Each measurePair As KeyValuePair(Of String, String) In measures_activeResult
                    Me.MiniGraph_CreateMenuGroup(measurePair.Value, measurePair.Key)
                    ' The QueryMeasure indexed by the key (uniquename of the measure) 
                    Dim currentMeasure As QueryContext.QueryMeasure = measures_queryResult(measurePair.Key)
                    ' The group for this key has just been created, and its state is then set from
                    ' the Display value of the same measure in the query result.
                    Me.MiniGraph_SetMenuState(measurePair.Key, currentMeasure.Display)
                Next

            Else
                measures_activeResult = tableSource.GetMeasures_Members()
                measures_queryResult = CType(tableSource.QueryTableResult, QueryContext.QueryResult).QueryMeasures
                For Each measurePair As KeyValuePair(Of String, String) In measures_activeResult
                    Me.MiniGraph_CreateMenuGroup(measurePair.Value, measurePair.Key)
                    ' The first QueryMeasure of the result
                    Dim currentMeasure As QueryContext.QueryMeasure = measures_queryResult(0)
                    Me.MiniGraph_SetMenuState(measurePair.Key, currentMeasure.Display)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Static counterpart of MiniGraph_InitializeMenu, which reads the single or multi static
        ''' report form directly from ActiveDocument. Hiding the tab and rebuilding its groups can
        ''' change the ribbon selection, so the tab that was selected on entry is found first and
        ''' selected again at the end.
        ''' </summary>
        Public Sub MiniGraph_InitializeMenu_Static()
            Dim selectedTab As RibbonTab = Nothing
            Dim groupMeasures As RibbonTab = Nothing
            For Each tabItem As RibbonTab In RTMeasures.Ribbon.Tabs
                If tabItem.Selected Then
                    selectedTab = tabItem
                    Exit For
                End If
            Next

            groupMeasures = Me.RTMeasures
            ' The tab is hidden before any check, so every early return below leaves it hidden.
            groupMeasures.Visible = False


            Dim measures As Dictionary(Of String, String)

            Dim measures_queryResult As QueryContext.QueryMeasures

            Dim applyToAllTabs As Boolean = True

            ' TypeOf is False when ActiveDocument is Nothing, so a missing document falls through
            ' to the final Else and returns.
            If (applyToAllTabs And TypeOf ActiveDocument Is FormQueryStaticReportSingleSource) Then
                Dim CurrentStaticReportSingleSource As FormQueryStaticReportSingleSource = CType(Me.ActiveDocument, FormQueryStaticReportSingleSource)

                If (CurrentStaticReportSingleSource Is Nothing) Then
                    Return
                End If

                ' With no static result this returns before the removal loop, so the old measure
                ' groups stay in place while the tab is hidden.
                If (CurrentStaticReportSingleSource.CubePlayerResultsTableSource.QueryStaticResult Is Nothing) Then
                    Return
                End If

                ' Same visibility rule as the non-static path: the tab is shown only for
                ' DisplayMeasures or DisplayMeasuresMembers.
                If (CurrentStaticReportSingleSource.CubePlayerResultsTableSource.DisplayMode = DisplayModeEnum.DisplayMeasures Or CurrentStaticReportSingleSource.CubePlayerResultsTableSource.DisplayMode = DisplayModeEnum.DisplayMeasuresMembers) Then
                    groupMeasures.Visible = True
                Else
                    groupMeasures.Visible = False
                End If


                measures_queryResult = CurrentStaticReportSingleSource.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures
                measures = CurrentStaticReportSingleSource.CubePlayerResultsTableSource.GetMeasures()
            ElseIf (applyToAllTabs And TypeOf ActiveDocument Is FormQueryStaticReportMultiSource) Then
                Dim CurrentStaticReportMultiSource As FormQueryStaticReportMultiSource = CType(Me.ActiveDocument, FormQueryStaticReportMultiSource)

                If (CurrentStaticReportMultiSource Is Nothing) Then
                    Return
                End If

                If (CurrentStaticReportMultiSource.CubePlayerResultsTableSource.QueryStaticResult Is Nothing) Then
                    Return
                End If

                If (CurrentStaticReportMultiSource.CubePlayerResultsTableSource.DisplayMode = DisplayModeEnum.DisplayMeasures Or CurrentStaticReportMultiSource.CubePlayerResultsTableSource.DisplayMode = DisplayModeEnum.DisplayMeasuresMembers) Then
                    groupMeasures.Visible = True
                Else
                    groupMeasures.Visible = False
                End If


                measures_queryResult = CurrentStaticReportMultiSource.CubePlayerResultsTableSource.QueryStaticResult.QueryMeasures
                measures = CurrentStaticReportMultiSource.CubePlayerResultsTableSource.GetMeasures()
            Else
                ' Any other document type leaves the tab hidden and its groups unchanged.
                Return
            End If

            ' Remove the Ribbon Items
            For i As Integer = groupMeasures.Groups.Count - 1 To 1 Step -1
                ' Same teardown as in MiniGraph_InitializeMenu: backward from the last group, with
                ' group 0 kept and each group's handlers detached before it is disposed.
                Dim groupItem As RibbonGroup = groupMeasures.Groups(i)
                If (groupItem.Items.Count > 0) Then
                    For Each item As RibbonItem In groupItem.Items
                        If (item.GetType.Name = "RibbonGallery") Then
                            Dim Gallery As RibbonGallery = CType(item, C1.Win.C1Ribbon.RibbonGallery)
                            If Not (Gallery Is Nothing) Then
                                If (groupItem.Tag Is Nothing) Then
                                    RemoveHandler Gallery.SelectedIndexChanged, AddressOf MiniGraph_MenuGaleryStyleIndexChanged
                                Else
                                    RemoveHandler Gallery.SelectedIndexChanged, AddressOf MiniGraph_MenuGaleryIndexChanged
                                End If
                            End If
                        ElseIf (TypeOf item Is RibbonToggleButton) Then
                            Dim button As RibbonToggleButton = CType(item, C1.Win.C1Ribbon.RibbonToggleButton)
                            RemoveHandler button.PressedChanged, AddressOf MiniGraph_PressedChanged
                        ElseIf (TypeOf item Is RibbonButton) Then
                            Dim button As RibbonButton = CType(item, C1.Win.C1Ribbon.RibbonButton)
                            RemoveHandler button.Click, AddressOf MiniGraph_ButtonClick
                        End If
                    Next
                End If
                groupMeasures.Groups.Remove(groupItem)
                groupItem.Dispose()
                groupItem = Nothing
            Next


            ' Recreate new groups
            For Each measurePair As KeyValuePair(Of String, String) In measures
                ' Groups are built with the static variants, and each state comes from the
                ' QueryMeasure of the static result that has the same unique name.
                Me.MiniGraph_CreateMenuGroup_Static(measurePair.Value, measurePair.Key)
                Dim currentMeasure As QueryContext.QueryMeasure = measures_queryResult(measurePair.Key)
                Me.MiniGraph_SetMenuState_Static(measurePair.Key, currentMeasure.Display)
            Next

            ' Reselects the tab recorded on entry. If no tab was selected then, the selection is
            ' left as it is.
            If Not (selectedTab Is Nothing) Then
                selectedTab.Selected = True
            End If
        End Sub

#End Region ' MiniGraph

#End Region


    End Class
End Namespace
