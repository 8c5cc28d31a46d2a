' Hosts a C1Chart inside a header control and gives ABC-analysis charts a shared frame. The
' constructor builds the designer layout and empties the chart's series. Recalculate keeps the
' chart filling the panel rectangle that the base control computes. The properties expose the
' title text, header visibility and the last summary handed in. Both PrepareGraph overloads are
' empty here, so a derived control overrides the one matching its input and calls ClearGraph
' first.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports GarroTix.Common.Application
Imports GarroTix.Controls
Imports GarroTix.Controls.ControlBase

Partial Public Class ABCAnalysisGraph2DSource
    Inherits SuperHeaderControl

#Region " Variables and Initialization "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' GraphControl only exists once InitializeComponent has run, so the chart is emptied after
        ' it; ClearGraph itself returns early if the chart is missing.
        ClearGraph()

    End Sub

#End Region

#Region " Paint "

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)

        ' This method can run before the chart exists, so it does nothing until there is a chart
        ' to place.
        If (GraphControl Is Nothing) Then
            Exit Sub
        End If

        ' The chart's position and size are copied from the panel rectangle the base just
        ' recalculated, so the chart covers exactly the area below any header.
        Dim MyLocation As Point = New Point(MyBase.mvarPanelRect.Left, MyBase.mvarPanelRect.Top)
        Dim MySize As Size = New Size(MyBase.mvarPanelRect.Width, MyBase.mvarPanelRect.Height)

        GraphControl.Location = MyLocation
        GraphControl.Size = MySize
    End Sub

#End Region

#Region " Property "

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' An unchanged value skips the relayout, and the field is set before Recalculate
            ' because Recalculate reads the field.
            If mvarShowHeaders = Value Then Exit Property
            mvarShowHeaders = Value
            Recalculate(True)
        End Set
    End Property

    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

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

    ''' <summary>
    ''' The caption has no field of its own; it reads and writes the title label's text directly.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return Me.SHTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.SHTitle.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' This holds the summary from the last accepted PrepareGraph call and stays Nothing until one
    ''' succeeds.
    ''' </summary>
    Protected mvarABCAnalysisSummary As ABCAnalysisSummary
    Public Overridable ReadOnly Property ABCAnalysisSummary() As ABCAnalysisSummary
        Get
            Return mvarABCAnalysisSummary
        End Get
    End Property

    Public ReadOnly Property Graph2DControl() As C1Chart
        Get
            Return Me.GraphControl
        End Get
    End Property

#End Region

#Region " Methods "

    Friend Overridable Sub ClearGraph()
        If GraphControl Is Nothing Then Return

        ' Series are removed from both the first and the second chart group, so data on either
        ' axis group is cleared.
        GraphControl.ChartGroups(0).ChartData.SeriesList.Clear()
        GraphControl.ChartGroups(1).ChartData.SeriesList.Clear()
    End Sub

    Friend Overridable Sub PrepareGraph( _
        ByRef MyDataArray As Array, _
        ByRef MyABCAnalysisSummary As ABCAnalysisSummary)
    End Sub

    Friend Overridable Sub PrepareGraph( _
        ByRef MyLevel As ABCAnalysisLevel, _
        ByRef MyABCAnalysisSummary As ABCAnalysisSummary)
    End Sub

#End Region

End Class
