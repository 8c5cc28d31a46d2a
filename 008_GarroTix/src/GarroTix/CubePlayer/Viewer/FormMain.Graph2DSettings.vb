' Keeps the pressed state of the 2D graph ribbon toggles in line with the graph in the active
' docked document. SetGraph2DSettings first clears every toggle. When asked to check, it finds the
' active form's graph viewer by the form's type name and takes from it the chart control and its
' IQueryGraphStyle. The toggles are then pressed from the saved style, overridden by the live
' chart where one exists, and set back to the style if reading the chart throws. Last, the Graph
' 2D settings explorer panel, if shown, is told to resync with the main form.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Xml.Xsd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryBuilding
Imports GarroTix.Xml.Serialization
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Olap
Imports GarroTix.Connectors.MSOlap80.Interfaces
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ObjectModel
Imports GarroTix.Forms.MSOlap80.Adomd

Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1Preview
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Input
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Collections
Imports GarroTix.ReportingServices
Imports C1.C1Excel
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports GarroTix.Controls.ControlBase
Imports GarroTix.CP3.Expressions
Imports GarroTix.DockingManager
Imports GarroTix.Utility.Documents
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Applications


Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormMain
    Inherits MainFormBase

#Region " Private Enumerations, Classes, and Methods (static and instance) "


#Region " Public Methods (Graph 2D) "

    ''' <summary>
    ''' With MyCheck left at False the style stays Nothing, so the method only clears the toggles
    ''' and returns. Any exception reaching the outer Catch is swallowed, which leaves the toggles
    ''' as far as they had been set at that point.
    ''' </summary>
    Private Sub SetGraph2DSettings(Optional ByVal MyCheck As Boolean = False)
        Dim MyGraph2DSource As C1Chart = Nothing
        Dim MyIQueryGraphStyle As IQueryGraphStyle = Nothing, MyViewer As Object = Nothing
        Try
            ' Clearing all thirteen toggles first means that with no active document, no graph
            ' viewer or MyCheck False, the ribbon shows every graph option as off rather than the
            ' state left over from the last document.
            Me.MenuGraph2DShow3D.Pressed = False
            Me.MenuGraph2DShowGridLinesX.Pressed = False
            Me.MenuGraph2DShowGridLinesY.Pressed = False
            Me.MenuGraph2DShowInverted.Pressed = False
            Me.MenuGraph2DShowLegends.Pressed = False
            Me.MenuGraph2DShowOutline.Pressed = False
            Me.MenuGraph2DShowPointLabels.Pressed = False
            Me.MenuGraph2DShowDataValues.Pressed = False
            Me.MenuGraph2DShowStacked.Pressed = False
            Me.MenuGraph2DShowAxisX.Pressed = False
            Me.MenuGraph2DShowAxisY.Pressed = False
            Me.MenuGraph2DShowAxisXReversed.Pressed = False
            Me.MenuGraph2DShowAxisYReversed.Pressed = False


            ' Only this branch can fill the viewer, chart and style locals. Without it the block
            ' further down never runs.
            If MyCheck Then
                ' If there is no active document, or its form has no Tag, the method exits here
                ' with every toggle still cleared.
                If Me.DockingManager.ActiveDocument Is Nothing Then Exit Sub
                If Me.DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Exit Sub

                ' The match is on the exact full type name string, so a form of any other type, a
                ' subclass included, falls through and leaves all three locals Nothing. Each case
                ' reads the graph source only after checking that it is not Nothing.
                Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
                        If Not CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            MyViewer = CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource
                            ' The first three form types need their graph source cast to
                            ' CubePlayerGraph2DSource to reach Chart2DControl and
                            ' IQueryGraphStyle. The two static report forms read those members
                            ' straight off the property.
                            MyGraph2DSource = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl
                            MyIQueryGraphStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDashboardSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
                        If Not CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            MyViewer = CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource
                            MyGraph2DSource = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl
                            MyIQueryGraphStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryDesignerSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
                        If Not CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            MyViewer = CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource
                            MyGraph2DSource = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).Chart2DControl
                            MyIQueryGraphStyle = CType(CType(Me.DockingManager.ActiveDocument, FormQueryResultsSource).CubePlayerResultsGraph2DSource, CubePlayerGraph2DSource).IQueryGraphStyle
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
                        If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            MyViewer = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource
                            MyGraph2DSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.Chart2DControl
                            MyIQueryGraphStyle = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle
                        End If
                    Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
                        If Not CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then
                            MyViewer = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource
                            MyGraph2DSource = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.Chart2DControl
                            MyIQueryGraphStyle = CType(Me.DockingManager.ActiveDocument, FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource.IQueryGraphStyle
                        End If
                End Select
            End If

            ' Without a style nothing below runs, even when a viewer or chart was found, and the
            ' toggles stay cleared.
            If Not MyIQueryGraphStyle Is Nothing Then
                ' The saved style values go on first, so they remain in force whenever no live
                ' chart control was found.
                Me.MenuGraph2DShow3D.Pressed = MyIQueryGraphStyle.Show3D
                Me.MenuGraph2DShowGridLinesX.Pressed = MyIQueryGraphStyle.GridLinesAxisX
                Me.MenuGraph2DShowGridLinesY.Pressed = MyIQueryGraphStyle.GridLinesAxisY
                Me.MenuGraph2DShowInverted.Pressed = MyIQueryGraphStyle.ShowInverted
                Me.MenuGraph2DShowLegends.Pressed = MyIQueryGraphStyle.ShowLegend
                Me.MenuGraph2DShowOutline.Pressed = MyIQueryGraphStyle.ShowOutline
                Me.MenuGraph2DShowPointLabels.Pressed = MyIQueryGraphStyle.ShowLabelsX
                Me.MenuGraph2DShowStacked.Pressed = MyIQueryGraphStyle.ShowStacked
                Me.MenuGraph2DShowAxisX.Pressed = MyIQueryGraphStyle.AxisXVisible
                Me.MenuGraph2DShowAxisY.Pressed = MyIQueryGraphStyle.AxisYVisible
                Me.MenuGraph2DShowAxisXReversed.Pressed = MyIQueryGraphStyle.AxisXReversed
                Me.MenuGraph2DShowAxisYReversed.Pressed = MyIQueryGraphStyle.AxisYReversed

                Try
                    ' When a chart control exists, its live settings override the style values
                    ' just applied.
                    If Not MyGraph2DSource Is Nothing Then
                        ' Only the first chart group is read for 3D, outline and stacking. If that
                        ' group is missing, the exception goes to the inner Catch, which puts back
                        ' the style values.
                        Me.MenuGraph2DShow3D.Pressed = MyGraph2DSource.ChartGroups(0).Use3D
                        ' Grid lines count as on only when both the major and the minor grid are
                        ' visible. For example, major visible and minor hidden leaves the X toggle
                        ' unpressed.
                        Me.MenuGraph2DShowGridLinesX.Pressed = (MyGraph2DSource.ChartArea.AxisX.GridMajor.Visible AndAlso MyGraph2DSource.ChartArea.AxisX.GridMinor.Visible)
                        Me.MenuGraph2DShowGridLinesY.Pressed = (MyGraph2DSource.ChartArea.AxisY.GridMajor.Visible AndAlso MyGraph2DSource.ChartArea.AxisY.GridMinor.Visible)
                        Me.MenuGraph2DShowInverted.Pressed = MyGraph2DSource.ChartArea.Inverted
                        Me.MenuGraph2DShowLegends.Pressed = MyGraph2DSource.Legend.Visible
                        Me.MenuGraph2DShowOutline.Pressed = MyGraph2DSource.ChartGroups(0).ShowOutline
                        ' Point labels show as pressed when the X axis holds at least one value
                        ' label, so a Count of 0 gives unpressed and a Count of 3 gives pressed.
                        Me.MenuGraph2DShowPointLabels.Pressed = (MyGraph2DSource.ChartArea.AxisX.ValueLabels.Count > 0)
                        Me.MenuGraph2DShowStacked.Pressed = MyGraph2DSource.ChartGroups(0).Stacked
                        Me.MenuGraph2DShowAxisX.Pressed = MyGraph2DSource.ChartArea.AxisX.Visible
                        Me.MenuGraph2DShowAxisY.Pressed = MyGraph2DSource.ChartArea.AxisY.Visible
                        Me.MenuGraph2DShowAxisXReversed.Pressed = MyGraph2DSource.ChartArea.AxisX.Reversed
                        Me.MenuGraph2DShowAxisYReversed.Pressed = MyGraph2DSource.ChartArea.AxisY.Reversed
                    End If

                    ' The data values toggle is set only here, from the viewer itself. If the
                    ' viewer is missing or of another type, it stays cleared.
                    If Not MyViewer Is Nothing Then
                        ' Select Case True with exact type checks picks the viewer class.
                        ' CheckGraphProperties is called on the viewer before its ShowDataValues
                        ' is read.
                        Select Case True
                            Case MyViewer.GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource)
                                CType(MyViewer, CubePlayerResultsGraph2DSource).CheckGraphProperties()
                                Me.MenuGraph2DShowDataValues.Pressed = CType(MyViewer, CubePlayerResultsGraph2DSource).ShowDataValues
                            Case MyViewer.GetType Is GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource)
                                CType(MyViewer, CubePlayerStaticReportGraph2DSource).CheckGraphProperties()
                                Me.MenuGraph2DShowDataValues.Pressed = CType(MyViewer, CubePlayerStaticReportGraph2DSource).ShowDataValues
                        End Select
                    End If
                Catch ex As Exception
                    ' Rewrites all twelve style-backed toggles from the saved style, undoing any
                    ' chart values applied before the failure. The data values toggle keeps
                    ' whatever it had reached.
                    Me.MenuGraph2DShow3D.Pressed = MyIQueryGraphStyle.Show3D
                    Me.MenuGraph2DShowGridLinesX.Pressed = MyIQueryGraphStyle.GridLinesAxisX
                    Me.MenuGraph2DShowGridLinesY.Pressed = MyIQueryGraphStyle.GridLinesAxisY
                    Me.MenuGraph2DShowInverted.Pressed = MyIQueryGraphStyle.ShowInverted
                    Me.MenuGraph2DShowLegends.Pressed = MyIQueryGraphStyle.ShowLegend
                    Me.MenuGraph2DShowOutline.Pressed = MyIQueryGraphStyle.ShowOutline
                    Me.MenuGraph2DShowPointLabels.Pressed = MyIQueryGraphStyle.ShowLabelsX
                    Me.MenuGraph2DShowStacked.Pressed = MyIQueryGraphStyle.ShowStacked
                    Me.MenuGraph2DShowAxisX.Pressed = MyIQueryGraphStyle.AxisXVisible
                    Me.MenuGraph2DShowAxisY.Pressed = MyIQueryGraphStyle.AxisYVisible
                    Me.MenuGraph2DShowAxisXReversed.Pressed = MyIQueryGraphStyle.AxisXReversed
                    Me.MenuGraph2DShowAxisYReversed.Pressed = MyIQueryGraphStyle.AxisYReversed
                End Try

                ' The explorer panel is synced only when it exists and is not hidden, and only
                ' after the toggles have their final state, so it sees the same values the ribbon
                ' shows.
                If (Not Me.DCQuerySettingsGraph2DExplorer Is Nothing AndAlso Not Me.DCQuerySettingsGraph2DExplorer.IsHidden) Then
                    Me.DCQuerySettingsGraph2DExplorer.SynWithMainForm()
                End If

            End If


        Catch ex As Exception
            ' Do nothing.
        End Try
    End Sub

#End Region

#End Region

End Class
End Namespace
