''' <summary>
''' Settings panel of an ABC simulation: the number of segments (A to C up to A to F) and, per
''' segment, its share of the members and of the measure, in whole percents. It starts from the
''' parameter's saved simulation. Apply is enabled only while both visible columns total 100, and
''' raises PropertyChanged with Run and the simulation those values describe.
''' </summary>
Public Class ABCAnalysisSimulationSource
    Inherits UserControl

    Public Enum PropertyEnum
        Run
        Refresh
    End Enum

    Public Delegate Sub PropertyChangeHandler(ByVal MySender As ABCAnalysisSimulationSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    Public Event PropertyChanged As PropertyChangeHandler

    ''' <summary>
    ''' Read by the host's grids; kept here so all of them share one format.
    ''' </summary>
    Public MeasureFormat As String = ""

    Private mvarABCAnalysisParameter As ABCAnalysisParameter
    Private mvarABCAnalysisSimulation As New ABCAnalysisSimulation
    Private mvarLoading As Boolean = True

    Friend WithEvents cboSimulation As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Friend WithEvents ButtonApply As New Button
    Friend LabelSimulationType As New Label With {.AutoSize = True}
    Friend LabelMembers As New Label With {.AutoSize = True}
    Friend LabelContribution As New Label With {.AutoSize = True}
    Friend LabelTotal As New Label With {.AutoSize = True}
    Friend LabelTotalMembers As New Label With {.AutoSize = True}
    Friend LabelTotalContribution As New Label With {.AutoSize = True}
    Friend LabelSegments(5) As Label
    Friend NUDMembers(5) As NumericUpDown
    Friend NUDContribution(5) As NumericUpDown

    Public Sub New()
        cboSimulation.Items.AddRange(New Object() {"A B C", "A B C D", "A B C D E", "A B C D E F"})
        LabelSimulationType.Location = New Point(4, 6)
        cboSimulation.Location = New Point(110, 3)
        LabelMembers.Location = New Point(60, 32)
        LabelContribution.Location = New Point(150, 32)
        Controls.AddRange(New Control() {LabelSimulationType, cboSimulation, LabelMembers, LabelContribution})
        For myIndex As Integer = 0 To 5
            Dim myTop As Integer = 54 + myIndex * 26
            LabelSegments(myIndex) = New Label With {.AutoSize = True, .Location = New Point(4, myTop + 3)}
            NUDMembers(myIndex) = New NumericUpDown With {.Maximum = 100, .Width = 70, .Location = New Point(60, myTop)}
            NUDContribution(myIndex) = New NumericUpDown With {.Maximum = 100, .Width = 70, .Location = New Point(150, myTop)}
            AddHandler NUDMembers(myIndex).ValueChanged, AddressOf OnValueChanged
            AddHandler NUDContribution(myIndex).ValueChanged, AddressOf OnValueChanged
            Controls.AddRange(New Control() {LabelSegments(myIndex), NUDMembers(myIndex), NUDContribution(myIndex)})
        Next
        LabelTotal.Location = New Point(4, 214)
        LabelTotalMembers.Location = New Point(60, 214)
        LabelTotalContribution.Location = New Point(150, 214)
        ButtonApply.Location = New Point(150, 238)
        Controls.AddRange(New Control() {LabelTotal, LabelTotalMembers, LabelTotalContribution, ButtonApply})
        ' The plain ABC split until a parameter says otherwise: 5, 15 and 80% of the members hold
        ' 30, 50 and 20% of the measure.
        SetValues(SimulationType.Simulation_ABC, "A:5;B:15;C:80;", "A:30;B:50;C:20;")
        ResetLocalization()
    End Sub

    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        Me.New()
        mvarABCAnalysisParameter = MyABCAnalysisParameter
        If MyABCAnalysisParameter Is Nothing Then Exit Sub
        If MyABCAnalysisParameter.SimulationMembersXML = "" OrElse MyABCAnalysisParameter.SimulationContributionsXML = "" Then Exit Sub
        SetValues(MyABCAnalysisParameter.Simulation, MyABCAnalysisParameter.SimulationMembersXML, MyABCAnalysisParameter.SimulationContributionsXML)
    End Sub

    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            Return mvarABCAnalysisParameter
        End Get
    End Property

    ''' <summary>
    ''' The simulation shown: its type, and per segment the member share as SegmentNumber and the
    ''' measure share as SegmentContribution; segments past the type are zero.
    ''' </summary>
    Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
        Get
            Return mvarABCAnalysisSimulation
        End Get
    End Property

    Public ReadOnly Property Simulation() As SimulationType
        Get
            Return CType(System.Math.Max(0, cboSimulation.SelectedIndex), SimulationType)
        End Get
    End Property

    ''' <summary>
    ''' Shows a simulation type and its two "A:5;B:15;C:80;" lists; letters not listed are zero.
    ''' </summary>
    Public Sub SetValues(ByVal MySimulation As SimulationType, ByVal MyMembers As String, ByVal MyContributions As String)
        mvarLoading = True
        cboSimulation.SelectedIndex = CInt(MySimulation)
        For myIndex As Integer = 0 To 5
            NUDMembers(myIndex).Value = GetShare(MyMembers, myIndex)
            NUDContribution(myIndex).Value = GetShare(MyContributions, myIndex)
        Next
        mvarLoading = False
        UpdateSimulation()
    End Sub

    Private Shared Function GetShare(ByVal MyList As String, ByVal MyIndex As Integer) As Integer
        For Each myItem As String In MyList.Split(";"c)
            Dim myPair() As String = myItem.Split(":"c)
            If myPair.Length = 2 AndAlso myPair(0).Trim = Chr(Asc("A") + MyIndex) Then
                Dim myValue As Integer
                If Integer.TryParse(myPair(1).Trim, myValue) Then Return System.Math.Max(0, System.Math.Min(100, myValue))
            End If
        Next
        Return 0
    End Function

    Private Sub OnSimulationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSimulation.SelectedIndexChanged
        If mvarLoading Then Exit Sub
        UpdateSimulation()
    End Sub

    Private Sub OnValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        If mvarLoading Then Exit Sub
        UpdateSimulation()
    End Sub

    ''' <summary>
    ''' Shows the segments of the chosen type, totals both columns, enables Apply when both total
    ''' 100, and copies the shown values into the simulation.
    ''' </summary>
    Private Sub UpdateSimulation()
        Dim mySegments As Integer = CInt(Simulation) + 3
        Dim myMembersTotal As Integer = 0
        Dim myContributionTotal As Integer = 0
        Dim myMembers(5) As Integer
        Dim myContributions(5) As Integer
        For myIndex As Integer = 0 To 5
            Dim myVisible As Boolean = myIndex < mySegments
            LabelSegments(myIndex).Visible = myVisible
            NUDMembers(myIndex).Visible = myVisible
            NUDContribution(myIndex).Visible = myVisible
            If myVisible Then
                myMembers(myIndex) = CInt(NUDMembers(myIndex).Value)
                myContributions(myIndex) = CInt(NUDContribution(myIndex).Value)
                myMembersTotal += myMembers(myIndex)
                myContributionTotal += myContributions(myIndex)
            End If
        Next
        LabelTotalMembers.Text = myMembersTotal.ToString & " %"
        LabelTotalContribution.Text = myContributionTotal.ToString & " %"
        ButtonApply.Enabled = myMembersTotal = 100 AndAlso myContributionTotal = 100

        With mvarABCAnalysisSimulation
            .Simulation = Simulation
            .SegmentNumber_A = myMembers(0) : .SegmentContribution_A = myContributions(0)
            .SegmentNumber_B = myMembers(1) : .SegmentContribution_B = myContributions(1)
            .SegmentNumber_C = myMembers(2) : .SegmentContribution_C = myContributions(2)
            .SegmentNumber_D = myMembers(3) : .SegmentContribution_D = myContributions(3)
            .SegmentNumber_E = myMembers(4) : .SegmentContribution_E = myContributions(4)
            .SegmentNumber_F = myMembers(5) : .SegmentContribution_F = myContributions(5)
        End With
    End Sub

    Private Sub OnButtonApply(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonApply.Click
        Dim myData As Object = mvarABCAnalysisSimulation
        RaiseEvent PropertyChanged(Me, PropertyEnum.Run, myData)
    End Sub

    ''' <summary>
    ''' A missing resource leaves the remaining captions as they are.
    ''' </summary>
    Public Sub ResetLocalization()
        Try
            LabelSimulationType.Text = My.Resources.CubePlayerLocalization.ELEMENT_SIMULATION_TYPE
            LabelMembers.Text = My.Resources.CubePlayerLocalization.ELEMENT_MEMBERS
            LabelContribution.Text = My.Resources.CubePlayerLocalization.ELEMENT_CONTRIBUTION
            LabelTotal.Text = My.Resources.CubePlayerLocalization.ELEMENT_TOTAL
            ButtonApply.Text = My.Resources.CubePlayerLocalization.ELEMENT_APPLY
            LabelSegments(0).Text = My.Resources.CubePlayerLocalization.ELEMENT_A_SEGMENT
            LabelSegments(1).Text = My.Resources.CubePlayerLocalization.ELEMENT_B_SEGMENT
            LabelSegments(2).Text = My.Resources.CubePlayerLocalization.ELEMENT_C_SEGMENT
            LabelSegments(3).Text = My.Resources.CubePlayerLocalization.ELEMENT_D_SEGMENT
            LabelSegments(4).Text = My.Resources.CubePlayerLocalization.ELEMENT_E_SEGMENT
            LabelSegments(5).Text = My.Resources.CubePlayerLocalization.ELEMENT_F_SEGMENT
        Catch ex As Exception
        End Try
    End Sub

End Class
