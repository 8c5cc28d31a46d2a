' Lets a user set up an ABC analysis simulation with three to six segments (A to C up to A to F),
' entering a members percentage and a contribution percentage for each segment in numeric fields.
' The combo box picks the segment count; its handler shows or hides the D to F fields and updates
' LastSimulation, which recomputes the totals. Each field change reruns UpdateButtonStatus, which
' enables Apply only when both totals are exactly 100. The Friend InitialiseControlState must be
' called with a measure to load its stored simulation and create the working simulation object.
' Apply then copies the fields into that object, hands it to the measure and raises
' PropertyChanged with Run, while mvarFirstPass keeps the handlers quiet whenever code sets the
' controls.
Imports GarroTix.Controls.ControlBase
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.Common.Tooltips

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' Keeps its working simulation apart from the measure, so edits reach the measure only through
''' SetSimulation when Apply is clicked.
''' </summary>
Public Class StaticSimulationSource

#Region "Declarations"
    ''' <summary>
    ''' Signature of PropertyChanged: the sender, which property changed, and the data passed ByRef
    ''' as Object; on Apply the data is the refreshed StaticABCAnalysisSimulation.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As StaticSimulationSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    ''' <summary>
    ''' Measure given to InitialiseControlState; its stored simulation is read on load and it is
    ''' written through SetSimulation on Apply. While it is Nothing, Apply skips that write but
    ''' still raises the event.
    ''' </summary>
    Private mvarABCAnalysisMeasure As StaticABCAnalysisMeasure
    ''' <summary>
    ''' Starts True so the combo selection made in the constructor does not run its handler; while
    ''' True, the combo and numeric ValueChanged handlers return at once. InitialiseControlState
    ''' sets it again around its own control updates.
    ''' </summary>
    Private mvarFirstPass As Boolean = True
    ''' <summary>
    ''' Segment layout in use; it decides which fields are copied into the simulation and which are
    ''' summed for the totals. It is set directly, with no recount, in the constructor and on load,
    ''' and through LastSimulation otherwise.
    ''' </summary>
    Private mvarLastSimulation As SimulationType
    ''' <summary>
    ''' Working copy sent on Apply; the private InitialiseControlState creates it once and later
    ''' calls reuse it, so it stays Nothing until the Friend InitialiseControlState has run.
    ''' </summary>
    Private mvarABCAnalysisSimulation As StaticABCAnalysisSimulation
#End Region

#Region "Constructors"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The combo is set while mvarFirstPass is still True, so its handler returns early and the
        ' D to F fields keep their current visibility until InitialiseControlState sets it.
        cboSimulation.SelectedIndex = 0
        mvarLastSimulation = SimulationType.A_B_C
        mvarFirstPass = False

        ' Runs after InitializeComponent so the resource captions replace any set there.
        ResetLocalization()
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property StaticABCAnalysisMeasure() As StaticABCAnalysisMeasure
        Get
            Return mvarABCAnalysisMeasure
        End Get
    End Property

    ''' <summary>
    ''' Reading this refreshes the working object from the fields, but only while Apply is enabled,
    ''' which UpdateButtonStatus allows only when both totals are 100; otherwise the object comes
    ''' back as last filled. Only the segments of LastSimulation are written, so after switching
    ''' from A_B_C_D_E_F to A_B_C the object's D to F values stay as last copied. Returns Nothing
    ''' before InitialiseControlState has run.
    ''' </summary>
    Public ReadOnly Property StaticABCAnalysisSimulation() As StaticABCAnalysisSimulation
        Get

            If ButtonApply.Enabled AndAlso mvarABCAnalysisSimulation IsNot Nothing Then
                mvarABCAnalysisSimulation.Simulation = LastSimulation
                Select Case LastSimulation
                    Case SimulationType.A_B_C
                        With mvarABCAnalysisSimulation
                            .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                            .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                            .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                            .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                            .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                            .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                        End With

                    Case SimulationType.A_B_C_D
                        With mvarABCAnalysisSimulation
                            .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                            .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                            .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                            .SegmentNumber_D = Convert.ToInt32(NUDMembersD.Value)
                            .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                            .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                            .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                            .SegmentContribution_D = Convert.ToInt32(NUDSumD.Value)
                        End With

                    Case SimulationType.A_B_C_D_E
                        With mvarABCAnalysisSimulation
                            .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                            .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                            .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                            .SegmentNumber_D = Convert.ToInt32(NUDMembersD.Value)
                            .SegmentNumber_E = Convert.ToInt32(NUDMembersE.Value)
                            .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                            .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                            .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                            .SegmentContribution_D = Convert.ToInt32(NUDSumD.Value)
                            .SegmentContribution_E = Convert.ToInt32(NUDSumE.Value)
                        End With

                    Case SimulationType.A_B_C_D_E_F
                        With mvarABCAnalysisSimulation
                            .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                            .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                            .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                            .SegmentNumber_D = Convert.ToInt32(NUDMembersD.Value)
                            .SegmentNumber_E = Convert.ToInt32(NUDMembersE.Value)
                            .SegmentNumber_F = Convert.ToInt32(NUDMembersF.Value)
                            .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                            .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                            .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                            .SegmentContribution_D = Convert.ToInt32(NUDSumD.Value)
                            .SegmentContribution_E = Convert.ToInt32(NUDSumE.Value)
                            .SegmentContribution_F = Convert.ToInt32(NUDSumF.Value)
                        End With

                End Select
            End If

            Return mvarABCAnalysisSimulation
        End Get
    End Property

    ''' <summary>
    ''' Setting a different value recounts the totals and the Apply state; assigning the current
    ''' value does nothing at all.
    ''' </summary>
    Public Property LastSimulation() As SimulationType
        Get
            Return mvarLastSimulation
        End Get
        Set(ByVal value As SimulationType)
            If mvarLastSimulation <> value Then
                mvarLastSimulation = value
                UpdateButtonStatus()
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Raised only by ButtonApply_Click, after the measure, if any, has been given the simulation.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangeHandler
    ''' <summary>
    ''' Run is the only value and is sent on Apply.
    ''' </summary>
    Public Enum PropertyEnum As Integer
        Run = 0
    End Enum

    ''' <summary>
    ''' Maps the combo index to the segment layout: 0 shows A to C, 1 adds D, 2 adds D and E, and 3
    ''' adds D to F, with each label following its field. Hidden fields keep their values but are
    ''' left out of the totals and of the copy to the simulation.
    ''' </summary>
    Private Sub cboSimulation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSimulation.SelectedIndexChanged

        ' Skipped while controls are being set in code; InitialiseControlState sets the visibility
        ' itself in that case.
        If mvarFirstPass Then Exit Sub
        ' A cleared selection (-1) changes nothing.
        If cboSimulation.SelectedIndex >= 0 Then

            Select Case cboSimulation.SelectedIndex
                Case 0
                    NUDMembersD.Visible = False
                    NUDMembersE.Visible = False
                    NUDMembersF.Visible = False
                    NUDSumD.Visible = False
                    NUDSumE.Visible = False
                    NUDSumF.Visible = False
                    LabelMembersD.Visible = False
                    LabelMembersE.Visible = False
                    LabelMembersF.Visible = False
                    LabelSumD.Visible = False
                    LabelSumE.Visible = False
                    LabelSumF.Visible = False
                Case 1
                    NUDMembersD.Visible = True
                    NUDMembersE.Visible = False
                    NUDMembersF.Visible = False
                    NUDSumD.Visible = True
                    NUDSumE.Visible = False
                    NUDSumF.Visible = False
                    LabelMembersD.Visible = True
                    LabelMembersE.Visible = False
                    LabelMembersF.Visible = False
                    LabelSumD.Visible = True
                    LabelSumE.Visible = False
                    LabelSumF.Visible = False
                Case 2
                    NUDMembersD.Visible = True
                    NUDMembersE.Visible = True
                    NUDMembersF.Visible = False
                    NUDSumD.Visible = True
                    NUDSumE.Visible = True
                    NUDSumF.Visible = False
                    LabelMembersD.Visible = True
                    LabelMembersE.Visible = True
                    LabelMembersF.Visible = False
                    LabelSumD.Visible = True
                    LabelSumE.Visible = True
                    LabelSumF.Visible = False
                Case 3
                    NUDMembersD.Visible = True
                    NUDMembersE.Visible = True
                    NUDMembersF.Visible = True
                    NUDSumD.Visible = True
                    NUDSumE.Visible = True
                    NUDSumF.Visible = True
                    LabelMembersD.Visible = True
                    LabelMembersE.Visible = True
                    LabelMembersF.Visible = True
                    LabelSumD.Visible = True
                    LabelSumE.Visible = True
                    LabelSumF.Visible = True
            End Select

            ' The cast needs the SimulationType values to run in combo order, 0 for A_B_C to 3 for
            ' A_B_C_D_E_F, matching the mapping in InitialiseControlState. A real change goes
            ' through the setter and recounts; going from index 0 to 1, for example, adds D's
            ' current values to both totals.
            LastSimulation = CType(cboSimulation.SelectedIndex, SimulationType)

        End If
    End Sub

    ''' <summary>
    ''' Loads a measure's stored simulation into the control. Handlers are suppressed while the
    ''' combo and fields are set, then the working simulation is built from the fields, and only
    ''' after that are the totals and the Apply state computed once.
    ''' </summary>
    Friend Sub InitialiseControlState(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)

        ' Stops the combo and numeric handlers from recounting on each assignment below, which is
        ' why every case sets the visibility explicitly.
        mvarFirstPass = True
        Try
            'The object which holds the current measure settings
            mvarABCAnalysisMeasure = MyABCAnalysisMeasure

            'Set the last simulation
            mvarLastSimulation = mvarABCAnalysisMeasure.Simulation
            ' A Simulation value outside the four cases leaves the combo and visibility unchanged,
            ' although mvarLastSimulation already holds that value.
            Select Case mvarABCAnalysisMeasure.Simulation
                Case SimulationType.A_B_C
                    cboSimulation.SelectedIndex = 0


                    NUDMembersD.Visible = False
                    NUDMembersE.Visible = False
                    NUDMembersF.Visible = False
                    NUDSumD.Visible = False
                    NUDSumE.Visible = False
                    NUDSumF.Visible = False
                    LabelMembersD.Visible = False
                    LabelMembersE.Visible = False
                    LabelMembersF.Visible = False
                    LabelSumD.Visible = False
                    LabelSumE.Visible = False
                    LabelSumF.Visible = False

                Case SimulationType.A_B_C_D
                    cboSimulation.SelectedIndex = 1


                    NUDMembersD.Visible = True
                    NUDMembersE.Visible = False
                    NUDMembersF.Visible = False
                    NUDSumD.Visible = True
                    NUDSumE.Visible = False
                    NUDSumF.Visible = False
                    LabelMembersD.Visible = True
                    LabelMembersE.Visible = False
                    LabelMembersF.Visible = False
                    LabelSumD.Visible = True
                    LabelSumE.Visible = False
                    LabelSumF.Visible = False
                Case SimulationType.A_B_C_D_E
                    cboSimulation.SelectedIndex = 2


                    NUDMembersD.Visible = True
                    NUDMembersE.Visible = True
                    NUDMembersF.Visible = False
                    NUDSumD.Visible = True
                    NUDSumE.Visible = True
                    NUDSumF.Visible = False
                    LabelMembersD.Visible = True
                    LabelMembersE.Visible = True
                    LabelMembersF.Visible = False
                    LabelSumD.Visible = True
                    LabelSumE.Visible = True
                    LabelSumF.Visible = False
                Case SimulationType.A_B_C_D_E_F
                    cboSimulation.SelectedIndex = 3


                    NUDMembersD.Visible = True
                    NUDMembersE.Visible = True
                    NUDMembersF.Visible = True
                    NUDSumD.Visible = True
                    NUDSumE.Visible = True
                    NUDSumF.Visible = True
                    LabelMembersD.Visible = True
                    LabelMembersE.Visible = True
                    LabelMembersF.Visible = True
                    LabelSumD.Visible = True
                    LabelSumE.Visible = True
                    LabelSumF.Visible = True
            End Select

            ' The fields show the measure's stored simulation; a segment it leaves at zero (D to F
            ' of a shorter type) shows the field's minimum.
            With mvarABCAnalysisMeasure.StaticABCAnalysisSimulation
                ' Assigning NumericUpDown.Value outside its Minimum to Maximum range throws
                ' ArgumentOutOfRangeException, which lands in the Catch. Math.Max guards only the
                ' low side, so a stored value above Maximum drops the control to defaults, and
                ' fields assigned before the failing one keep their new values. A Nothing measure
                ' fails earlier, at the Simulation read, and takes the same path.
                NUDMembersA.Value = Math.Max(.SegmentNumber_A, NUDMembersA.Minimum)
                NUDMembersB.Value = Math.Max(.SegmentNumber_B, NUDMembersB.Minimum)
                NUDMembersC.Value = Math.Max(.SegmentNumber_C, NUDMembersC.Minimum)
                NUDMembersD.Value = Math.Max(.SegmentNumber_D, NUDMembersD.Minimum)
                NUDMembersE.Value = Math.Max(.SegmentNumber_E, NUDMembersE.Minimum)
                NUDMembersF.Value = Math.Max(.SegmentNumber_F, NUDMembersF.Minimum)

                NUDSumA.Value = Math.Max(.SegmentContribution_A, NUDSumA.Minimum)
                NUDSumB.Value = Math.Max(.SegmentContribution_B, NUDSumB.Minimum)
                NUDSumC.Value = Math.Max(.SegmentContribution_C, NUDSumC.Minimum)
                NUDSumD.Value = Math.Max(.SegmentContribution_D, NUDSumD.Minimum)
                NUDSumE.Value = Math.Max(.SegmentContribution_E, NUDSumE.Minimum)
                NUDSumF.Value = Math.Max(.SegmentContribution_F, NUDSumF.Minimum)
            End With

        Catch ex As Exception
            'Use default if there is any error
            cboSimulation.SelectedIndex = 0
            mvarLastSimulation = SimulationType.A_B_C
            ' Cleared first so the direct handler call below is not skipped; that call hides D to
            ' F for the three-segment layout. mvarLastSimulation already equals A_B_C, so the
            ' setter inside does not recount; the UpdateButtonStatus call after the Try does that.
            mvarFirstPass = False
            cboSimulation_SelectedIndexChanged(cboSimulation, EventArgs.Empty)
        End Try

        ' Runs on both the normal and the error path.
        mvarFirstPass = False
        ' Builds or refreshes the working simulation from the fields just loaded, whether or not
        ' their totals reach 100.
        InitialiseControlState()
        ' Computes the totals and the Apply state once, since the ValueChanged handlers were
        ' suppressed during loading.
        UpdateButtonStatus()

    End Sub

    ''' <summary>
    ''' Creates the working simulation on first use and copies the segments of LastSimulation into
    ''' it. Unlike the StaticABCAnalysisSimulation getter it ignores the Apply state, so the object
    ''' mirrors the loaded fields even when their totals are not 100.
    ''' </summary>
    Private Sub InitialiseControlState()

        If mvarABCAnalysisSimulation Is Nothing Then mvarABCAnalysisSimulation = New StaticABCAnalysisSimulation()

        mvarABCAnalysisSimulation.Simulation = LastSimulation

        Select Case LastSimulation
            Case SimulationType.A_B_C
                With mvarABCAnalysisSimulation
                    .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                    .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                    .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                    .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                    .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                    .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                End With

            Case SimulationType.A_B_C_D
                With mvarABCAnalysisSimulation
                    .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                    .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                    .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                    .SegmentNumber_D = Convert.ToInt32(NUDMembersD.Value)
                    .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                    .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                    .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                    .SegmentContribution_D = Convert.ToInt32(NUDSumD.Value)
                End With

            Case SimulationType.A_B_C_D_E
                With mvarABCAnalysisSimulation
                    .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                    .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                    .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                    .SegmentNumber_D = Convert.ToInt32(NUDMembersD.Value)
                    .SegmentNumber_E = Convert.ToInt32(NUDMembersE.Value)
                    .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                    .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                    .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                    .SegmentContribution_D = Convert.ToInt32(NUDSumD.Value)
                    .SegmentContribution_E = Convert.ToInt32(NUDSumE.Value)
                End With

            Case SimulationType.A_B_C_D_E_F
                With mvarABCAnalysisSimulation
                    .SegmentNumber_A = Convert.ToInt32(NUDMembersA.Value)
                    .SegmentNumber_B = Convert.ToInt32(NUDMembersB.Value)
                    .SegmentNumber_C = Convert.ToInt32(NUDMembersC.Value)
                    .SegmentNumber_D = Convert.ToInt32(NUDMembersD.Value)
                    .SegmentNumber_E = Convert.ToInt32(NUDMembersE.Value)
                    .SegmentNumber_F = Convert.ToInt32(NUDMembersF.Value)
                    .SegmentContribution_A = Convert.ToInt32(NUDSumA.Value)
                    .SegmentContribution_B = Convert.ToInt32(NUDSumB.Value)
                    .SegmentContribution_C = Convert.ToInt32(NUDSumC.Value)
                    .SegmentContribution_D = Convert.ToInt32(NUDSumD.Value)
                    .SegmentContribution_E = Convert.ToInt32(NUDSumE.Value)
                    .SegmentContribution_F = Convert.ToInt32(NUDSumF.Value)

                End With
        End Select

    End Sub

    ''' <summary>
    ''' Sums the member and contribution percentages of the active segments only, shows both totals
    ''' with a percent sign and enables Apply only when each is exactly 100. With A_B_C_D, members
    ''' 10, 20, 30 and 40 total 100 and contributions 70, 20, 5 and 5 total 100, so Apply is
    ''' enabled; raising D's members to 45 makes 105 and disables it.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Dim mvarTotalMembers As Integer = 0
        Dim mvarTotalSum As Integer = 0
        ' With a LastSimulation outside the four cases both totals stay 0, are shown as "0 %", and
        ' Apply is disabled.
        txtTotalMembers.Text = ""
        txtTotalSum.Text = ""
        Select Case LastSimulation
            Case SimulationType.A_B_C
                ' Convert.ToInt32 rounds each Decimal value to the nearest integer, halves going
                ' to the even one, before it is added, so any fractional entries are compared with
                ' 100 after rounding.
                mvarTotalMembers = Convert.ToInt32(NUDMembersA.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersB.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersC.Value)

                mvarTotalSum = Convert.ToInt32(NUDSumA.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumB.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumC.Value)
            Case SimulationType.A_B_C_D
                mvarTotalMembers = Convert.ToInt32(NUDMembersA.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersB.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersC.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersD.Value)

                mvarTotalSum = Convert.ToInt32(NUDSumA.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumB.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumC.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumD.Value)
            Case SimulationType.A_B_C_D_E
                mvarTotalMembers = Convert.ToInt32(NUDMembersA.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersB.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersC.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersD.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersE.Value)

                mvarTotalSum = Convert.ToInt32(NUDSumA.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumB.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumC.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumD.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumE.Value)
            Case SimulationType.A_B_C_D_E_F
                mvarTotalMembers = Convert.ToInt32(NUDMembersA.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersB.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersC.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersD.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersE.Value)
                mvarTotalMembers += Convert.ToInt32(NUDMembersF.Value)

                mvarTotalSum = Convert.ToInt32(NUDSumA.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumB.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumC.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumD.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumE.Value)
                mvarTotalSum += Convert.ToInt32(NUDSumF.Value)
        End Select

        txtTotalMembers.Text = mvarTotalMembers.ToString() & " %"
        txtTotalSum.Text = mvarTotalSum.ToString() & " %"

        ' Hidden D to F fields count toward neither total, so values left there after switching to
        ' a shorter layout can neither block nor enable Apply.
        ButtonApply.Enabled = (mvarTotalMembers = 100 AndAlso mvarTotalSum = 100)

    End Sub

#Region "Numeric Up Downs"
    ''' <summary>
    ''' Each numeric field handler recounts unless a load is in progress.
    ''' </summary>
    Private Sub NUDMembersA_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDMembersA.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDMembersB_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDMembersB.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDMembersC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDMembersC.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDMembersD_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDMembersD.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDMembersE_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDMembersE.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDMembersF_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDMembersF.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDSumA_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDSumA.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDSumB_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDSumB.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDSumC_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDSumC.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDSumD_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDSumD.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDSumE_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDSumE.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    Private Sub NUDSumF_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUDSumF.ValueChanged
        If mvarFirstPass Then Exit Sub
        UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' Each read of StaticABCAnalysisSimulation refreshes the working object from the fields while
    ''' Apply is enabled, so the measure and the event receive the same object holding the values on
    ''' screen. Before InitialiseControlState has created it there is nothing to send.
    ''' </summary>
    Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
        If Me.StaticABCAnalysisSimulation Is Nothing Then
            Exit Sub
        End If

        ' Without a measure the simulation is only passed on through the event below.
        If Not Me.StaticABCAnalysisMeasure Is Nothing Then
            Me.StaticABCAnalysisMeasure.SetSimulation(Me.StaticABCAnalysisSimulation)
        End If

        ' Listeners receive PropertyEnum.Run, with the simulation as data.
        RaiseEvent PropertyChanged(Me, PropertyEnum.Run, Me.StaticABCAnalysisSimulation)
    End Sub

    Private Sub ButtonReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReset.Click

    End Sub

#End Region

#Region "Localization"
    ''' <summary>
    ''' Sets captions from the localization resources; both total labels share one resource string.
    ''' </summary>
    Private Sub ResetLocalization()
        Try
            LabelSimulationType.Text = My.Resources.CubePlayerLocalization.Z00039_SIMULATION_TYPE
            ButtonReset.Text = "Reset"
            ButtonApply.Text = My.Resources.CubePlayerLocalization.Z00038_APPLY

            LabelContributionTotal.Text = My.Resources.CubePlayerLocalization.Z00039_TOTAL
            LabelMembersTotal.Text = My.Resources.CubePlayerLocalization.Z00039_TOTAL

            GroupBoxMembers.Text = My.Resources.CubePlayerLocalization.Z00015_TREE_VIEW_MEMBERS_NODE
            GroupBoxContribution.Text = My.Resources.CubePlayerLocalization.Z00039_CONTRIBUTION

            PanelInfo.PanelText = My.Resources.CubePlayerLocalization.Z00039_SIMULATION_INFO

        Catch ex As Exception
            ' do nothing because some error reserved by internationalization
        End Try
    End Sub
#End Region
End Class
End Namespace
