Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.ComponentModel
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.CubePlayer.Viewer

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm
    Friend WithEvents RTBParameter As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLParameters As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator3 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RMParameters As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents CPStatusbar As C1.Win.C1Ribbon.C1StatusBar
    Friend WithEvents SBPanelProgressBar As C1.Win.C1Ribbon.RibbonProgressBar
    Friend WithEvents RibbonSeparator5 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator6 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator7 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator8 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RLStdDev As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator4 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RLReferenceValue As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents TabLeft As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents TabMain As GarroTix.Controls.ControlBase.SuperTabStandard
    Friend WithEvents SuperTabPage2 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage3 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage4 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GBAvailableStyles As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents CydalioCaptionBar1 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Protected Friend WithEvents GridQueryResults As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ChartControl3D As C1.Win.C1Chart3D.C1Chart3D
    Friend WithEvents RTGParameters As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBReferenceColor As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLReferenceColor As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator211 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RCPReferenceColor As C1.Win.C1Ribbon.RibbonColorPicker
    Protected Friend WithEvents GridRange As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents RGOptions As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBCheckAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBUncheckAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator9 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RBRun As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SuperTabPage1 As GarroTix.Controls.ControlBase.SuperTabPage
    Protected WithEvents MainPanelGroup As GarroTix.Controls.SmartPanel.SmartPanelGrouper
    Friend WithEvents SPVTable As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPVGraph As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPTable As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents CydalioCaptionBar2 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents SPGraph As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents CydalioCaptionBar3 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Protected Friend WithEvents GridRangeAnalysis As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents Graph2DRangeAnalysis As C1.Win.C1Chart.C1Chart
    Friend WithEvents SuperTabPage5 As GarroTix.Controls.ControlBase.SuperTabPage
    Protected Friend WithEvents Graph2DRange As C1.Win.C1Chart.C1Chart
    Friend WithEvents RGRangeGraph As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RibbonToggleGroup11 As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBGraph2DBarX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBGraph2DLineX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBGraph2DAreaX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RGExport As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBExportExcel As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SBPanelStatus As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator10 As C1.Win.C1Ribbon.RibbonSeparator

#Region " Constructors "

    Public Sub New(ByRef MyQueryTableSource As CubePlayerStaticReportTableSource)
        MyBase.New()
        Dim sH As System.Drawing.Rectangle
        Dim TmpException As Exception
        Dim TmpSize As System.Drawing.Size
        Dim TmpLocation As System.Drawing.Point

        'This call is required by the Windows Form Designer.
        mvarFirstPass = True
        InitializeComponent()

        Try
            Me.StartPosition = FormStartPosition.CenterScreen
            sH = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
            Me.Size = New Size(sH.Width - 100, sH.Height - 100)
            Me.Location = New Point(50, 50)
        Catch ex As Exception
            TmpException = ex
        End Try

        mvarQueryTableStaticSource = MyQueryTableSource

        mvarFirstPass = False

        mvarPrepare = True
        mvarReferenceValue = 0


        TabMain.SelectedPageIndex = 0
        TabLeft.SelectedPageIndex = TabLeft.SuperTabPages.Count - 1

        Me.Icon = FormMain.MainForm.Icon

        Try
            RBRun.LargeImage = FormMain.MainForm.ImageList32.Images(9)
            RBRun.SmallImage = FormMain.MainForm.ImageList16.Images(106)

            RBExportExcel.LargeImage = FormMain.MainForm.ImageList32.Images(30)
            RBExportExcel.SmallImage = FormMain.MainForm.ImageList16.Images(115)
        Catch ex As Exception
            Dim tmpexception2 As Exception = ex
        End Try


        mvarChart3DTooltips = New GarroTix.Common.Tooltips(ChartControl3D.Handle.ToInt32, "", True, 1000, True, Drawing.Color.LightYellow, Drawing.Color.Black)

        ResetLocalization()

    End Sub

#End Region

    Public ReadOnly Property FixedRowCount() As Integer
        Get
            Return mvarFixedRowCount
        End Get
    End Property

    Public ReadOnly Property FixedColumnCount() As Integer
        Get
            Return mvarFixedColumnCount
        End Get
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            Return mvarRowCount
        End Get
    End Property

    Public ReadOnly Property ColumnCount() As Integer
        Get
            Return mvarColumnCount
        End Get
    End Property
    Public ReadOnly Property QueryTableResult() As QueryStaticResult
        Get
            Return mvarQueryTableStaticSource.QueryStaticResult
        End Get
    End Property

    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerStaticReportTableSource
        Get
            Return mvarQueryTableStaticSource
        End Get
    End Property

    Public ReadOnly Property StaticDistributionMeasure() As StaticDistributionMeasure
        Get
            If RMSelectedMeasure.Tag Is Nothing Then
                Return Nothing
            Else
                If RMSelectedMeasure.Tag.GetType IsNot GetType(StaticDistributionMeasure) Then
                    Return Nothing
                Else
                    Return RMSelectedMeasure.Tag
                End If
            End If
        End Get
    End Property

End Class
End Namespace
