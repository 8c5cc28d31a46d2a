' Handles the main window's ribbon commands for the query designer, the Help menu and the
' Configuration menu. Most query-designer handlers act only when the active docked document is a
' FormQueryDesignerSource whose form has a Tag. They then flip or set one of its properties or
' clear one of its data areas. The selected-view submenu is kept in step with the active cube's
' CubeViews: OnMenuTGSManageCubeViewvs opens a Views dialog whose callback, m_ViewsCallback,
' renames, removes and adds toggle buttons, and every button it adds is wired to
' OnMenuTGSSelectedCubeView. Configuration handlers show a modal dialog, read its result only when
' DialogOk is set, release and dispose the dialog, and only then write changed values to
' CPConfiguration.
Imports GarroTix.CubePlayer
Imports GarroTix.CubePlayer.ModuleMain
Imports GarroTix.CubePlayer.Import
Imports GarroTix.CubePlayer.Utility
Imports System.Runtime.Remoting
Imports GarroTix.CubePlayer.QueryDesigner
Imports GarroTix.FileLibrary.FileSystem
Imports GarroTix.CubePlayer.KPI
Imports GarroTix.FileLibrary
Imports GarroTix.CodeEditor
Imports System.ServiceProcess
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon
Imports GarroTix.CubePlayer.Common
Imports GarroTix.CubePlayer.Common.MiniGraph
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.MdxEditor
Imports GarroTix.Applications
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.QueryDesigner
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Licensing
Imports GarroTix.ABCAnalysis
Imports GarroTix.Orion
Imports GarroTix.Utility.Documents
Imports GarroTix.CubePlayer.Dimension.Rest
Imports GarroTix.CubePlayer.QueryDesigner.Source
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Utility
Imports GarroTix.Fonix
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.WinForms

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
	Inherits MainFormBase
	Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, GarroTix.Orion.Applications.IApplication, GarroTix.Orion.Core.IParticle

#Region " Global variables "

#End Region

#Region " Designer "

#Region " Menu TOOLS - SUBMENU GRAPHIC SELECTION "

        ''' <summary>
        ''' Three guards run first: there must be an active document, its form must have a non-null
        ''' Tag, and its exact runtime type must be FormQueryDesignerSource. GetType IsNot compares
        ''' exact types, so a subclass of the designer form is rejected here, unlike the TypeOf
        ''' checks further down.
        ''' </summary>
        Public Sub OnMenuTGSDiscardEmptyRows(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSDiscardEmptyRows.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType( FormQueryDesignerSource ) Then Return

            Dim formDesinger As FormQueryDesignerSource = DockingManager.ActiveDocument
            If formDesinger Is Nothing Then Return

            ' The setting is flipped rather than set from the menu state, so two clicks restore
            ' the original value.
            formDesinger.IsDiscardEmptyRows = Not (formDesinger.IsDiscardEmptyRows)
        End Sub

        ''' <summary>
        ''' Uses the same guards as OnMenuTGSDiscardEmptyRows and flips the designer's
        ''' distinct-members setting on each click.
        ''' </summary>
        Private Sub OnMenuTGSDistinctMembers(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSDistinctMembers.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType( FormQueryDesignerSource ) Then Return

            Dim formDesinger As FormQueryDesignerSource = DockingManager.ActiveDocument
            If formDesinger Is Nothing Then Return

            formDesinger.IsDistinctMembers = Not (formDesinger.IsDistinctMembers)
        End Sub

        ''' <summary>
        ''' Uses the same guards as OnMenuTGSDiscardEmptyRows and flips the designer's non-empty
        ''' cross-join setting on each click.
        ''' </summary>
        Private Sub OnMenuTGSNonEmptyCrossJoin(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSNonEmptyCrossJoin.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim formDesinger As FormQueryDesignerSource = DockingManager.ActiveDocument
            If formDesinger Is Nothing Then Return

            formDesinger.IsNonEmptyCrossJoin = Not (formDesinger.IsNonEmptyCrossJoin)
        End Sub

#End Region

#Region " Menu TOOLS - SUBMENU GRAPHIC SELECTION - MENUE SELECTED VIEW "

        ''' <summary>
        ''' This has no Handles clause, because the buttons it serves are created at run time;
        ''' m_ViewsCallback attaches it with AddHandler to each toggle button it adds.
        ''' </summary>
        Private Sub OnMenuTGSSelectedCubeView(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Gives the toggle buttons radio behaviour. The clicked one is pressed and every other
            ' toggle button is released, while separators and other item types are skipped. For
            ' example, with buttons A, B and C and a click on B, only B stays pressed, and the
            ' submenu takes B's text and small image.
            For Each menuItem As RibbonItem In MenuTGSSelectedCubeView.Items
                If TypeOf menuItem Is RibbonToggleButton Then
                    If menuItem Is sender Then
                        CType(menuItem, RibbonToggleButton).Pressed = True
                        MenuTGSSelectedCubeView.Text = CType(CType(menuItem, RibbonToggleButton), RibbonButton).Text
                        MenuTGSSelectedCubeView.SmallImage = menuItem.SmallImage
                    Else
                        CType(menuItem, RibbonToggleButton).Pressed = False
                    End If
                End If
            Next menuItem

            ' TypeOf also accepts subclasses of FormQueryDesignerSource. The view handed to the
            ' designer is the CubeView stored in the clicked button's Tag when the button was
            ' created.
            If TypeOf DockingManager.ActiveDocument Is FormQueryDesignerSource Then
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).SelectedCubeView = CType(CType(sender, RibbonToggleButton).Tag, CubeView)
            End If

            ' Each open FrmFind runs its Find again, so its results follow the newly selected
            ' view.
            For Each openForm As Form In Application.OpenForms
                If TypeOf openForm Is FrmFind Then CType(openForm, FrmFind).Find()
            Next openForm

        End Sub

        ''' <summary>
        ''' Copies the menu's check state to the active designer whenever it changes; with no
        ''' designer active, the check state changes alone.
        ''' </summary>
        Private Sub OnMenuTGSUseDimensionMesureCompatibility_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSUseDimensionMeasureCompatibility.CheckedChanged
            If TypeOf DockingManager.ActiveDocument Is FormQueryDesignerSource Then CType(DockingManager.ActiveDocument, FormQueryDesignerSource).UseDimensionMeasureCompatibility = MenuTGSUseDimensionMeasureCompatibility.Checked
        End Sub

        ''' <summary>
        ''' Works in the other direction: the designer supplies the value, the menu check box is set
        ''' to it, and the same value is written back to the designer. Nothing happens unless a
        ''' designer document is active.
        ''' </summary>
        Public Sub OnMenuTGSUseDimensionMesureCompatibility_CheckFromDesigner(ByVal CheckeOrNot As Boolean)
            If TypeOf DockingManager.ActiveDocument Is FormQueryDesignerSource Then
                MenuTGSUseDimensionMeasureCompatibility.Checked = CheckeOrNot
                CType(DockingManager.ActiveDocument, FormQueryDesignerSource).UseDimensionMeasureCompatibility = MenuTGSUseDimensionMeasureCompatibility.Checked
            End If
        End Sub

        ''' <summary>
        ''' Opens the Views dialog without blocking, for the active designer's cube, and hands it
        ''' m_ViewsCallback so it can refresh the view submenu.
        ''' </summary>
        Public Sub OnMenuTGSManageCubeViewvs(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSManageCubeViews.Click
            Try
                If TypeOf DockingManager.ActiveDocument Is FormQueryDesignerSource Then
                    Dim viewsDialog As Views = New Views(CType(DockingManager.ActiveDocument, FormQueryDesignerSource).QueryDesigner.Cube)

                    With viewsDialog
                        .CallBack = AddressOf m_ViewsCallback
                        ' Centres the dialog over the main window. For example, with the main
                        ' window at Left 100, Width 1000 and a dialog Width 400, the dialog's Left
                        ' is 100 + 500 - 200 = 400. The same position is applied again after Show,
                        ' so it is the final one.
                        .Location = New Point(Me.Left + CInt(Me.Width / 2 - .Width / 2), Me.Top + CInt(Me.Height / 2 - .Height / 2))
                        .Show(Me)
                        .Location = New Point(Me.Left + CInt(Me.Width / 2 - .Width / 2), Me.Top + CInt(Me.Height / 2 - .Height / 2))
                    End With
                    MainForm.FocusEnsure()

                End If
            Catch exc As Exception
                ' Any failure while building or showing the dialog is reported in a message box
                ' titled with the product name and is not rethrown.
                MessageBox.Show(exc.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Runs when the Views dialog reports changes. It acts only if the active designer still
        ''' uses the same Cube instance as the dialog (a reference comparison), and it works in
        ''' three passes: rename and collect stale buttons, remove them, then add buttons for new
        ''' views.
        ''' </summary>
        Private Sub m_ViewsCallback(ByVal Views As Views)
            If TypeOf DockingManager.ActiveDocument Is FormQueryDesignerSource Then

                'Because of deleting:	Collection was modified; enumeration operation may not execute.
                If CType(DockingManager.ActiveDocument, FormQueryDesignerSource).QueryDesigner.Cube Is Views.Cube Then

                    ' Stale buttons are gathered here and removed only after the loop, because
                    ' removing items during a For Each over Items would end the enumeration with
                    ' an exception.
                    Dim RibbonButtonMustBeDeleted As List(Of C1.Win.C1Ribbon.RibbonItem) = New List(Of C1.Win.C1Ribbon.RibbonItem)
                    Dim bFound As Boolean
                    For Each MenuTGSSelectedCubeViewChild As C1.Win.C1Ribbon.RibbonItem In MenuTGSSelectedCubeView.Items
                        If TypeOf MenuTGSSelectedCubeViewChild Is C1.Win.C1Ribbon.RibbonToggleButton Then
                            bFound = False
                            ' Buttons are matched to views by reference through the button's Tag.
                            ' On a match the button's text is refreshed, so renaming a view in the
                            ' dialog renames its button.
                            For Each CubeView As CubeView In Views.Cube.CubeViews
                                If CType(MenuTGSSelectedCubeViewChild, C1.Win.C1Ribbon.RibbonItem).Tag Is CubeView Then
                                    CType(MenuTGSSelectedCubeViewChild, C1.Win.C1Ribbon.RibbonButton).Text = CubeView.Name
                                    bFound = True
                                    Exit For
                                End If
                            Next

                            'If not found delete
                            If bFound = False Then
                                RibbonButtonMustBeDeleted.Add(MenuTGSSelectedCubeViewChild)
                            End If
                        End If
                    Next

                    'First we rename, later we delete cubeViews
                    For Each RibbonButtonDeteleted As C1.Win.C1Ribbon.RibbonItem In RibbonButtonMustBeDeleted
                        ' When the button being removed is the last item but not the first, and
                        ' the item before it is a separator, that separator is removed as well.
                        ' For example, with [A, separator, B] and B being removed, B is at index 2
                        ' = Count - 1 and index 1 is a separator, so both go and [A] remains. A
                        ' separator before a button in the middle of the list is left in place.
                        If MenuTGSSelectedCubeView.Items.IndexOf(RibbonButtonDeteleted) = MenuTGSSelectedCubeView.Items.Count - 1 AndAlso MenuTGSSelectedCubeView.Items.IndexOf(RibbonButtonDeteleted) > 0 Then
                            If TypeOf MenuTGSSelectedCubeView.Items(MenuTGSSelectedCubeView.Items.IndexOf(RibbonButtonDeteleted) - 1) Is C1.Win.C1Ribbon.RibbonSeparator Then
                                MenuTGSSelectedCubeView.Items.RemoveAt(MenuTGSSelectedCubeView.Items.IndexOf(RibbonButtonDeteleted) - 1)
                            End If
                        End If
                        MenuTGSSelectedCubeView.Items.Remove(RibbonButtonDeteleted)
                    Next

                    ' A view gets a new button only when no existing item carries it as its Tag,
                    ' so views that already have a button are not duplicated.
                    For Each CubeView As CubeView In Views.Cube.CubeViews
                        bFound = False
                        For Each MenuTGSSelectedCubeViewChild As C1.Win.C1Ribbon.RibbonItem In MenuTGSSelectedCubeView.Items
                            If CubeView Is MenuTGSSelectedCubeViewChild.Tag Then bFound = True
                        Next
                        If bFound = False Then

                            ' Groups views by type. A separator is appended before the new button
                            ' when the last item's view Type differs from the new view's Type. For
                            ' example, if views of types X, X, Y are added in that order, the
                            ' result is [X1, X2, separator, Y1].
                            If MenuTGSSelectedCubeView.Items.Count > 0 Then
                                If TypeOf MenuTGSSelectedCubeView.Items.Item(MenuTGSSelectedCubeView.Items.Count - 1) Is C1.Win.C1Ribbon.RibbonItem Then
                                    If CType(CType(MenuTGSSelectedCubeView.Items.Item(MenuTGSSelectedCubeView.Items.Count - 1), C1.Win.C1Ribbon.RibbonItem).Tag, CubeView) _
                                        .Type <> CubeView.Type Then MenuTGSSelectedCubeView.Items.Add(New C1.Win.C1Ribbon.RibbonSeparator)
                                End If
                            End If

                            Dim MenuTGSSelectedCubeViewChild As New C1.Win.C1Ribbon.RibbonToggleButton
                            MenuTGSSelectedCubeViewChild.Text = CubeView.Name
                            MenuTGSSelectedCubeViewChild.Tag = CubeView
                            MenuTGSSelectedCubeViewChild.SmallImage = ImageList16Olap.Images(32)
                            ' New buttons are added unpressed and wired to
                            ' OnMenuTGSSelectedCubeView, so they take part in the radio behaviour.
                            AddHandler MenuTGSSelectedCubeViewChild.Click, AddressOf OnMenuTGSSelectedCubeView
                            MenuTGSSelectedCubeView.Items.Add(MenuTGSSelectedCubeViewChild)
                        End If
                    Next

                End If
            End If
        End Sub

#End Region

#Region " Menu TOOLS - SUBMENU MEASURE / DIMENSION "

        ''' <summary>
        ''' Sets the measure position on the designer's QueryDesigner and on the form. Unlike the
        ''' toggles above, repeated clicks keep the same value.
        ''' </summary>
        Public Sub OnMenuTGSMeasureInColumn(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSMeasureInColumn.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType( FormQueryDesignerSource ) Then Return

            Dim formDesinger As FormQueryDesignerSource = DockingManager.ActiveDocument
            If formDesinger Is Nothing Then Return

            formDesinger.QueryDesigner.IsMeasureInColumn = True
            formDesinger.IsMeasureInColumn = True
        End Sub

        ''' <summary>
        ''' The row variant stores False in QueryDesigner.IsMeasureInColumn but sets the form's
        ''' separate IsMeasureInRow flag to True.
        ''' </summary>
        Public Sub OnMenuTGSMeasureInRow(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSMeasureInRow.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim formDesinger As FormQueryDesignerSource = DockingManager.ActiveDocument
            If formDesinger Is Nothing Then Return

            formDesinger.QueryDesigner.IsMeasureInColumn = False
            formDesinger.IsMeasureInRow = True
        End Sub

#End Region

#Region " Menu TOOLS - SUBMENU CLEAR "

        ''' <summary>
        ''' Every Clear handler uses the same guards and differs only in the PropertyEnum value
        ''' passed to ClearDataArea; this one clears all areas.
        ''' </summary>
        Private Sub MenuTGSClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTGSClearAll.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim documentQueryDesigner As FormQueryDesignerSource = DockingManager.ActiveDocument
            If documentQueryDesigner Is Nothing Then Return

            documentQueryDesigner.ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearAll)
        End Sub

        Private Sub menuTGSClearColumns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTGSClearColumns.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim documentQueryDesigner As FormQueryDesignerSource = DockingManager.ActiveDocument
            If documentQueryDesigner Is Nothing Then Return

            documentQueryDesigner.ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearColumns)
        End Sub

        Private Sub menuTGSClearFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTGSClearFilter.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim documentQueryDesigner As FormQueryDesignerSource = DockingManager.ActiveDocument
            If documentQueryDesigner Is Nothing Then Return

            documentQueryDesigner.ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearFilter)
        End Sub

        Private Sub menuTGSClearMeasures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTGSClearMeasures.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim documentQueryDesigner As FormQueryDesignerSource = DockingManager.ActiveDocument
            If documentQueryDesigner Is Nothing Then Return

            ' The Measures menu item maps to OlapClearData.
            documentQueryDesigner.ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearData)
        End Sub

        Private Sub menuTGSClearMemberProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTGSClearMemberProperties.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim documentQueryDesigner As FormQueryDesignerSource = DockingManager.ActiveDocument
            If documentQueryDesigner Is Nothing Then Return

            documentQueryDesigner.ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearMemberProperties)
        End Sub

        Private Sub menuTGSClearRows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTGSClearRows.Click
            If DockingManager.ActiveDocument Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return
            If DockingManager.ActiveDocument.DockHandler.Form.GetType IsNot GetType(FormQueryDesignerSource) Then Return

            Dim documentQueryDesigner As FormQueryDesignerSource = DockingManager.ActiveDocument
            If documentQueryDesigner Is Nothing Then Return

            documentQueryDesigner.ClearDataArea(QueryDesignerDimensionSource.PropertyEnum.OlapClearRows)
        End Sub

#End Region

#Region " Menu HELP "

        ''' <summary>
        ''' Exposes the registration's free-edition flag read from ModuleMain.Registration.
        ''' </summary>
        Public ReadOnly Property IsItFree As Boolean
            Get
                Return ModuleMain.Registration.IsItFree
            End Get
        End Property

        ''' <summary>
        ''' The About dialog receives the free-edition flag. If it closes with DialogOk, the main
        ''' caption is rebuilt through SetMainCaption. The dialog is then released from the owned
        ''' forms and disposed.
        ''' </summary>
        Private Sub OnMenuHelpAboutUs(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpAboutUs.Click
            Dim dialogAuilificationInfo As New DialogAboutCubePlayer(ModuleMain.Registration.IsItFree)
            dialogAuilificationInfo.ShowDialog(Me)

            If dialogAuilificationInfo.DialogOk Then SetMainCaption()

            RemoveOwnedForm(dialogAuilificationInfo)
            dialogAuilificationInfo.Dispose()
            dialogAuilificationInfo = Nothing
        End Sub

        ''' <summary>
        ''' Help is opened for this window's handle in the selected UI language. Any exception is
        ''' swallowed, so a failure to open help leaves the UI unchanged.
        ''' </summary>
        Private Sub OnMenuHelpContents(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpContents.Click
            Try
                HTMLHelp.HTMLHelp.ShowHelpContents(Handle, SelectedLanguage)
            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnMenuHelpIndex(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpIndex.Click
            Try
                HTMLHelp.HTMLHelp.ShowHelpIndex(Me.Handle, SelectedLanguage)
            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnMenuHelpSearch(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpSearch.Click
            Try
                HTMLHelp.HTMLHelp.ShowHelpSearch(Me.Handle, SelectedLanguage)
            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnMenuHelpGarrotixOnWeb(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpGarrotixOnWeb.Click
            Try
                ' Starts IExplore.exe with a fixed web address. A failure to start the process is
                ' ignored.
                System.Diagnostics.Process.Start("IExplore.exe", "http://www.vendor.example")
            Catch exc As Exception
            End Try
        End Sub

        Private Sub OnMenuHelpOnline(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpOnline.Click
            Try
                ' The address comes from the localization resources, so it can differ per UI
                ' language. A failure to start the process is ignored.
                System.Diagnostics.Process.Start("IExplore.exe", My.Resources.CubePlayerLocalization.Z00002_MAIN_MENU_HELP_ONLINE_LOCATION)
            Catch exc As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Delegates entirely to ExecuteExternalHelp.
        ''' </summary>
        Private Sub OnMenuHelpProject(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpProject.Click
            ExecuteExternalHelp()
        End Sub

#End Region

#Region " Menu CONFIGURATION "

        Friend Sub OnMenuConfigMasterCatalogFolder(ByVal sender As Object, ByVal e As EventArgs) Handles MenuConfigMasterCatalogFolder.Click
            Dim masterCatalogFolder As String = String.Empty
            Dim winFrom As String = ""
            ' The Reporter edition is stopped with an edition message before any dialog is
            ' created.
            If MainForm.ProductEdition = License.ProductLevelEnum.CubePlayer_Reporter Then
                EditionRestrictionMessasge("Master Catalog")
                Exit Sub
            End If
            Dim masterCatalogDialog As New DialogConfigMasterCatalog
            masterCatalogDialog.ShowDialog(Me)
            If masterCatalogDialog.DialogOk Then
                masterCatalogFolder = masterCatalogDialog.MasterCatalogFolder
            End If
            RemoveOwnedForm(masterCatalogDialog)
            ' Disposed here: Mono's finalizer would dispose it on its own thread, whose layout of the
            ' closed dialog ended the program.
            masterCatalogDialog.Dispose()
        End Sub

        ''' <summary>
        ''' Follows the pattern shared by the folder settings. The dialog's result is taken only on
        ''' DialogOk, and the dialog is disposed before the value is used. An empty result, such as
        ''' after a cancel, or a result equal to the stored value leaves the configuration
        ''' untouched.
        ''' </summary>
        Friend Sub OnMenuConfigCatalogFolder(ByVal sender As Object, ByVal e As EventArgs) Handles MenuConfigLocalRepositoryFolder.Click
            Dim catalogFolder As String = String.Empty

            Dim dialogConfigRepository As New DialogConfigCatalog

            dialogConfigRepository.ShowDialog(Me)

            If dialogConfigRepository.DialogOk Then
                catalogFolder = dialogConfigRepository.CatalogFolder
            End If
            RemoveOwnedForm(dialogConfigRepository)
            dialogConfigRepository.Dispose()

            If catalogFolder.Equals(String.Empty) Then Return
            If catalogFolder.Equals(Me.CPConfiguration.CatalogFolder) Then Return

            ' The stored folder gets "\My Catalog" appended. For example, choosing C:\Data stores
            ' C:\Data\My Catalog.
            Me.CPConfiguration.CatalogFolder = catalogFolder + "\My Catalog"
            ' Runs after the assignment, so the directories are prepared under the new folder.
            Me.CPConfiguration.InitailiseCatalogDirectories()
        End Sub

        Private Sub OnMenuConfigGraphColorSchema(ByVal sender As Object, ByVal e As EventArgs) Handles MenuConfigGraphColorSchema.Click
            ' The Reporter edition is stopped before the graph colour dialog opens.
            If MainForm.ProductEdition = License.ProductLevelEnum.CubePlayer_Reporter Then
                EditionRestrictionMessasge("Import")
                Exit Sub
            End If
            Dim graphColorsDialog As New DialogConfigGraphColors()
            graphColorsDialog.ShowDialog(Me)
            If graphColorsDialog.DialogOk Then
            End If
            RemoveOwnedForm(graphColorsDialog)
            graphColorsDialog.Dispose()
        End Sub

        ''' <summary>
        ''' Changing the local ID first asks for confirmation. Answering No changes nothing.
        ''' Otherwise every document is closed through the Window menu's handler before
        ''' Configure(False) runs.
        ''' </summary>
        Private Sub OnMenuConfigLocalID(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfigLocalID.Click
            If MessageBox.Show(My.Resources.CubePlayerLocalization.MESSAGE_CLOSE_ALL_DOCUMENTS, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Return

            OnMenuWindowsCloseAll(Nothing, EventArgs.Empty)

            Configure(False)
        End Sub

        ''' <summary>
        ''' Uses the same pattern as the catalog folder, but the chosen path is stored unchanged,
        ''' with no suffix.
        ''' </summary>
        Private Sub OnMenuConfigExcelFilePath(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfigExcelFilePath.Click
            Dim rootFolder As String = String.Empty

            Dim excelFilePathDialog As New DialogConfigExcelFilePath

            excelFilePathDialog.ShowDialog(Me)

            If excelFilePathDialog.DialogOk Then rootFolder = excelFilePathDialog.RootFolder
            RemoveOwnedForm(excelFilePathDialog)
            excelFilePathDialog.Dispose()

            If rootFolder.Equals(String.Empty) Then Return
            If rootFolder.Equals(Me.CPConfiguration.ExcelFilePath) Then Return

            Me.CPConfiguration.ExcelFilePath = rootFolder
        End Sub

        ''' <summary>
        ''' Uses the same pattern as the Excel path, storing the documentation root folder unchanged
        ''' when it is non-empty and different.
        ''' </summary>
        Private Sub OnMenuConfigDocumentationFilePath(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuConfigDocumentationFilePath.Click
            Dim rootFolder As String = String.Empty

            Dim documentationFilePathDialog As New DialogConfigDocumentationFilePath

            documentationFilePathDialog.ShowDialog(Me)

            If documentationFilePathDialog.DialogOk Then rootFolder = documentationFilePathDialog.RootFolder
            RemoveOwnedForm(documentationFilePathDialog)
            documentationFilePathDialog.Dispose()

            If rootFolder.Equals(String.Empty) Then Return
            If rootFolder.Equals(Me.CPConfiguration.DocumentationFilePath) Then Return

            Me.CPConfiguration.DocumentationFilePath = rootFolder
        End Sub

        ''' <summary>
        ''' IsDefault is copied from the dialog before it is disposed. SetAsDefault therefore runs
        ''' afterwards, and only when the dialog was confirmed with its default option set.
        ''' </summary>
        Friend Sub OnMenuConfigControlPanel(ByVal sender As Object, ByVal e As EventArgs) Handles MenuConfigControlPanel.Click
            Dim masterCatatlog As String = String.Empty
            Dim startPageOptionDialog As New DialogStartPageOption()

            Dim IsDefault As Boolean = False

            startPageOptionDialog.ShowDialog(Me)
            If startPageOptionDialog.DialogOk Then IsDefault = startPageOptionDialog.IsDefault
            RemoveOwnedForm(startPageOptionDialog)

            startPageOptionDialog.Dispose()
            startPageOptionDialog = Nothing

            If IsDefault Then DCStartPage.StartPage.SetAsDefault()
        End Sub

#End Region

#End Region


End Class
End Namespace
