' Hosts the business-analysis explorer as a dockable panel with one tab page, whose tab strip and
' tool band are hidden. The main form drives it through InitialiseControlState, NewABCAnalysis and
' ResetLocalization, and both the new-analysis label and NewABCAnalysis hand off to the embedded
' ABCAnalysisExplorer.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormAnalysisExplorer
    Inherits DockingManager.DockContent
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add your initialization code after the call to InitializeComponent().
        Me.TabMain.HideTabs = True
        Me.TabMain.SelectedPageIndex = 0
        Me.ToolBandControl.Visible = False

    End Sub
    Friend Sub InitialiseControlState()

        Me.ABCAnalysisExplorer.InitialiseControlState()

        ' The tab image is set only when the main form's ImageList16 exists and holds images;
        ' otherwise the tab keeps its current images.
        If FormMain.MainForm.ImageList16 IsNot Nothing AndAlso FormMain.MainForm.ImageList16.Images.Count > 0 Then
            Me.TabMain.ImageList = FormMain.MainForm.ImageList16
            Me.STPABC.ImageIndex = 163
        End If

    End Sub
    Friend Sub NewABCAnalysis()
        Me.ABCAnalysisExplorer.NewAnalysis()
    End Sub
    Friend Sub ResetLocalization()
        Try
            ' The window caption and the docking tab caption get the same resource string.
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_BUSINESS_ANALYSIS
            Me.TabText = My.Resources.CubePlayerLocalization.ELEMENT_BUSINESS_ANALYSIS
        Catch ex As System.Exception
            'do nothing
        End Try
    End Sub

    Private Sub OnLabelNewABCAnalysis(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelNewABCAnalysis.Click
        Me.ABCAnalysisExplorer.NewAnalysis()
    End Sub

    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            Try
                ' The help topic opens in the main form's selected language, and any failure to
                ' show it is ignored.
                Global.GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, Global.GarroTix.Connectors.MSOlap80.Constants.HTMLHelp.Mappings.HELP_ABC_ANALYSIS_BUSINESS_ANALYSIS_EXPLORER, FormMain.MainForm.SelectedLanguage)
            Catch ex As Exception
                'do nothing
            End Try
        End If
    End Sub

End Class
End Namespace
