' Keeps the main window's status bar, ribbon settings and open query documents in step with the
' current visual style and with user actions. Skin setup walks every docked document and restyles
' the dimension browser tab of the query designer, MDX query and ABC analysis designer forms to
' match the style. Ribbon minimize and quick access toolbar position changes are written straight
' into CPConfiguration. Status text and progress flow through SetPanelStatus, which the connection
' helpers call in pairs: the Active helper shows a wait cursor and the OFF helper clears the panel
' and restores the cursor. Localized message boxes report failed connections and features this
' edition does not offer.
Imports System.Runtime.InteropServices

Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Security
Imports GarroTix.Orion
Imports GarroTix.WinForms
Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.CP3.Expressions
Imports GarroTix.OLAP.PivotScripts
Imports GarroTix.Controls.ControlBase

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.Controls
Imports GarroTix.Connectors.MSOlap80.Dialogs
Imports GarroTix.Connectors.MSOlap80.Helpers


Imports NUI = GarroTix.Connectors.MSOlap80.Controls.CubesPlayerNavigationUserInterface
Imports QD = GarroTix.Connectors.MSOlap80.Controls.FormQueryDesignerSource
Imports MDX = GarroTix.Connectors.MSOlap80.Controls.FormMDXQuerySource

Imports GarroTix.CubePlayer.CommonDefinitions
Imports GarroTix.CubePlayer.Viewer.Controls
Imports GarroTix.Connectors.MSOlap80.Config
Imports GarroTix.Connectors.MSOlap80.CPControlBase
Imports GarroTix.DockingManager
Imports GarroTix.Utility.Dialogs
Imports GarroTix.Utility.Documents

Imports System.ServiceProcess
Imports GarroTix.Utility
Imports SOP = GarroTix.Connectors.MSOlap80.Constants.StringsOLAPProfiler
Imports SOR = GarroTix.Connectors.MSOlap80.Constants.StringsOLAPReportBuilder

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormMain
    Inherits MainFormBase

#Region "Triggers"

    ''' <summary>
    ''' Applies the current visual style to every open document's dimension browser tab: Custom
    ''' gives a MetroVista header with white inactive tab text, Windows7 gives an Alternate header
    ''' with black text, and Office2007 gives an Office2007 header with black text. Any other style
    ''' leaves the tabs as they are.
    ''' </summary>
    Private Sub InitialiseSkinOnDockContents()

      ' Only the active document is checked here, yet the loop below then restyles all documents,
      ' so nothing is restyled while no document is active or the active form's Tag is Nothing.
      If DockingManager.ActiveDocument Is Nothing Then Return
      If DockingManager.ActiveDocument.DockHandler.Form.Tag Is Nothing Then Return

      Try

        ' An exception thrown partway through ends the loop with no message, so documents later in
        ' the list keep their old look.
        For Each dc As GarroTix.DockingManager.DockContent In DockingManager.Documents

          ' GetType Is compares exact runtime types, so a form derived from one of these three
          ' classes is not matched and keeps its old look.
          If dc.GetType Is GetType(FormQueryDesignerSource) Then


            ' Visualstyle is cast to the VisualStyle enum so its values can be matched against the
            ' three supported styles.
            Select Case CType(Visualstyle, VisualStyle)
              Case VisualStyle.Custom
                CType(dc, FormQueryDesignerSource).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.MetroVista
                CType(CType(dc, FormQueryDesignerSource).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.White
              Case VisualStyle.Windows7
                CType(dc, FormQueryDesignerSource).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.Alternate
                CType(CType(dc, FormQueryDesignerSource).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.Black
              Case VisualStyle.Office2007
                CType(dc, FormQueryDesignerSource).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.Office2007
                CType(CType(dc, FormQueryDesignerSource).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.Black
            End Select

          ElseIf dc.GetType Is GetType(FormMDXQuerySource) Then


            Select Case CType(Visualstyle, VisualStyle)
              Case VisualStyle.Custom
                CType(dc, FormMDXQuerySource).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.MetroVista
                CType(CType(dc, FormMDXQuerySource).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.White
              Case VisualStyle.Windows7
                CType(dc, FormMDXQuerySource).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.Alternate
                CType(CType(dc, FormMDXQuerySource).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.Black
              Case VisualStyle.Office2007
                CType(dc, FormMDXQuerySource).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.Office2007
                CType(CType(dc, FormMDXQuerySource).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.Black
            End Select

          ElseIf dc.GetType Is GetType(FormABCAnalysisDesigner) Then

            Select Case CType(Visualstyle, VisualStyle)
              Case VisualStyle.Custom
                CType(dc, FormABCAnalysisDesigner).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.MetroVista
                CType(CType(dc, FormABCAnalysisDesigner).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.White
              Case VisualStyle.Windows7
                CType(dc, FormABCAnalysisDesigner).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.Alternate
                CType(CType(dc, FormABCAnalysisDesigner).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.Black
              Case VisualStyle.Office2007
                CType(dc, FormABCAnalysisDesigner).TabDimensionBrowser.SuperHeaderType = SuperHeaderTypeEnum.Office2007
                CType(CType(dc, FormABCAnalysisDesigner).TabDimensionBrowser, GarroTix.Controls.ControlBase.SuperTabControl).TextInactiveColor = Color.Black
            End Select
          End If

        Next


      Catch ex As Exception

      End Try

    End Sub

#End Region

    ''' <summary>
    ''' Writes the ribbon's minimized state into CPConfiguration each time it changes. If that write
    ''' fails, the error is ignored.
    ''' </summary>
    Private Sub CPRibbon_MinimizedChanged(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles CPRibbon.MinimizedChanged

      Try
        CPConfiguration.RibbonMinimized = CPRibbon.Minimized
      Catch ex As Exception
        Return
      End Try

    End Sub

    Private Sub CPRibbonQAT_ItemAddRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPRibbonQAT.MouseEnter

      Try

      Catch ex As Exception
        Return
      End Try


    End Sub

    ''' <summary>
    ''' Writes whether the quick access toolbar sits below the ribbon into CPConfiguration each time
    ''' its position changes. A failure here is ignored.
    ''' </summary>
    Private Sub CPRibbonQAT_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CPRibbonQAT.PositionChanged

      Try
        CPConfiguration.QatBelowRibbon = CPRibbonQAT.BelowRibbon
      Catch ex As Exception
        Return
      End Try

    End Sub
    ''' <summary>
    ''' A text starting with "!" carries progress as "value;maximum;message". For example,
    ''' "!3;10;Loading" shows "Loading" with the bar at 3 on a 0 to 10 range. Any other text is
    ''' shown as it stands on a 0 to 100 range, with the bar at 50 while text is shown and at 0 when
    ''' the text is empty, which is also the default. Errors are passed to Orion.Utility.E.
    ''' </summary>
    Friend Sub SetPanelStatus(Optional ByVal MyText As String = "")

      Try

        If MyText.StartsWith("!") Then
          Dim CurrentMessage As String = MyText.Substring(1)
          ' Only the third part becomes the message, so anything after a further semicolon in the
          ' message is dropped.
          Dim MessageArr() As String = CurrentMessage.Split(";")
          Dim crrValue As Integer
          Dim crrMaximum As Integer
          crrValue = Convert.ToInt32(MessageArr(0))
          crrMaximum = Convert.ToInt32(MessageArr(1))
          CurrentMessage = MessageArr(2)

          SBPanelStatus.Text = CurrentMessage
          ' The value is raised to the current minimum before the range is reset. Maximum is then
          ' set before Value, so the new value is checked against the new range.
          If SBPanelProgressBar.Value < SBPanelProgressBar.Minimum Then SBPanelProgressBar.Value = SBPanelProgressBar.Minimum
          SBPanelProgressBar.Minimum = 0
          SBPanelProgressBar.Maximum = crrMaximum
          SBPanelProgressBar.Value = crrValue
        Else
          SBPanelStatus.Text = MyText
          SBPanelProgressBar.Minimum = 0
          SBPanelProgressBar.Maximum = 100
          If SBPanelStatus.Text = "" Then
            SBPanelProgressBar.Value = 0
          Else
            SBPanelProgressBar.Value = 50
          End If

        End If

        ' Forces an immediate repaint so the new text and bar appear at once, not at the next idle
        ' paint.
        CPStatusBar.Refresh()
      Catch ex As Exception
        Orion.Utility.E(ex)
      End Try

    End Sub

    ''' <summary>
    ''' Shows that a connection to the cube is being made; StatusBarSetPanelStatusOFF ends it.
    ''' </summary>
    Friend Sub StatusbarSetPanelStatusActive(ByVal MyServerName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String)
      ' The wait cursor stays until StatusBarSetPanelStatusOFF resets it. The format fills the
      ' resource's slots in the order cube, server, database.
      Me.Cursor = Cursors.WaitCursor
      SetPanelStatus(String.Format(My.Resources.CubePlayerLocalization.STATUS_CONNECTION_TO_CUBE, MyCubeName, MyServerName, MyDatabaseName))
    End Sub

    Friend Sub StatusBarSetPanelStatusOFF()
      ' An empty string clears the text and drops the progress bar to 0 through the plain-text
      ' branch of SetPanelStatus.
      SetPanelStatus("")
      Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the value of the cell under the mouse.
    ''' </summary>
    Friend Sub StatusbarSetCellValues(ByVal MyValue As String, ByVal MyRow As String, ByVal MyColumn As String)
      SBPanelValue.Text = MyValue
    End Sub

    Friend Sub ErrorCanNotConnect(ByVal MyServerName As String, ByVal MyDatabaseName As String, ByVal MyCubeName As String)
      ' The cube, server and database names fill format slots 0, 1 and 2 of the localized message.
      MessageBox.Show(String.Format(My.Resources.CubePlayerLocalization.MESSAGE_CUBE_NOT_CONNECTED, MyCubeName, MyServerName, MyDatabaseName), "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Tells the user that this edition does not offer the named feature.
    ''' </summary>
    Friend Sub EditionRestrictionMessasge(ByVal MyFeature As String)
      ' The feature name is added in parentheses after the localized restriction text.
      MessageBox.Show(My.Resources.CubePlayerLocalization.Z00060_LICENCE_RESTRICTION & " (" & MyFeature & ")", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Friend Sub InitialiseGeneralToolbar()
    End Sub

    Friend Sub InitialiseApplicationToolbar()
    End Sub
End Class
End Namespace
