' Routes four View and Table menu commands of the main form to whichever docked query document is
' active: the 2D graph settings panel, the filter panel, changing table axes and defining
' exceptions. Each handler needs an active document whose hosting form has a non-Nothing Tag. It
' then picks a branch by matching that form's full type name against fixed strings, so a derived
' or unlisted form type gets no branch. The graph and filter handlers read state out of the
' document and push it into the shared docking panels DCQuerySettingsGraph2DExplorer and
' DCFilterExplorer through InitialiseControlState. The axis and exception handlers call the
' document's own method with a Nothing sender instead.
#Region "Namespace Imports"

Imports System
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Windows.Forms

Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Chart
Imports C1.C1Excel
Imports C1.Win.C1Input

Imports GarroTix.Adomd.Constants


Imports GarroTix.CommonDefinitions
Imports GarroTix.CommonDefinitions.Constants
Imports GarroTix.CommonDefinitions.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryParameter
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ServerSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FunctionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ParserSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContextSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Repository

Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Forms.MSOlap80.AdomdQueryDesigner
Imports GarroTix.Forms.MSOlap80.AdomdCubeBrowser
Imports GarroTix.Forms.MSOlap80.AdomdKPIDesigner
Imports GarroTix.Forms.MSOlap80.AdomdQueryResults
Imports GarroTix.Forms.MSOlap80.AdomdCubePlayer
Imports GarroTix.Forms.MSOlap80.AdomdQueryPreview
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Forms.MSOlap80.CpExpressions

Imports GarroTix.DockingManager
Imports GarroTix.DockingManager.TabStrip
Imports GarroTix.FileLibrary
Imports GarroTix.Orion
Imports GarroTix.Orion.Applications
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Functionalities
Imports GarroTix.ReportingServices
Imports GarroTix.Utility.Documents
Imports GarroTix.Utility.Messaging
Imports GarroTix.WinForms.Dialogs
Imports C1.Win.C1Chart3D

#End Region 'Namespace Imports

Namespace GarroTix.CubePlayer.Viewer
	Partial Public Class FormMain
		Inherits GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase

#Region "Partial Public Declarations"

#End Region 'Partial Public Declarations

#Region "Private methods"

#Region "Private Shared Methods"

#End Region 'Private Shared Methods

#Region "Menu Items"

#Region "Menu Item Click Handlers"

#Region "Menu Item Click Handlers View"

  ''' <summary>
  ''' Refreshes the graph settings panel from the active document without ever revealing it. It is
  ''' not wired to a menu event, and unlike OnMenuViewGraph2DSettings it never clears IsHidden and
  ''' never calls Show. A hidden panel stays hidden and is initialised with the hide flag True; a
  ''' visible one is initialised with False.
  ''' </summary>
  Private Sub OnMenuViewGraph2DSettings_NoClick(ByVal sender As Object, ByVal e As System.EventArgs)

    ' Holds the graph source only for the dashboard, designer and results documents; these
    ' branches fall through to the shared tail after the inner Select. The static report branches
    ' use their own local and exit early.
    Dim oTCPGR2DS As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource = Nothing

    ' Select Case True tests the cases in order and stops at the first True one. The Tag test
    ' therefore runs only once ActiveDocument is known to be non-Nothing, so the property chain
    ' cannot be reached on a missing document.
    Select Case True
      Case DockingManager.ActiveDocument Is Nothing
        Exit Sub
      Case DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing
        Exit Sub
      Case Else
        ' The match is on the exact full type name string. A renamed or subclassed document form
        ' matches no case, leaves oTCPGR2DS Nothing and ends at the Nothing check after the
        ' Select.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
          Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPGR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource

          Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
            ' Converts the designer's graph source to the type oTCPGR2DS holds before both the
            ' Nothing test and the assignment.
            If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource) Is Nothing Then oTCPGR2DS = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource)

          Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPGR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsGraph2DSource

          Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
            ' Static report documents expose a static report graph source rather than a results
            ' graph source, so this branch keeps its own variable and finishes the work itself
            ' instead of using the shared tail.
            Dim oTCPSR2DS As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource = Nothing

            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPSR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource

            ' Any exception while initialising the panel for a static report is caught and
            ' dropped, so the menu action simply does nothing. The shared tail for the other
            ' document types has no such Try, so its exceptions reach the caller.
            Try
              If oTCPSR2DS Is Nothing Then Exit Sub

              If Not DCQuerySettingsGraph2DExplorer Is Nothing Then
                Dim _iHide As Boolean = True

                ' On a hidden panel IsHidden is assigned True again, so it stays hidden and _iHide
                ' stays True. Only a visible panel leads to _iHide being False.
                If DCQuerySettingsGraph2DExplorer.IsHidden Then
                  DCQuerySettingsGraph2DExplorer.IsHidden = True
                Else
                  _iHide = False
                End If

                ' Both static report and results graph sources are passed as IQueryGraph2DStyle,
                ' so the panel works with either through one interface. CType throws
                ' InvalidCastException if the object does not implement it, and inside this Try
                ' that exception is silently swallowed.
                DCQuerySettingsGraph2DExplorer.InitialiseControlState(CType(oTCPSR2DS, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle), _iHide)
              End If
            Catch ex As Exception

            End Try

            ' Leaves before the shared tail, which would otherwise find oTCPGR2DS still Nothing.
            Exit Sub

          Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
            Dim oTCPSR2DS As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource = Nothing

            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPSR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource

            Try
              If oTCPSR2DS Is Nothing Then Exit Sub

              If Not DCQuerySettingsGraph2DExplorer Is Nothing Then
                Dim _iHide As Boolean = True

                If DCQuerySettingsGraph2DExplorer.IsHidden Then
                  DCQuerySettingsGraph2DExplorer.IsHidden = True
                Else
                  _iHide = False
                End If

                DCQuerySettingsGraph2DExplorer.InitialiseControlState(CType(oTCPSR2DS, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle), _iHide)
              End If
            Catch ex As Exception

            End Try

            Exit Sub
        End Select

        ' Reached only by the dashboard, designer and results branches, or by an unmatched type
        ' name. For an unmatched name oTCPGR2DS is still Nothing and the handler ends here.
        If oTCPGR2DS Is Nothing Then Exit Sub

        If Not DCQuerySettingsGraph2DExplorer Is Nothing Then
          Dim _iHide As Boolean = True

          If DCQuerySettingsGraph2DExplorer.IsHidden Then
            DCQuerySettingsGraph2DExplorer.IsHidden = True
          Else
            _iHide = False
          End If

          ' Same hand-off as in the static report branches, but outside any Try, so a failure
          ' inside InitialiseControlState propagates.
          DCQuerySettingsGraph2DExplorer.InitialiseControlState(CType(oTCPGR2DS, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle), _iHide)
        End If
    End Select

  End Sub

  ''' <summary>
  ''' Menu version of the graph settings command: it makes the panel visible and loads it with the
  ''' active document's graph style. Trace: panel hidden and clicked from the menu (sender set)
  ''' gives IsHidden False, then Show, then InitialiseControlState(style, True). Panel already
  ''' visible gives Show, then InitialiseControlState(style, False). A call with a Nothing sender on
  ''' a hidden panel clears IsHidden but skips Show.
  ''' </summary>
  Private Sub OnMenuViewGraph2DSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuGraph2DSettings.Click

    Dim oTCPGR2DS As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource = Nothing

    ' Same ordered guard as the NoClick variant: ActiveDocument is checked before its form's Tag
    ' is dereferenced.
    Select Case True
      Case DockingManager.ActiveDocument Is Nothing
        Exit Sub
      Case DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing
        Exit Sub
      Case Else
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
          Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPGR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsGraph2DSource

          Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
            If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource) Is Nothing Then oTCPGR2DS = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsGraph2DSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsGraph2DSource)

          Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPGR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsGraph2DSource

          Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
            ' Static reports again use their own source type and end inside this branch; see the
            ' NoClick variant for the shared layout.
            Dim oTCPSR2DS As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource = Nothing

            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPSR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).CubePlayerResultsGraph2DSource

            Try
              If oTCPSR2DS Is Nothing Then Exit Sub

              If Not DCQuerySettingsGraph2DExplorer Is Nothing Then
                Dim _iHide As Boolean = True

                ' Here the hidden panel is revealed. _iHide keeps True to tell the panel it was
                ' hidden before this call.
                If DCQuerySettingsGraph2DExplorer.IsHidden Then
                  DCQuerySettingsGraph2DExplorer.IsHidden = False
                Else
                  _iHide = False
                End If

                ' Show is tied to a real sender. A programmatic call with Nothing only clears
                ' IsHidden and reinitialises the panel.
                If Not sender Is Nothing Then
                  DCQuerySettingsGraph2DExplorer.Show()
                End If

                ' Initialisation runs after the panel has been unhidden and shown, so the panel
                ' receives the style while already visible.
                DCQuerySettingsGraph2DExplorer.InitialiseControlState(CType(oTCPSR2DS, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle), _iHide)
              End If
            Catch ex As Exception

            End Try

            ' Skips the shared tail, which handles only the results graph source type.
            Exit Sub

          Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
            Dim oTCPSR2DS As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportGraph2DSource = Nothing

            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource Is Nothing Then oTCPSR2DS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).CubePlayerResultsGraph2DSource

            Try
              If oTCPSR2DS Is Nothing Then Exit Sub

              If Not DCQuerySettingsGraph2DExplorer Is Nothing Then
                Dim _iHide As Boolean = True

                If DCQuerySettingsGraph2DExplorer.IsHidden Then
                  DCQuerySettingsGraph2DExplorer.IsHidden = False
                Else
                  _iHide = False
                End If

                If Not sender Is Nothing Then
                  DCQuerySettingsGraph2DExplorer.Show()
                End If

                DCQuerySettingsGraph2DExplorer.InitialiseControlState(CType(oTCPSR2DS, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle), _iHide)
              End If
            Catch ex As Exception

            End Try

            Exit Sub
        End Select

        ' A document type that matched no case, or one without a graph source, ends here without
        ' touching the panel.
        If oTCPGR2DS Is Nothing Then Exit Sub

        If Not DCQuerySettingsGraph2DExplorer Is Nothing Then
          Dim _iHide As Boolean = True

          If DCQuerySettingsGraph2DExplorer.IsHidden Then
            ' The order matches the static report branches: unhide, optionally Show, then
            ' initialise with the earlier hidden state.
            DCQuerySettingsGraph2DExplorer.IsHidden = False
          Else
            _iHide = False
          End If

          If Not sender Is Nothing Then
            DCQuerySettingsGraph2DExplorer.Show()
          End If

          ' This final call is the only place the dashboard, designer and results documents hand
          ' their graph style to the panel.
          DCQuerySettingsGraph2DExplorer.InitialiseControlState(CType(oTCPGR2DS, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle), _iHide)
        End If
    End Select

  End Sub

#End Region 'Menu Item Click Handlers View

#Region "Menu Item Click Handlers Table"

  ''' <summary>
  ''' Gathers the active table's cell set, cube, WITH clause and WHERE clause, then opens the filter
  ''' panel with them. Static report and print documents match no case, so iCS stays Nothing and the
  ''' handler ends at the cell set check. It is Friend and has no Handles clause, so the
  ''' Nothing-sender path, which skips Show, is open to callers inside the assembly.
  ''' </summary>
  Friend Sub OnMenuShowFilters(ByVal sender As Object, ByVal e As System.EventArgs)

    Select Case True
      Case DockingManager.ActiveDocument Is Nothing
        Exit Sub
      Case DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing
        Exit Sub
      Case Else
        ' aAs receives the WITH clause and sWC the WHERE clause. Both start as empty strings so
        ' the panel gets strings even if no branch fills them.
        Dim aAs As String = ""
        Dim sWC As String = ""
        Dim iCS As Microsoft.AnalysisServices.AdomdClient.CellSet = Nothing
        Dim iAS As Microsoft.AnalysisServices.AdomdClient.Axis = Nothing
        Dim oC As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing

        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
          Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
            ' The test reads the table source's CellSet, but this branch takes the cell set from
            ' QueryTableResult. An exception inside the Try is shown and ends the handler, so the
            ' filter panel is never filled from a partial read.
            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.CellSet Is Nothing Then
              Try
                iCS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.QueryTableResult.CellSet
                oC = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.QueryTableResult.SelectedCube
                aAs = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.QueryTableResult.WithClause
                sWC = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.QueryTableResult.WhereClause

                ' The filter tab flag is set only after all four reads succeed.
                CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).CubePlayerResultsTableSource.IsFilterTabVisibleCPTRS = True
              Catch ex As Exception
                MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
              End Try
            End If

          Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
            ' Unlike the dashboard branch, the designer and results branches read CellSet directly
            ' and run without a Try, so an exception from QueryTableResult here propagates out of
            ' the handler.
            If Not CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).CellSet Is Nothing Then
              iCS = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).CellSet
              oC = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).QueryTableResult.SelectedCube
              aAs = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).QueryTableResult.WithClause
              sWC = CType(CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).QueryTableResult.WhereClause

              ' The filter tab flag is set as soon as the reads succeed, even if the cube later
              ' proves Nothing and the handler exits before opening the panel.
              CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).CubePlayerResultsTableSource.IsFilterTabVisibleCPTRS = True
            End If

          Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
            If Not CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.CellSet Is Nothing Then
              iCS = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.CellSet
              oC = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.QueryTableResult.SelectedCube
              aAs = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.QueryTableResult.WithClause
              sWC = CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.QueryTableResult.WhereClause

              CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).CubePlayerResultsTableSource.IsFilterTabVisibleCPTRS = True
            End If
        End Select

        ' Both a cell set and a cube are required; without either the filter panel is left
        ' untouched.
        If iCS Is Nothing Then Exit Sub
        If oC Is Nothing Then Exit Sub

        ' FilterAxis is the ADOMD.NET cell set's slicer axis; it can be Nothing when the query has
        ' no WHERE slicer.
        If Not iCS.FilterAxis Is Nothing Then
          iAS = iCS.FilterAxis
        End If

        ' A missing filter axis only produces an informational message; execution continues and
        ' the panel is still initialised, with iAS Nothing.
        If iAS Is Nothing Then
          ' The long message, quoting the WHERE clause, is chosen only when
          ' ActiveCubePlayerResultsTableSource and its QueryTableResult both exist and the WHERE
          ' clause is non-empty. This reads the main form's active table source, not the
          ' per-document source used above.
          If Not (Me.ActiveCubePlayerResultsTableSource Is Nothing OrElse CType(Me.ActiveCubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).QueryTableResult Is Nothing OrElse CType(CType(Me.ActiveCubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult).WhereClause = "") Then
            MessageBox.Show(String.Concat(My.Resources.CubePlayerLocalization.Z00104_FILTER_AXIS_1, ",", ControlChars.NewLine, My.Resources.CubePlayerLocalization.Z00104_FILTER_AXIS_2, ":", ControlChars.NewLine, ControlChars.NewLine, CType(CType(Me.ActiveCubePlayerResultsTableSource, GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource).QueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult).WhereClause), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
          Else
            ' Fallback message when there is no active table source, no result, or an empty WHERE
            ' clause.
            MessageBox.Show(String.Concat(My.Resources.CubePlayerLocalization.Z00104_FILTER_AXIS, "."), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
          End If
        End If

        If Not Me.DCFilterExplorer Is Nothing Then
          ' The filter panel is unhidden first, so a call with a Nothing sender still makes it
          ' visible, but only a real sender triggers Show.
          If DCFilterExplorer.IsHidden Then DCFilterExplorer.IsHidden = False
          If Not sender Is Nothing Then DCFilterExplorer.Show()
          ' The panel receives the filter axis, which may be Nothing, together with the cube and
          ' the WITH and WHERE text it needs to rebuild the filter view.
          DCFilterExplorer.InitialiseControlState(iAS, oC, aAs, sWC)
        End If
    End Select

  End Sub

  ''' <summary>
  ''' Forwards the Change Axis menu click to the active document's own OnTableChangeAxes, passing a
  ''' Nothing sender and EventArgs.Empty instead of the menu's arguments.
  ''' </summary>
  Private Sub OnMenuTableChangeAxis(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuTableChangeAxis.Click

    Select Case True
      Case DockingManager.ActiveDocument Is Nothing
        Exit Sub
      Case DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing
        Exit Sub
      Case Else
        ' The same fixed type-name dispatch as the other handlers; the static report forms are
        ' included here because they expose OnTableChangeAxes.
        Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
          Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
            CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).OnTableChangeAxes(Nothing, System.EventArgs.Empty)

          Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
            CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).OnTableChangeAxes(Nothing, System.EventArgs.Empty)

          ' VB Select Case does not fall through, so a print document matches this empty case and
          ' nothing happens; it does not continue into the results branch below.
          Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
          Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
            CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).OnTableChangeAxes(Nothing, System.EventArgs.Empty)

          Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
            CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).OnTableChangeAxes(Nothing, System.EventArgs.Empty)

          Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
            CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).OnTableChangeAxes(Nothing, System.EventArgs.Empty)
        End Select
    End Select

  End Sub

  ''' <summary>
  ''' Forwards the Exceptions ribbon click to the active document's OnTableExceptions, then returns
  ''' focus via MainForm.FocusEnsure. The drill-through form appears only in this dispatch.
  ''' </summary>
  Private Sub OnMenuTableDefineExceptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBAnalysisExceptions.Click
    ' The guards use early Return instead of Select Case True, with the same order: document
    ' first, then its form's Tag.
    If DockingManager.ActiveDocument Is Nothing Then
      Return
    End If

    If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then
      Return
    End If

    Select Case Me.DockingManager.ActiveDocument.DockHandler.Form.GetType.FullName
      Case "GarroTix.CubePlayer.Viewer.FormQueryDashboardSource"
        CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDashboardSource).OnTableExceptions(Nothing, System.EventArgs.Empty)

      Case "GarroTix.CubePlayer.Viewer.FormQueryDesignerSource"
        CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDesignerSource).OnTableExceptions(Nothing, System.EventArgs.Empty)

      ' Empty case: a print document does nothing here, since Select Case branches do not fall
      ' through.
      Case "GarroTix.CubePlayer.Viewer.FormQueryPrintSource"
      Case "GarroTix.CubePlayer.Viewer.FormQueryResultsSource"
        CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryResultsSource).OnTableExceptions(Nothing, System.EventArgs.Empty)

      Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource"
        CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportSingleSource).OnTableExceptions(Nothing, System.EventArgs.Empty)

      Case "GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource"
        CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryStaticReportMultiSource).OnTableExceptions(Nothing, System.EventArgs.Empty)

      Case "GarroTix.CubePlayer.Viewer.FormQueryDrillThrough"
        CType(Me.DockingManager.ActiveDocument, GarroTix.CubePlayer.Viewer.FormQueryDrillThrough).OnTableExceptions(Nothing, System.EventArgs.Empty)
    End Select
    ' Runs after every branch, including an unmatched type name; only the two early Returns above
    ' skip it.
    MainForm.FocusEnsure()
  End Sub

#End Region 'Menu Item Click Handlers Table

#End Region 'Menu Item Click Handlers

#End Region 'Menu Items

#End Region 'Private methods

End Class
End Namespace
