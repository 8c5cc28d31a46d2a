#Region "Imports Statements"

'*** Common Libraries
Imports GarroTix.MiniGraph
Imports GarroTix.Reporting
Imports GarroTix.Common.Text
Imports GarroTix.MiniBrowser
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Utility
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.DockingManager
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Common.IO.Directory
Imports GarroTix.Common.Graphics.Image
Imports GarroTix.Reporting.PageLayout
Imports GarroTix.Orion.Core.ParticleID
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.AlphaImageList
Imports GarroTix.Orion.Infrastructure
Imports GarroTix.Connectors.MSOlap80.Interop.Adomd
Imports GarroTix.Connectors.Base.Constants.Orion
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Utility.OrionDocumentHandler
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.Repository
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

'*** Reporting Library
Imports GarroTix.Forms.MSOlap80

'*** Controls
Imports GarroTix.CP3.Expressions
#End Region

Namespace GarroTix.CubePlayer.Viewer

#Region "FormMain Partial Class"
    Partial Public Class FormMain
        Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization
        Implements GarroTix.Orion.Applications.IApplication
        Implements IParticle

#Region "Declarations"

#Region "Private Variables"

#End Region

        '******************************************************
        '*** This flag is needed to know when the form are being
        '*** loaded or when it is already loaded. CAUTION!!

#End Region

        ''' <summary>
        ''' Closes docked document windows, rebuilds the filter ribbon menu, passes MDX editor
        ''' toggles to the active editor and opens distribution analysis for the active document.
        ''' Every close path decides what to do by the form's exact runtime type and calls that
        ''' form's OnClose, so a form type missing from the case lists is never closed by these
        ''' methods. The two panel-close methods do nothing unless the docking manager has an active
        ''' document whose form Tag is set, even when that document is not in the list. The filter
        ''' menu is built from QueryResult and acts through CubePlayerResultsTableSource, with its
        ''' visibility and actions gated by MainForm.ProductEdition.
        ''' </summary>
        Friend Sub CloseDocumentsForThisPanel(ByRef MyArrayList As ArrayList, Optional ByVal MyRemoveControlPanel As Boolean = False)

            Dim i As Int32
            Dim MyDocument As DockContent

            ' These guards run before any work, so an empty or missing list, or an active document
            ' with no Tag, leaves every listed window open and the list untouched.
            If MyArrayList Is Nothing Then Exit Sub
            If MyArrayList.Count = 0 Then Exit Sub
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            ' The wait cursor is reset after the Try block, which swallows exceptions, so the
            ' cursor is restored whether or not a close fails.
            Me.Cursor = Cursors.WaitCursor

            Try

                For i = 0 To MyArrayList.Count - 1

                    ' A list item that is not a DockContent throws here; the empty Catch then
                    ' skips the remaining items, and the Clear below never runs, so the caller's
                    ' list keeps its entries.
                    MyDocument = CType(MyArrayList(i), DockContent)

                    ' Select Case True runs only the first case that is true. GetType Is compares
                    ' exact types, so a subclass of any listed form matches no case and stays
                    ' open, yet it is still dropped from the list by the Clear below.
                    Select Case True
                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                            ' The start page is closed only when the caller asks for it; with the
                            ' default False, closing a panel's documents leaves the start page
                            ' open.
                            If MyRemoveControlPanel = True Then CType(MyDocument.DockHandler.Form, FormStartPage).OnClose(Nothing, EventArgs.Empty)

                        ' Each remaining case casts the form to its matched type to reach OnClose,
                        ' passing Nothing as sender and empty event args.
                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                            CType(MyDocument.DockHandler.Form, FormQueryDashboardSource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                            CType(MyDocument.DockHandler.Form, FormQueryDesignerSource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryPrintSource)
                            CType(MyDocument.DockHandler.Form, FormQueryPrintSource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(QueryContextPrintSource)
                            CType(MyDocument.DockHandler.Form, QueryContextPrintSource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                            CType(MyDocument.DockHandler.Form, FormQueryResultsSource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                            CType(MyDocument.DockHandler.Form, FormQueryStaticReportSingleSource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                            CType(MyDocument.DockHandler.Form, FormQueryStaticReportMultiSource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                            CType(MyDocument.DockHandler.Form, FormABCAnalysisDesigner).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                            CType(MyDocument.DockHandler.Form, FormMDXQuerySource).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1)
                            CType(MyDocument.DockHandler.Form, FormQueryTableSubtotals1).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormReportViewer)
                            CType(MyDocument.DockHandler.Form, FormReportViewer).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDrillThrough)
                            CType(MyDocument.DockHandler.Form, FormQueryDrillThrough).OnClose(Nothing, EventArgs.Empty)

                        Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryKPIResultsSource)
                            CType(MyDocument.DockHandler.Form, FormQueryKPIResultsSource).OnClose(Nothing, EventArgs.Empty)

                    End Select
                Next

                ' This runs only if every item was handled without an exception. The caller's list
                ' object is emptied, so a second call with the same list exits at the Count check.
                MyArrayList.Clear()
                ' Repaints the docking manager after its windows have been closed.
                DockingManager.Refresh()

            Catch ex As Exception

            End Try

            Me.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Same guards and exact-type dispatch as CloseDocumentsForThisPanel, but it walks the
        ''' docking manager's documents and closes only those in DockState.Document that also appear
        ''' in the list. For example, with A, B and C docked as documents and a list of B and D,
        ''' only B is closed; D is not docked, so it is skipped but still cleared. Floating, hidden
        ''' or auto-hidden windows in the list are never closed by this method.
        ''' </summary>
        Friend Sub CloseDocumentsForThisPanel1(ByRef MyArrayList As ArrayList, Optional ByVal MyRemoveControlPanel As Boolean = False)

            Dim i As Int32
            Dim MyDocument As DockContent
            Dim MyDocument1 As DockContent

            If MyArrayList Is Nothing Then Exit Sub
            If MyArrayList.Count = 0 Then Exit Sub
            If DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            Me.Cursor = Cursors.WaitCursor

            Try

                ' The outer loop runs over the manager's documents, not over the list, so every
                ' document is visited once and compared against each list entry.
                For Each MyDocument In DockingManager.Documents

                    ' Only windows docked in the document area count. A listed window that is
                    ' floating or auto-hidden fails this test.
                    If MyDocument.DockState = DockState.Document Then

                        For i = 0 To MyArrayList.Count - 1

                            MyDocument1 = CType(MyArrayList(i), DockContent)

                            ' Is compares references, so only the same window object matches; an
                            ' equal but different instance does not.
                            If MyDocument Is MyDocument1 Then

                                Select Case True
                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormStartPage)
                                        If MyRemoveControlPanel = True Then CType(MyDocument.DockHandler.Form, FormStartPage).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource)
                                        CType(MyDocument.DockHandler.Form, FormQueryDashboardSource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)
                                        CType(MyDocument.DockHandler.Form, FormQueryDesignerSource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryPrintSource)
                                        CType(MyDocument.DockHandler.Form, FormQueryPrintSource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(QueryContextPrintSource)
                                        CType(MyDocument.DockHandler.Form, QueryContextPrintSource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource)
                                        CType(MyDocument.DockHandler.Form, FormQueryResultsSource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource)
                                        CType(MyDocument.DockHandler.Form, FormQueryStaticReportSingleSource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource)
                                        CType(MyDocument.DockHandler.Form, FormQueryStaticReportMultiSource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)
                                        CType(MyDocument.DockHandler.Form, FormABCAnalysisDesigner).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource)
                                        CType(MyDocument.DockHandler.Form, FormMDXQuerySource).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1)
                                        CType(MyDocument.DockHandler.Form, FormQueryTableSubtotals1).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormReportViewer)
                                        CType(MyDocument.DockHandler.Form, FormReportViewer).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDrillThrough)
                                        CType(MyDocument.DockHandler.Form, FormQueryDrillThrough).OnClose(Nothing, EventArgs.Empty)

                                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryKPIResultsSource)
                                        CType(MyDocument.DockHandler.Form, FormQueryKPIResultsSource).OnClose(Nothing, EventArgs.Empty)

                                End Select

                                ' Stops scanning the list once a match is found, so a window
                                ' listed twice is closed only once.
                                Exit For

                            End If

                        Next

                    End If


                Next

                ' The list is cleared in full, including entries that matched no docked document,
                ' but only when no exception was thrown earlier.
                MyArrayList.Clear()
                DockingManager.Refresh()

            Catch ex As Exception

            End Try

            Me.Cursor = Cursors.Default

        End Sub

        ''' <summary>
        ''' Unlike the panel-close methods, this always closes the start page and then disposes the
        ''' document. Errors are passed to GarroTix.Orion.Utility.E instead of being swallowed.
        ''' </summary>
        Friend Sub DeleteDocument(ByRef MyDocument As DockContent)
            Try
                Select Case True
                    ' Cases run in order and match exact types only; a form of any other type gets
                    ' no OnClose call and goes straight to Dispose.
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormStartPage) : CType(MyDocument.DockHandler.Form, FormStartPage).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDashboardSource) : CType(MyDocument.DockHandler.Form, FormQueryDashboardSource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource) : CType(MyDocument.DockHandler.Form, FormQueryDesignerSource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryPrintSource) : CType(MyDocument.DockHandler.Form, FormQueryPrintSource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(QueryContextPrintSource) : CType(MyDocument.DockHandler.Form, QueryContextPrintSource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryResultsSource) : CType(MyDocument.DockHandler.Form, FormQueryResultsSource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportSingleSource) : CType(MyDocument.DockHandler.Form, FormQueryStaticReportSingleSource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryStaticReportMultiSource) : CType(MyDocument.DockHandler.Form, FormQueryStaticReportMultiSource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner) : CType(MyDocument.DockHandler.Form, FormABCAnalysisDesigner).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) : CType(MyDocument.DockHandler.Form, FormMDXQuerySource).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryTableSubtotals1) : CType(MyDocument.DockHandler.Form, FormQueryTableSubtotals1).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormReportViewer) : CType(MyDocument.DockHandler.Form, FormReportViewer).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryDrillThrough) : CType(MyDocument.DockHandler.Form, FormQueryDrillThrough).OnClose(Nothing, EventArgs.Empty)
                    Case MyDocument.DockHandler.Form.GetType Is GetType(FormQueryKPIResultsSource) : CType(MyDocument.DockHandler.Form, FormQueryKPIResultsSource).OnClose(Nothing, EventArgs.Empty)
                End Select

                ' Dispose comes after OnClose, so the form finishes its own close logic first. If
                ' OnClose throws, Dispose is skipped and the exception is passed to E; a Nothing
                ' document also ends up there.
                MyDocument.Dispose()
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only for the four AutoHide states. For example, DockLeftAutoHide gives
        ''' True, while DockLeft, Float, Document and Hidden all give False.
        ''' </summary>
        Friend Function IsDockStateAutoHide(ByVal MyDockState As DockState) As Boolean

            If MyDockState = DockState.DockLeftAutoHide OrElse _
                MyDockState = DockState.DockRightAutoHide OrElse _
                MyDockState = DockState.DockTopAutoHide OrElse MyDockState = DockState.DockBottomAutoHide Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Rebuilds SBPanelFilter from scratch: the old items are cleared, then one submenu is
        ''' added for each user-defined filter in QueryResult.QueryTableFilters, holding a remove
        ''' button, a separator and a replace button. The filter object is stored in each button's
        ''' Tag, so the click handlers can find the filter without any other lookup state.
        ''' </summary>
        Private Sub InitialisePanelFilterMenus()

            Dim SBIParent As C1.Win.C1Ribbon.RibbonMenu
            Dim SBIChild As C1.Win.C1Ribbon.RibbonButton
            Dim _Filter As QueryTableFilter

            '*** Adds a new menu to Filters by Level.

            If SBPanelFilter.Items.Count > 0 Then SBPanelFilter.Items.Clear()

            ' The guards leave with Exit Try rather than Exit Sub, so the visibility step below
            ' still runs and hides the menu that was just emptied.
            Try
                ' The buttons act through CubePlayerResultsTableSource, so no entries are built
                ' when it is missing, even if QueryResult holds filters.
                If CubePlayerResultsTableSource Is Nothing Then Exit Try
                If QueryResult Is Nothing Then Exit Try
                If QueryResult.QueryTableFilters Is Nothing Then Exit Try
                If QueryResult.QueryTableFilters.Count <= 0 Then Exit Try
                For Each _Filter In QueryResult.QueryTableFilters
                    ' Filters that are not user-defined get no menu entry. For example, with three
                    ' filters of which one is user-defined, exactly one submenu is added.
                    If _Filter.IsUserDefined Then


                        SBIParent = New C1.Win.C1Ribbon.RibbonMenu()

                        SBIParent.Text = _Filter.Caption
                        ' The parent, the remove button and the replace button all hold the same
                        ' filter object in Tag.
                        SBIParent.Tag = _Filter

                        SBIChild = New C1.Win.C1Ribbon.RibbonButton(My.Resources.CubePlayerLocalization.MENU_FILTER, Nothing)
                        ' Handlers are attached to freshly made buttons on each rebuild; the
                        ' previous buttons were removed by the Clear before the Try.
                        AddHandler SBIChild.Click, AddressOf Me.OnMenuRemoveFilter
                        SBIChild.Tag = _Filter
                        SBIParent.Items.Add(SBIChild)

                        ' The separator sits between the remove and replace actions inside each
                        ' filter's submenu.
                        SBIParent.Items.Add(New C1.Win.C1Ribbon.RibbonSeparator)

                        SBIChild = New C1.Win.C1Ribbon.RibbonButton(My.Resources.CubePlayerLocalization.ELEMENT_REPLACE, Nothing)
                        AddHandler SBIChild.Click, AddressOf Me.OnMenuReplaceFilter
                        SBIChild.Tag = _Filter
                        SBIParent.Items.Add(SBIChild)

                        SBPanelFilter.Items.Add(SBIParent)
                    End If
                Next _Filter

            Catch ex As Exception

            End Try

            ' Visibility depends on both content and edition. With two user-defined filters,
            ' Standard builds the entries but hides the menu, while International and every other
            ' edition, Free included, show it. Free users then get the restriction message when
            ' they click.
            If SBPanelFilter.Items.Count > 0 Then

                If MainForm.ProductEdition = License.ProductLevelEnum.Standard Then
                    SBPanelFilter.Visible = False
                ElseIf MainForm.ProductEdition = License.ProductLevelEnum.International Then
                    SBPanelFilter.Visible = True
                Else
                    SBPanelFilter.Visible = True
                End If
            Else
                ' No user-defined filters, or any guard failing, leaves the menu empty and hidden.
                SBPanelFilter.Visible = False
            End If

        End Sub

        ''' <summary>
        ''' Validates the sender chain before acting. Sender and Tag must be exactly RibbonButton
        ''' and QueryTableFilter, because GetType IsNot rejects subclasses, so the handler only
        ''' responds to buttons built by InitialisePanelFilterMenus.
        ''' </summary>
        Friend Sub OnMenuRemoveFilter(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim MyMenu As C1.Win.C1Ribbon.RibbonButton
            Dim QueryFilter As QueryTableFilter

            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(C1.Win.C1Ribbon.RibbonButton) Then Exit Sub
            MyMenu = CType(sender, C1.Win.C1Ribbon.RibbonButton)
            If MyMenu.Tag Is Nothing Then Exit Sub
            If MyMenu.Tag.GetType IsNot GetType(QueryTableFilter) Then Exit Sub
            QueryFilter = CType(MyMenu.Tag, QueryTableFilter)

            ' With no results table source there is nothing to remove the filter from, so the
            ' click is ignored without any message.
            If CubePlayerResultsTableSource Is Nothing Then Exit Sub

            ' The Free edition gets the restriction message instead of the action, even though the
            ' menu is visible there.
            If MainForm.ProductEdition = License.ProductLevelEnum.Free Then
                Call EditionRestrictionMessasge("Remove Filter")
            Else
                ' The filter is identified to the results source by its Level and UniqueName, not
                ' by the object itself.
                CubePlayerResultsTableSource.OnRemoveFilter(QueryFilter.Level, QueryFilter.UniqueName)
            End If
        End Sub

        ''' <summary>
        ''' Mirrors OnMenuRemoveFilter, with the same exact-type checks on sender and Tag, and calls
        ''' OnReplaceFilter with the filter's Level and UniqueName.
        ''' </summary>
        Friend Sub OnMenuReplaceFilter(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim MyMenu As C1.Win.C1Ribbon.RibbonButton
            Dim QueryFilter As QueryTableFilter

            If sender Is Nothing Then Exit Sub
            If sender.GetType IsNot GetType(C1.Win.C1Ribbon.RibbonButton) Then Exit Sub
            MyMenu = CType(sender, C1.Win.C1Ribbon.RibbonButton)
            If MyMenu.Tag Is Nothing Then Exit Sub
            If MyMenu.Tag.GetType IsNot GetType(QueryTableFilter) Then Exit Sub
            QueryFilter = CType(MyMenu.Tag, QueryTableFilter)

            If CubePlayerResultsTableSource Is Nothing Then Exit Sub

            ' Replacing a filter is blocked in the Free edition in the same way as removing one.
            If MainForm.ProductEdition = License.ProductLevelEnum.Free Then
                Call EditionRestrictionMessasge("Replace Filter")
            Else
                CubePlayerResultsTableSource.OnReplaceFilter(QueryFilter.Level, QueryFilter.UniqueName)
            End If
        End Sub

        ''' <summary>
        ''' Copies the folding toggle to the active MDX query editor. While mvarFirstPass is True
        ''' the change is ignored, so setting the button state during that pass does not push a
        ''' value into an editor.
        ''' </summary>
        Private Sub RTBEditorEnableFolding_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTBEditorEnableFolding.PressedChanged

            If mvarFirstPass = True Then Exit Sub
            If Me.DockingManager.DocumentsCount <= 0 Then Exit Sub
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            Try
                ' Only an MDX query editor receives the setting; other document types ignore the
                ' toggle, and any exception is swallowed.
                If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then

                    CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).EnableFolding = RTBEditorEnableFolding.Pressed

                End If

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Same guards and type check as the folding handler, copying the IntelliSense toggle's
        ''' Pressed state to the active MDX query editor.
        ''' </summary>
        Private Sub RTBEnableIntellisense_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTBEnableIntellisense.PressedChanged

            Dim index As Integer = 0

            If mvarFirstPass = True Then Exit Sub
            If Me.DockingManager.DocumentsCount <= 0 Then Exit Sub
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            Try
                If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then

                    CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).EnableIntellisense = RTBEnableIntellisense.Pressed

                End If
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Same pattern again, copying the automatic syntax-check toggle to the active MDX query
        ''' editor; it is skipped while mvarFirstPass is True.
        ''' </summary>
        Private Sub RTBEAutoCheckSyntax_PressedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTBAutoCheckSyntax.PressedChanged

            Dim index As Integer = 0
            If mvarFirstPass = True Then Exit Sub
            If Me.DockingManager.DocumentsCount <= 0 Then Exit Sub
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            Try
                If Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormMDXQuerySource) Then

                    CType(Me.DockingManager.ActiveDocument, FormMDXQuerySource).AutoCheckSyntax = RTBAutoCheckSyntax.Pressed

                End If
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Chooses the target by comparing the active form's full type name as a string. Renaming a
        ''' form or its namespace would make its branch silently stop matching. Unlike the other
        ''' handlers here, this one has no Try, so exceptions from the called methods are not
        ''' caught.
        ''' </summary>
        Private Sub OnRBShowAsDistributionAnalysis(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBAnalysisDistribution.Click
            Dim doc As String
            If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
            If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

            doc = Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
            If doc = "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource" Then
                ' Dashboard, designer and results forms open the distribution view themselves; the
                ' two static report forms go through the helpers below. Any other document type
                ' does nothing.
                CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).OnTableShowAsDistribution()
            ElseIf doc = "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource" Then
                CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).OnTableShowAsDistribution()
            ElseIf doc = "GarroTix.CubePlayer.Viewer.FormQueryResultsSource" Then
                CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).OnTableShowAsDistribution()
            ElseIf doc = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource" Then
                OnTableShowAsDistributionAnalysisStatic(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource))
            ElseIf doc = "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource" Then
                OnTableShowAsDistributionAnalysisStaticMulti(CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource))
            End If
        End Sub

        ''' <summary>
        ''' Opens the distribution analysis window over the table of a single static report.
        ''' </summary>
        Private Sub OnTableShowAsDistributionAnalysisStatic(ByVal MyForm As FormQueryStaticReportSingleSource)
            ' A static report without a results table has nothing to analyse, so no window opens.
            If MyForm.CubePlayerResultsTableSource Is Nothing Then Exit Sub
            Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticFormDistributionAnalysisView(MyForm.CubePlayerResultsTableSource)
            ' Show(Me) opens the view modelessly, owned by the main form, so it stays above it and
            ' is minimized and closed with it.
            MyView.Show(Me)
        End Sub

        ''' <summary>
        ''' Opens the distribution analysis window over the table of the active panel of a
        ''' multi-panel static report.
        ''' </summary>
        Private Sub OnTableShowAsDistributionAnalysisStaticMulti(ByVal MyForm As FormQueryStaticReportMultiSource)
            ' Same check as the single-report helper; nothing opens when the results table source
            ' is missing.
            If MyForm.CubePlayerResultsTableSource Is Nothing Then Exit Sub
            Dim MyView As New Global.CubePlayer.BIAnalysis.Viewer.DistributionAnalysis.StaticFormDistributionAnalysisView(MyForm.CubePlayerResultsTableSource)
            ' The view is built from the form's CubePlayerResultsTableSource and shown modelessly,
            ' owned by the main form.
            MyView.Show(Me)
        End Sub

    End Class
#End Region

End Namespace
