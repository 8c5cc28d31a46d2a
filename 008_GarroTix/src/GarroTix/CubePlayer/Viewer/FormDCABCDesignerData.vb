' Shows the data areas of an ABC analysis designer inside a dockable window and rearranges them
' when the window's dock side changes. ViewItem takes the member, measure, filter and settings
' controls that the given designer holds and places each into its own panel here. The dock-state
' handler switches the main panel viewer between horizontal and vertical layout.
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.BIAnalysis.Defs

Namespace GarroTix.CubePlayer.Viewer
Public Class FormDCABCDesignerData

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Friend Sub ViewItem(ByRef MySource As FormABCAnalysisDesigner, ByRef MyItem As ABCAnalysisParameter)
        ' Clearing all four panels first means a missing source or control leaves the window empty
        ' instead of still showing the previous designer's controls.
        SPMember.Controls.Clear()
        SPMeasure.Controls.Clear()
        SPFilter.Controls.Clear()
        SPSettings.Controls.Clear()
        If MySource Is Nothing Then Return
        If MySource.MemberDataSource Is Nothing Then Return
        If MySource.MeasureDataSource Is Nothing Then Return
        If MySource.FilterDataSource Is Nothing Then Return
        If MySource.ABCAnalysisSettings Is Nothing Then Return
        MySource.MemberDataSource.Dock = DockStyle.Fill
        MySource.FilterDataSource.Dock = DockStyle.Fill
        MySource.MeasureDataSource.Dock = DockStyle.Fill
        MySource.ABCAnalysisSettings.Dock = DockStyle.Fill
        MySource.MemberDataSource.Caption = My.Resources.CubePlayerLocalization.ELEMENT_MEMBER_DATA_AREA
        MySource.FilterDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_FILTER_DATA
        MySource.MeasureDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_MEASURE_DATA
        MySource.MemberDataSource.ShowHeaders = True
        MySource.FilterDataSource.ShowHeaders = True
        MySource.MeasureDataSource.ShowHeaders = True
        MySource.ABCAnalysisSettings.ShowHeaders = True

        ' Adding a control to a panel takes it out of its previous parent, so these are the
        ' designer's own controls shown here.
        SPMember.Controls.Add(MySource.MemberDataSource)
        SPMeasure.Controls.Add(MySource.MeasureDataSource)
        SPFilter.Controls.Add(MySource.FilterDataSource)
        SPSettings.Controls.Add(MySource.ABCAnalysisSettings)
        MySource.MemberDataSource.BringToFront()
        MySource.FilterDataSource.BringToFront()
        MySource.MeasureDataSource.BringToFront()
        MySource.ABCAnalysisSettings.BringToFront()
    End Sub

    Private Sub OnMyDockStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DockStateChanged
        ' Top or bottom docking makes a wide strip, so panels line up horizontally. Left or right
        ' docking makes a tall one, so they stack vertically. Any other state keeps the current
        ' direction.
        Select Case DockState
            Case DockingManager.DockState.DockBottom, DockingManager.DockState.DockTop
                MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Horizontal
            Case DockingManager.DockState.DockLeft, DockingManager.DockState.DockRight
                MainPanelViewer.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Vertical
        End Select

    End Sub
End Class
End Namespace
