' Places the four data-source controls of a query designer form (row, column, filter and measure)
' into four matching panel areas. It also turns the main panel's direction to follow the edge it
' is docked on. ViewItem clears all four areas before checking its input, so a missing form or any
' missing source leaves every area empty instead of partly filled. The panel areas only host the
' controls. Captions, header display and docking are set on the source controls themselves.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.DockingManager
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.SmallViews
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Sources
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.Miscellaneous
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Controls.ControlBase
Imports GarroTix.CubePlayer.Features

Namespace GarroTix.CubePlayer.Viewer

Public Class DockContentDesignerData

    Public Sub New()
        MyBase.New()

        'This call is used by the Windows Form Designer.
        InitializeComponent()

        ' Sends key events to the form before its child controls.
        KeyPreview = True

    End Sub

    ''' <summary>
    ''' All four sources must exist before any is added. The checks run in order, and the first
    ''' Nothing ends the method with all areas already cleared.
    ''' </summary>
    Friend Sub ViewItem(ByRef MySource As FormQueryDesignerSource)

        Me.SMRowArea.Controls.Clear()
        Me.SMColumnArea.Controls.Clear()
        Me.SMFilter.Controls.Clear()
        Me.SMMeasureArea.Controls.Clear()

        If MySource Is Nothing Then
            Return
        End If

        If MySource.RowDataSource Is Nothing Then
            Return
        End If

        If MySource.ColumnDataSource Is Nothing Then
            Return
        End If

        If MySource.FilterDataSource Is Nothing Then
            Return
        End If

        If MySource.MeasureDataSource Is Nothing Then
            Return
        End If

        MySource.RowDataSource.Dock = DockStyle.Fill
        MySource.ColumnDataSource.Dock = DockStyle.Fill
        MySource.FilterDataSource.Dock = DockStyle.Fill
        MySource.MeasureDataSource.Dock = DockStyle.Fill

        'localization
        MySource.RowDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_ROW_DATA
        MySource.ColumnDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_COLUMN_DATA
        MySource.FilterDataSource.Caption = My.Resources.CubePlayerLocalization.TITLE_FILTER_DATA
        MySource.RowDataSource.ShowHeaders = True
        MySource.ColumnDataSource.ShowHeaders = True
        MySource.FilterDataSource.ShowHeaders = True
        MySource.MeasureDataSource.ShowHeaders = True
        Me.SMRowArea.Controls.Add(MySource.RowDataSource)
        Me.SMColumnArea.Controls.Add(MySource.ColumnDataSource)
        Me.SMFilter.Controls.Add(MySource.FilterDataSource)
        Me.SMMeasureArea.Controls.Add(MySource.MeasureDataSource)

        ' BringToFront puts each control on top within its own area, so a filled control is drawn
        ' over any other control in that area.
        MySource.RowDataSource.BringToFront()

        MySource.ColumnDataSource.BringToFront()

        MySource.FilterDataSource.BringToFront()

        MySource.MeasureDataSource.BringToFront()
    End Sub

    ''' <summary>
    ''' Top or bottom docking lays the panels out horizontally, and left or right docking lays them
    ''' out vertically. Any other state, such as floating, document or hidden, matches no case and
    ''' keeps the last direction.
    ''' </summary>
    Private Sub OnMyDockStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DockStateChanged
        Select Case Me.DockState
            Case DockState.DockBottom, DockState.DockTop
                Me.MainPanel.PanelDirection = SmartPanelViewer.PanelDirectionEnum.Horizontal
                Exit Select

            Case DockState.DockLeft, DockState.DockRight
                Me.MainPanel.PanelDirection = SmartPanelViewer.PanelDirectionEnum.Vertical
                Exit Select

        End Select

    End Sub

End Class

End Namespace
