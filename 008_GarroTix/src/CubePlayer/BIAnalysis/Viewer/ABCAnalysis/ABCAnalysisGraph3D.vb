' Hosts a 3D chart control and keeps it filling the panel rectangle that the base layout computes,
' while exposing display flags, a caption bound to the title label and the chart itself. Setting
' ShowHeaders reruns Recalculate so the chart is moved and resized, while ShowMenu and ShowToolTip
' only store their flags and trigger no layout.
Option Explicit On 

Imports System.Windows.Forms

Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1Chart3D

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class ABCAnalysisGraph3D

#Region "Public Methods"

        Public Sub New()

            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
            ' The base layout is given the stored mvarShowHeaders value, so the header state set
            ' through ShowHeaders decides the panel rectangle used below.
            MyBase.Recalculate(mvarShowHeaders)

            ' Without a chart there is nothing to position, so the base layout still runs but the
            ' sizing steps are skipped.
            If ChartControl3D Is Nothing Then Exit Sub

            Dim myLocation As New Point(mvarPanelRect.Left, mvarPanelRect.Top)
            Dim mySize As New Size(mvarPanelRect.Width, mvarPanelRect.Height)

            ChartControl3D.Location = myLocation
            ChartControl3D.Size = mySize
        End Sub

        Public Overridable Property ShowHeaders() As Boolean
            Get
                Return mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                ' Returning on an unchanged value avoids a needless relayout.
                If mvarShowHeaders = Value Then Exit Property
                mvarShowHeaders = Value
                Recalculate()
            End Set
        End Property

        Public Overridable Property ShowMenu() As Boolean
            Get
                Return mvarShowMenu
            End Get
            Set(ByVal Value As Boolean)
                mvarShowMenu = Value
            End Set
        End Property

        Public Overridable Property ShowToolTip() As Boolean
            Get
                Return mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                mvarShowTooltip = Value
            End Set
        End Property

        Public Overridable Property Caption() As String
            Get
                Caption = SHTitle.Text
            End Get
            Set(ByVal Value As String)
                SHTitle.Text = Value
            End Set
        End Property

        Public ReadOnly Property Chart3D() As C1.Win.C1Chart3D.C1Chart3D
            Get
                Chart3D = ChartControl3D
            End Get
        End Property

#End Region

#Region "Private Variables"

        Protected mvarShowHeaders As Boolean
        Protected mvarShowTooltip As Boolean
        Protected mvarShowMenu As Boolean

#End Region

    End Class

End Namespace
