' Keeps the ribbon and the dockable side panes in step with whichever document is active in the
' docking manager. ActiveDocumentChanged resets the menu state first; for a query designer it then
' points the cube browser, data, measure and MDX panes at that designer, and for any other
' document it calls OnContentDockStateChanged. That routine hides each pane whose menu item is now
' disabled, and it also runs when non-document content becomes active. Both hiding paths are gated
' by mvarCanCheckActiveContent, and m_AddCubeViews fills the cube-view gallery from the designer's
' cube.
#Region " Imports "

Imports System.Runtime.InteropServices

Imports C1.Win.C1Input
Imports C1.Win.C1Preview
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Excel


Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Controls

Imports GarroTix.UI
Imports GarroTix.Security
Imports GarroTix.Utility
Imports GarroTix.Utility.XML
Imports GarroTix.Utility.Strings

Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Tooltips


Imports GarroTix.Commons
Imports GarroTix.Commons.CommonFileLibrary

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Client
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query.Parser

Imports GarroTix.MDXEditor
Imports GarroTix.Grid

Imports GarroTix.Cube
Imports GarroTix.CubePlayer
Imports GarroTix.MiniGraph

Imports GarroTix.KPI.Analysis
Imports GarroTix.KPI.Advanced.Visualizers

Imports GarroTix_CP = GarroTix.CubePlayer.Base

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Source.Measure

Imports GarroTix.Forms.MSOlap80.AdomdControlBase

#End Region

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormMain
        Inherits MainFormBase
        Implements GarroTix.Connectors.MSOlap80.Constants.ILocalization, IApplication, IParticle


#Region " Members "

        ''' <summary>
        ''' While False, OnContentDockStateChanged and OnContentChanged return at once, so no pane
        ''' is hidden because of menu state.
        ''' </summary>
        Private mvarCanCheckActiveContent As Boolean


#End Region

#Region " Component Designer generated code "

#Region " Dockers "

#End Region

#End Region

#Region " Docking Content Options Methods "

        ''' <summary>
        ''' Hands the base class this form's DockingManager, so base code and this partial class act
        ''' on the same panel.
        ''' </summary>
        Public Overrides ReadOnly Property DockingPanel() As GarroTix.DockingManager.DockPanel
            Get
                Return DockingManager
            End Get
        End Property

        ''' <summary>
        ''' Runs the active-document handler with no sender, so the ribbon and panes can be brought
        ''' in step on demand rather than only when ActiveDocumentChanged fires.
        ''' </summary>
        Friend Sub ActivateDockingManager()
            OnDockingManagerActiveDocumentChanged(Nothing, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' The ribbon and the side panels follow the document made active (a tab chosen, a document
        ''' opened or closed): a designer's cube browser, data areas and MDX show in the panels, as
        ''' when it opened. While a document is being set up (IsTabChecking) its own code does this.
        ''' </summary>
        Protected Overrides Sub OnDockingManagerActiveDocumentChanged(ByVal MySender As Object, ByVal e As System.EventArgs) Handles DockingManager.ActiveDocumentChanged
            If IsTabChecking Then Exit Sub
            ' OnContentDockStateChanged decides what to hide from the Enabled flags of menu items,
            ' so the menu state is reset before it can run.
            InitialiseMenuState()
            ' TryCast yields Nothing instead of throwing when the active form is another document
            ' type.
            Dim Designer As FormQueryDesignerSource = TryCast(DockingManager.ActiveForm, FormQueryDesignerSource)
            ' Any other document (or none, e.g. after Clear Workspace) hides the panes its menu state disables.
            If Designer Is Nothing Then OnContentDockStateChanged() : Exit Sub
            ' Each pane is optional: a pane that is Nothing is skipped, and a hidden one is shown
            ' before ViewItem points it at the designer.
            If Not DCCubeExplorer Is Nothing Then
                If DCCubeExplorer.IsHidden Then DCCubeExplorer.Show()
                DCCubeExplorer.ViewItem(Designer.TabDimensionBrowser)
            End If
            If Not DCDesignerDataSource Is Nothing Then
                If DCDesignerDataSource.IsHidden Then DCDesignerDataSource.Show()
                DCDesignerDataSource.ViewItem(Designer)
            End If
            If Not DCDesignerMeasureSource Is Nothing Then
                If DCDesignerMeasureSource.IsHidden Then DCDesignerMeasureSource.Show()
                DCDesignerMeasureSource.ViewItem(Designer)
            End If
            ' Unlike the three panes above, the MDX pane is not forced visible; it is only
            ' refreshed when it is already showing.
            If Not DCQueryEditorExplorer Is Nothing AndAlso Not DCQueryEditorExplorer.IsHidden Then DCQueryEditorExplorer.ViewItem(Designer.QueryEditorSource, Nothing)
        End Sub

        ''' <summary>
        ''' Pane visibility follows menu state: each pane is hidden when the menu item or button
        ''' that opens it is disabled, and only then.
        ''' </summary>
        Private Sub OnContentDockStateChanged()

            If Not mvarCanCheckActiveContent Then Exit Sub ' ugly but fast solution

            ' is another state for menu item as Enabled?
            If Not MenuViewTableSettings.Enabled AndAlso Not DCQuerySettingsTableExplorer Is Nothing Then DCQuerySettingsTableExplorer.DockHandler.Hide()
            If Not MenuGraph2DSettings.Enabled AndAlso Not DCQuerySettingsGraph2DExplorer Is Nothing Then DCQuerySettingsGraph2DExplorer.DockHandler.Hide()
            If Not MenuViewMdxCommandArea.Enabled AndAlso Not DCQueryEditorExplorer Is Nothing Then DCQueryEditorExplorer.DockHandler.Hide()
            If Not ToolButtonShowFilters.Enabled AndAlso Not DCFilterExplorer Is Nothing Then DCFilterExplorer.DockHandler.Hide()
            If Not MenuViewCubeExplorer.Enabled AndAlso Not DCCubeExplorer Is Nothing Then DCCubeExplorer.DockHandler.Hide()
            If Not Me.MenuViewFunctionExplorer.Enabled AndAlso Not DCFunctionsExplorer Is Nothing Then DCFunctionsExplorer.DockHandler.Hide()
            If Not Me.MenuViewMemberArea.Enabled AndAlso Not DCDesignerDataSource Is Nothing Then DCDesignerDataSource.DockHandler.Hide()
            If Not Me.MenuViewMeasureArea.Enabled AndAlso Not DCDesignerMeasureSource Is Nothing Then DCDesignerMeasureSource.DockHandler.Hide()
            If Not Me.MenuViewMemberPropertyArea.Enabled AndAlso Not DCMemberPropertyExplorer Is Nothing Then DCMemberPropertyExplorer.DockHandler.Hide()

            ' The member-area item governs two panes, the query designer's data pane and the ABC
            ' designer's data pane.
            If Not Me.MenuViewMemberArea.Enabled AndAlso Not DCABCDesignerData Is Nothing Then DCABCDesignerData.DockHandler.Hide()


            ' if query designer is opened / active, hide Items designers...
            If Me.MenuViewMemberArea.Enabled AndAlso (Not Me.DockingManager.ActiveDocument Is Nothing) Then
                ' With the member area enabled, only one of the two data panes may stay: a
                ' FormQueryDesignerSource hides the ABC pane and a FormABCAnalysisDesigner hides
                ' the query data pane. The Is comparison matches the exact type only, so
                ' subclasses of either form fall to Case Else.
                Select Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormQueryDesignerSource)) = True
                    Case True
                        If Not DCABCDesignerData Is Nothing Then DCABCDesignerData.DockHandler.Hide()

                    Case Else

                End Select

                Select Case (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)) = True
                    Case True
                        If Not DCDesignerDataSource Is Nothing Then DCDesignerDataSource.DockHandler.Hide()

                    Case Else

                End Select

            End If

            ' The Pareto and segment graph panes are kept only while a FormABCAnalysisDesigner is
            ' the active document.
            If Not (Me.DockingManager.ActiveDocument Is Nothing) AndAlso Not (Me.DockingManager.ActiveDocument.DockHandler.Form.GetType Is GetType(FormABCAnalysisDesigner)) Then
                If Not DCABCGraph2DPareto Is Nothing Then DCABCGraph2DPareto.DockHandler.Hide()
                If Not DCABCGraph2DSegments Is Nothing Then DCABCGraph2DSegments.DockHandler.Hide()
            End If

            ' A separate check, because the condition above needs a non-Nothing document; with no
            ' active document the two graph panes are hidden as well.
            If (Me.DockingManager.ActiveDocument Is Nothing) Then
                If Not DCABCGraph2DPareto Is Nothing Then DCABCGraph2DPareto.DockHandler.Hide()
                If Not DCABCGraph2DSegments Is Nothing Then DCABCGraph2DSegments.DockHandler.Hide()
            End If

        End Sub

        ''' <summary>
        ''' ActiveContentChanged also fires for tool panes. Only non-document content triggers a
        ''' recheck here, since document changes go through OnDockingManagerActiveDocumentChanged.
        ''' </summary>
        Private Sub OnContentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DockingManager.ActiveContentChanged

            If Not mvarCanCheckActiveContent Then Exit Sub ' ugly but fast solution

            ' AndAlso keeps DockHandler from being read when ActiveContent is Nothing.
            If Not Me.DockingManager.ActiveContent Is Nothing AndAlso Not (Me.DockingManager.ActiveContent.DockHandler.DockState = GarroTix.DockingManager.DockState.Document) Then
                OnContentDockStateChanged()
            End If

        End Sub

        ''' <summary>
        ''' Appends a toggle button to MenuTGSSelectedCubeView for each view of the requested type
        ''' in the designer's cube, without clearing existing items. It returns True if at least one
        ''' button was added, and False if the cube has no view of that type. The view is stored in
        ''' Tag so the click handler can recover it from the sender.
        ''' </summary>
        Private Function m_AddCubeViews(ByVal DesignerForm As FormQueryDesignerSource, ByVal OfType As CubeView.CubeViewTypeEnum) As Boolean

            Dim mItem As RibbonToggleButton, mImage As Image

            ' The image is chosen once per call from the type; tools and set views each get their
            ' own, and any other type shares the third.
            If OfType = CubeView.CubeViewTypeEnum.cvTypeTools Then
                mImage = ImageList16Olap.Images(5)
            ElseIf OfType = CubeView.CubeViewTypeEnum.cvTypeSet Then
                mImage = ImageList16Olap.Images(29)
            Else
                mImage = ImageList16Olap.Images(32)
            End If

            ' Starts False and turns True at the first matching view.
            m_AddCubeViews = False

            For Each mView As CubeView In DesignerForm.QueryDesigner.Cube.CubeViews
                If mView.Type = OfType Then

                    mItem = New RibbonToggleButton
                    mItem.Text = mView.Name
                    AddHandler mItem.Click, AddressOf OnMenuTGSSelectedCubeView

                    mItem.SmallImage = mImage
                    mItem.Tag = mView
                    Me.MenuTGSSelectedCubeView.Items.Add(mItem)

                    m_AddCubeViews = True

                End If
            Next

        End Function

#End Region

    End Class

End Namespace
