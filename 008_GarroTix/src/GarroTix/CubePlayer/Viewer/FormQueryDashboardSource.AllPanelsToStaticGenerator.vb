' Turns each dashboard panel that holds a usable cube query result into a static report by handing
' its data source to AddtoStaticReportGenerator. The walk goes through every group of the main
' panel group, then every panel in it. Only a panel whose first control is exactly a
' CubePlayerDashboardDataSource, with a dashboard panel and a cell set of one or two axes, is
' passed on. Errors are swallowed per panel and for the whole walk. The current panel source is
' put back afterwards.
#Region " Imports "
#Region " .Net Framework Imports "
Imports System.Windows.Forms
Imports System.Drawing.Printing

#End Region

#Region " Common Imports "
Imports GarroTix
Imports GarroTix.Data
Imports GarroTix.Common.Utility
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common.Compare
Imports GarroTix.Common.Forms
Imports GarroTix.Common.Windows
Imports GarroTix.Common.Tooltips
#End Region

#Region " Third-Part Imports "
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParameter
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Common.AlphaImageList
#End Region
#End Region


Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class FormQueryDashboardSource
          Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
          Implements GarroTix.Utility.Documents.ISavableDocument

          Public Overrides Sub AddAllPanelstoStaticGenerator()
                ' These guards return before the active source is saved, so a missing or empty
                ' dashboard leaves mvarCurrentPanelSource untouched.
                If Me.MainPanelGroup Is Nothing Then Return
                If Me.MainPanelGroup.SmartPanelGroups Is Nothing Then Return
                If Me.MainPanelGroup.SmartPanelGroups.Count <= 0 Then Return

                Dim myGroup As GarroTix.Controls.SmartPanel.SmartPanelViewer
                Dim myPanel As GarroTix.Controls.SmartPanel.SmartPanel
                ' Each report is filled from the dashboard's table source, the current panel's: each
                ' panel is made current while its report is made, and the active one is put back.
                Dim myActivePanelSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource = mvarCurrentPanelSource
                Try
                      ' An exception raised while walking the groups ends the whole walk, but
                      ' control still reaches the restore after the outer Try.
                      For Each myGroup In Me.MainPanelGroup.SmartPanelGroups
                            ' A group with zero panels is skipped without touching its panel list.
                            If myGroup.SmartPanels.Count > 0 Then
                                  For Each myPanel In myGroup.SmartPanels
                                        ' Only the first control of a panel is examined, so a data
                                        ' source placed at any other index is never reported.
                                        If myPanel.Controls.Count > 0 Then
                                              ' GetType equality matches the exact type only, so a
                                              ' control of a class derived from
                                              ' CubePlayerDashboardDataSource does not qualify
                                              ' here.
                                              If myPanel.Controls(0).GetType = GetType(GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource) Then
                                                    Dim myDataSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource

                                                    myDataSource = CType(myPanel.Controls(0), GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerDashboardDataSource)
                                                    If Not myDataSource.QueryDashBoardPanel Is Nothing Then

                                                          ' Inner Try makes one panel's failure skip only that
                                                          ' panel. Each Exit Try jumps past
                                                          ' AddtoStaticReportGenerator to the next panel.
                                                          Try
                                                                If myDataSource.CubePlayerResultsTableSource Is Nothing Then Exit Try
                                                                If myDataSource.CubePlayerResultsTableSource.QueryTableResult Is Nothing Then Exit Try
                                                                If myDataSource.CubePlayerResultsTableSource.QueryTableResult.CellSet Is Nothing Then Exit Try
                                                                ' A result is accepted only with one or two axes: a
                                                                ' cell set with zero axes is rejected here, and one
                                                                ' with three is rejected on the next line.
                                                                If myDataSource.CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count = 0 Then Exit Try
                                                                If myDataSource.CubePlayerResultsTableSource.QueryTableResult.CellSet.Axes.Count > 2 Then Exit Try
                                                                ' The field is set before the call so that the
                                                                ' report generator reads this panel as current. If
                                                                ' the call throws, the field keeps this panel until
                                                                ' the restore below.
                                                                mvarCurrentPanelSource = myDataSource
                                                                AddtoStaticReportGenerator(myDataSource)
                                                          Catch ex As Exception

                                                          End Try

                                                    End If
                                              End If
                                        End If
                                  Next
                            End If

                      Next


                Catch ex As Exception

                End Try
                ' The restore sits after both Try blocks, so it runs whether the loop finished or
                ' stopped at an exception.
                mvarCurrentPanelSource = myActivePanelSource

          End Sub


    End Class
End Namespace
