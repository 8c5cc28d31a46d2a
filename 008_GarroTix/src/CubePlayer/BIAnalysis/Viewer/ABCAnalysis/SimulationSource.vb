' Lets the user pick an ABC segmentation type, from segments A to C up to A to F, and enter a
' member percentage and a contribution percentage per segment in numeric fields, showing only the
' D to F fields the type needs. The host first calls the Friend InitialiseControlState with a
' measure. That call loads the measure's stored simulation into the fields while mvarFirstPass
' mutes every change handler, then copies the fields into a reusable simulation object and
' recomputes the totals. After that, each field or type change runs UpdateButtonStatus, which sums
' the visible fields and enables Apply only when both columns total exactly 100. Apply copies the
' fields into the simulation object through the ABCAnalysisSimulation getter, passes it to the
' measure's SetSimulation and raises PropertyChanged with Run.
Imports GarroTix
Imports GarroTix.BIAnalysis.ABC

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
    ''' <summary>
    ''' Holds one measure reference and one reusable simulation object. The numeric fields, not the
    ''' stored object, are the live state until Apply, a getter read or initialisation copies them
    ''' across.
    ''' </summary>
    Public Class SimulationSource

#Region " PROPERTY CHANGED "

        ' EVENT DECLARATION
        Public Event PropertyChanged As PropertyChangeHandler

        ' DELEGATE DECLARATION
        Public Delegate Sub PropertyChangeHandler(ByVal MySender As SimulationSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

        ' PROPERTY ENUM
        Public Enum PropertyEnum
            ''' <summary>
            ''' Only value used: the Apply click raises it with the applied simulation object as
            ''' MyData.
            ''' </summary>
            Run
        End Enum

#End Region

        ''' <summary>
        ''' Stays Nothing until InitialiseControlState runs, and also stays Nothing if that call
        ''' received Nothing. In that case Apply skips SetSimulation but still raises the event.
        ''' </summary>
        Private mvarABCAnalysisMeasure As ABCAnalysisMeasure

        ' COMPARE SIMULATION VARIABLES
        Private mvarFirstPass As Boolean = True
        ''' <summary>
        ''' Current segmentation type. mvarFirstPass above starts True, so control events raised by
        ''' InitializeComponent and by the constructor's first combo selection return at once.
        ''' Construction and initialisation assign this field directly, which skips the setter's
        ''' recalculation.
        ''' </summary>
        Private mvarLastSimulation As GarroTix.BIAnalysis.ABC.SimulationType
        ''' <summary>
        ''' Created on the first call of the private InitialiseControlState and reused on every
        ''' later call. The same object is therefore handed to the measure and to event listeners
        ''' each time.
        ''' </summary>
        Private mvarABCAnalysisSimulation As ABCAnalysisSimulation

#Region " CONSTRUCTOR "

        ''' <summary>
        ''' Runs while mvarFirstPass is still True, so selecting index 0 never reaches the combo
        ''' handler. The D to F visibility and the totals boxes stay as the designer set them until
        ''' InitialiseControlState runs.
        ''' </summary>
        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            cboSimulation.SelectedIndex = 0
            ' Set on the field, not the property, so UpdateButtonStatus does not run before the
            ' host supplies a measure.
            mvarLastSimulation = SimulationType.A_B_C
            ' From here on, every combo and numeric field change is handled until
            ' InitialiseControlState raises the flag again.
            mvarFirstPass = False
            ResetLocalization()
        End Sub

#End Region

#Region " PUBLIC PROPERTIES "


        ''' <summary>
        ''' Returns the measure given to InitialiseControlState, or Nothing before that call.
        ''' </summary>
        Public ReadOnly Property ABCAnalysisMeasure() As ABCAnalysisMeasure
            Get
                Return mvarABCAnalysisMeasure
            End Get
        End Property

        ''' <summary>
        ''' Reading this property has a side effect. While Apply is enabled (both totals 100), every
        ''' read copies the visible control values into the stored object. Otherwise it returns the
        ''' values stored earlier. Only segments up to the current type are written, and fields for
        ''' higher segments keep whatever they held. Until the private InitialiseControlState
        ''' creates mvarABCAnalysisSimulation, it returns Nothing.
        ''' </summary>
        Public ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
            Get
                ' RETURN IF CONTROLS ARE CHANGED
                ' YOU THEREFORE NEED TO DO A APPLY
                If Me.ButtonApply.Enabled = True AndAlso mvarABCAnalysisSimulation Is Nothing = False Then
                    mvarABCAnalysisSimulation.Simulation = LastSimulation
                    ' SEE IF YOU NEED TO UPDATE NOW
                    Select Case LastSimulation
                        ' Each case writes count and contribution for segments A up to the last
                        ' segment of the type. A_B_C writes 6 fields, A_B_C_D writes 8, A_B_C_D_E
                        ' writes 10 and A_B_C_D_E_F writes 12.
                        Case SimulationType.A_B_C
                            mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                            mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                            mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                            mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                            mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                            mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                        Case SimulationType.A_B_C_D
                            mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                            mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                            mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                            mvarABCAnalysisSimulation.SegmentNumber_D = Me.NUDMembersD.Value
                            mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                            mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                            mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                            mvarABCAnalysisSimulation.SegmentContribution_D = Me.NUDSumD.Value
                        Case SimulationType.A_B_C_D_E
                            mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                            mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                            mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                            mvarABCAnalysisSimulation.SegmentNumber_D = Me.NUDMembersD.Value
                            mvarABCAnalysisSimulation.SegmentNumber_E = Me.NUDMembersE.Value
                            mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                            mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                            mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                            mvarABCAnalysisSimulation.SegmentContribution_D = Me.NUDSumD.Value
                            mvarABCAnalysisSimulation.SegmentContribution_E = Me.NUDSumE.Value
                        Case SimulationType.A_B_C_D_E_F
                            mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                            mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                            mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                            mvarABCAnalysisSimulation.SegmentNumber_D = Me.NUDMembersD.Value
                            mvarABCAnalysisSimulation.SegmentNumber_E = Me.NUDMembersE.Value
                            mvarABCAnalysisSimulation.SegmentNumber_F = Me.NUDMembersF.Value
                            mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                            mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                            mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                            mvarABCAnalysisSimulation.SegmentContribution_D = Me.NUDSumD.Value
                            mvarABCAnalysisSimulation.SegmentContribution_E = Me.NUDSumE.Value
                            mvarABCAnalysisSimulation.SegmentContribution_F = Me.NUDSumF.Value
                    End Select
                End If
                ' ButtonApply_Click reads this getter up to three times. Each read rewrites the
                ' same values into the same object, so SetSimulation and the event see identical
                ' data.
                Return mvarABCAnalysisSimulation
            End Get
        End Property


        ''' <summary>
        ''' The setter recalculates the totals and the Apply state only on a real change. Assigning
        ''' the type already stored does nothing.
        ''' </summary>
        Public Property LastSimulation() As GarroTix.BIAnalysis.ABC.SimulationType
            Get
                Return mvarLastSimulation
            End Get
            Set(ByVal Value As GarroTix.BIAnalysis.ABC.SimulationType)
                ' Reselecting the current type in the combo therefore leaves the totals boxes as
                ' they are.
                If Value <> mvarLastSimulation Then
                    mvarLastSimulation = Value
                    UpdateButtonStatus()
                End If
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Shows the D to F fields and labels for the chosen index, then stores the type. Hidden
        ''' fields keep their values, so switching back to a longer type brings the earlier numbers
        ''' back into the totals.
        ''' </summary>
        Private Sub cboSimulation_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSimulation.SelectedIndexChanged
            ' Construction and InitialiseControlState set visibility themselves, so the handler
            ' does nothing while the flag is raised.
            If mvarFirstPass = True Then Exit Sub
            ' When the combo has no selection, the handler returns before any visibility or type
            ' change.
            If cboSimulation.SelectedIndex < 0 Then Exit Sub
            ' SET VISIBLE / INVISIBLE
            Select Case cboSimulation.SelectedIndex
                ' Index 0 is A to C, and each later index adds one segment: 1 shows D, 2 shows D
                ' and E, 3 shows D, E and F.
                Case Is = 0
                    Me.NUDMembersD.Visible = False
                    Me.NUDMembersE.Visible = False
                    Me.NUDMembersF.Visible = False
                    Me.NUDSumD.Visible = False
                    Me.NUDSumE.Visible = False
                    Me.NUDSumF.Visible = False
                    Me.LabelMembersD.Visible = False
                    Me.LabelMembersE.Visible = False
                    Me.LabelMembersF.Visible = False
                    Me.LabelSumD.Visible = False
                    Me.LabelSumE.Visible = False
                    Me.LabelSumF.Visible = False
                Case Is = 1
                    Me.NUDMembersD.Visible = True
                    Me.NUDMembersE.Visible = False
                    Me.NUDMembersF.Visible = False
                    Me.NUDSumD.Visible = True
                    Me.NUDSumE.Visible = False
                    Me.NUDSumF.Visible = False
                    Me.LabelMembersD.Visible = True
                    Me.LabelMembersE.Visible = False
                    Me.LabelMembersF.Visible = False
                    Me.LabelSumD.Visible = True
                    Me.LabelSumE.Visible = False
                    Me.LabelSumF.Visible = False
                Case Is = 2
                    Me.NUDMembersD.Visible = True
                    Me.NUDMembersE.Visible = True
                    Me.NUDMembersF.Visible = False
                    Me.NUDSumD.Visible = True
                    Me.NUDSumE.Visible = True
                    Me.NUDSumF.Visible = False
                    Me.LabelMembersD.Visible = True
                    Me.LabelMembersE.Visible = True
                    Me.LabelMembersF.Visible = False
                    Me.LabelSumD.Visible = True
                    Me.LabelSumE.Visible = True
                    Me.LabelSumF.Visible = False
                Case Is = 3
                    Me.NUDMembersD.Visible = True
                    Me.NUDMembersE.Visible = True
                    Me.NUDMembersF.Visible = True
                    Me.NUDSumD.Visible = True
                    Me.NUDSumE.Visible = True
                    Me.NUDSumF.Visible = True
                    Me.LabelMembersD.Visible = True
                    Me.LabelMembersE.Visible = True
                    Me.LabelMembersF.Visible = True
                    Me.LabelSumD.Visible = True
                    Me.LabelSumE.Visible = True
                    Me.LabelSumF.Visible = True
            End Select
            ' The cast uses the index as the enum's underlying value, so the combo's item order
            ' must match SimulationType's numbering. InitialiseControlState writes out the same
            ' pairing, for example A_B_C_D_E with index 2. Going through the property triggers the
            ' totals update when the type changes.
            LastSimulation = CType(cboSimulation.SelectedIndex, SimulationType)
        End Sub

        ' SHOULD BE CALLED FROM THE LIBRARY
        Friend Sub InitialiseControlState(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)
            ' SET THE FLAG
            mvarFirstPass = True

            ' The flag was raised before this Try, so setting the combo and the twelve numeric
            ' fields below fires no handler. For that reason, visibility is set here by hand and
            ' repeats the combo handler's table.
            Try
                ' Stored before any member is read, so a Nothing argument is kept. It then throws
                ' on the next member access and sends control to the Catch.
                mvarABCAnalysisMeasure = MyABCAnalysisMeasure

                ' GET THE CORRECT SIMULATION
                mvarLastSimulation = mvarABCAnalysisMeasure.Simulation
                ' The type went into the field rather than the property, so the setter cannot run
                ' UpdateButtonStatus before the values below are loaded.
                Select Case mvarABCAnalysisMeasure.Simulation
                    Case SimulationType.A_B_C
                        ' The combo handler returns at once here because the flag is raised.
                        Me.cboSimulation.SelectedIndex = 0
                        Me.NUDMembersD.Visible = False
                        Me.NUDMembersE.Visible = False
                        Me.NUDMembersF.Visible = False
                        Me.NUDSumD.Visible = False
                        Me.NUDSumE.Visible = False
                        Me.NUDSumF.Visible = False
                        Me.LabelMembersD.Visible = False
                        Me.LabelMembersE.Visible = False
                        Me.LabelMembersF.Visible = False
                        Me.LabelSumD.Visible = False
                        Me.LabelSumE.Visible = False
                        Me.LabelSumF.Visible = False
                    Case SimulationType.A_B_C_D
                        Me.cboSimulation.SelectedIndex = 1
                        Me.NUDMembersD.Visible = True
                        Me.NUDMembersE.Visible = False
                        Me.NUDMembersF.Visible = False
                        Me.NUDSumD.Visible = True
                        Me.NUDSumE.Visible = False
                        Me.NUDSumF.Visible = False
                        Me.LabelMembersD.Visible = True
                        Me.LabelMembersE.Visible = False
                        Me.LabelMembersF.Visible = False
                        Me.LabelSumD.Visible = True
                        Me.LabelSumE.Visible = False
                        Me.LabelSumF.Visible = False
                    Case SimulationType.A_B_C_D_E
                        Me.cboSimulation.SelectedIndex = 2
                        Me.NUDMembersD.Visible = True
                        Me.NUDMembersE.Visible = True
                        Me.NUDMembersF.Visible = False
                        Me.NUDSumD.Visible = True
                        Me.NUDSumE.Visible = True
                        Me.NUDSumF.Visible = False
                        Me.LabelMembersD.Visible = True
                        Me.LabelMembersE.Visible = True
                        Me.LabelMembersF.Visible = False
                        Me.LabelSumD.Visible = True
                        Me.LabelSumE.Visible = True
                        Me.LabelSumF.Visible = False
                    Case SimulationType.A_B_C_D_E_F
                        Me.cboSimulation.SelectedIndex = 3
                        Me.NUDMembersD.Visible = True
                        Me.NUDMembersE.Visible = True
                        Me.NUDMembersF.Visible = True
                        Me.NUDSumD.Visible = True
                        Me.NUDSumE.Visible = True
                        Me.NUDSumF.Visible = True
                        Me.LabelMembersD.Visible = True
                        Me.LabelMembersE.Visible = True
                        Me.LabelMembersF.Visible = True
                        Me.LabelSumD.Visible = True
                        Me.LabelSumE.Visible = True
                        Me.LabelSumF.Visible = True
                End Select

                ' SET VALUES FROM THE MEASURE'S STORED SIMULATION
                ' A SEGMENT LEFT AT ZERO (D TO F OF A SHORTER TYPE) SHOWS THE FIELD'S MINIMUM
                With mvarABCAnalysisMeasure.ABCAnalysisSimulation
                    ' Each stored value is raised to at least the field's Minimum; for example, a
                    ' stored 0 in a field whose Minimum is 1 shows 1. D to F are loaded even for
                    ' shorter types, ready for a later switch. A Nothing stored simulation, or a
                    ' value above a field's Maximum, which makes NumericUpDown throw
                    ' ArgumentOutOfRangeException, lands in the Catch. Values assigned before the
                    ' throw stay in their fields.
                    Me.NUDMembersA.Value = System.Math.Max(.SegmentNumber_A, Me.NUDMembersA.Minimum)
                    Me.NUDMembersB.Value = System.Math.Max(.SegmentNumber_B, Me.NUDMembersB.Minimum)
                    Me.NUDMembersC.Value = System.Math.Max(.SegmentNumber_C, Me.NUDMembersC.Minimum)
                    Me.NUDMembersD.Value = System.Math.Max(.SegmentNumber_D, Me.NUDMembersD.Minimum)
                    Me.NUDMembersE.Value = System.Math.Max(.SegmentNumber_E, Me.NUDMembersE.Minimum)
                    Me.NUDMembersF.Value = System.Math.Max(.SegmentNumber_F, Me.NUDMembersF.Minimum)
                    Me.NUDSumA.Value = System.Math.Max(.SegmentContribution_A, Me.NUDSumA.Minimum)
                    Me.NUDSumB.Value = System.Math.Max(.SegmentContribution_B, Me.NUDSumB.Minimum)
                    Me.NUDSumC.Value = System.Math.Max(.SegmentContribution_C, Me.NUDSumC.Minimum)
                    Me.NUDSumD.Value = System.Math.Max(.SegmentContribution_D, Me.NUDSumD.Minimum)
                    Me.NUDSumE.Value = System.Math.Max(.SegmentContribution_E, Me.NUDSumE.Minimum)
                    Me.NUDSumF.Value = System.Math.Max(.SegmentContribution_F, Me.NUDSumF.Minimum)
                End With


            Catch ex As Exception
                ' ERROR, RESET TO DEFAULTS
                Me.cboSimulation.SelectedIndex = 0
                ' Fallback type, written to the field so the setter's comparison in the handler
                ' call below finds no change.
                mvarLastSimulation = SimulationType.A_B_C
                mvarFirstPass = False
                ' The combo index was set while the flag was still raised, so the flag is lowered
                ' and the handler is called by hand to apply the A to C visibility. The totals are
                ' left to the UpdateButtonStatus call at the end.
                cboSimulation_SelectedIndexChanged(cboSimulation, EventArgs.Empty)
            End Try
            ' Lowered for the normal path so that user edits are handled from here on. The
            ' parameterless overload then copies the loaded fields into the simulation object.
            mvarFirstPass = False
            ' SET STATUS
            InitialiseControlState()

            ' The totals were not computed while the handlers were muted. This call fills the
            ' totals boxes and sets the Apply state for the loaded values.
            UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' Copies the visible segments of the current type from the fields into
        ''' mvarABCAnalysisSimulation. Unlike the ABCAnalysisSimulation getter, it writes whether or
        ''' not Apply is enabled, so after initialisation the object holds the loaded values even
        ''' when they do not total 100.
        ''' </summary>
        Private Sub InitialiseControlState()
            ' Only the first call creates the object. Later calls overwrite it in place.
            If mvarABCAnalysisSimulation Is Nothing = True Then
                mvarABCAnalysisSimulation = New ABCAnalysisSimulation
            End If
            mvarABCAnalysisSimulation.Simulation = LastSimulation
            ' Fields for segments beyond the current type are not touched. After an earlier call
            ' with a longer type, they still hold that call's values.
            Select Case LastSimulation
                Case SimulationType.A_B_C
                    mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                    mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                    mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                    mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                    mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                    mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                Case SimulationType.A_B_C_D
                    mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                    mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                    mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                    mvarABCAnalysisSimulation.SegmentNumber_D = Me.NUDMembersD.Value
                    mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                    mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                    mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                    mvarABCAnalysisSimulation.SegmentContribution_D = Me.NUDSumD.Value
                Case SimulationType.A_B_C_D_E
                    mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                    mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                    mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                    mvarABCAnalysisSimulation.SegmentNumber_D = Me.NUDMembersD.Value
                    mvarABCAnalysisSimulation.SegmentNumber_E = Me.NUDMembersE.Value
                    mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                    mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                    mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                    mvarABCAnalysisSimulation.SegmentContribution_D = Me.NUDSumD.Value
                    mvarABCAnalysisSimulation.SegmentContribution_E = Me.NUDSumE.Value
                Case SimulationType.A_B_C_D_E_F
                    mvarABCAnalysisSimulation.SegmentNumber_A = Me.NUDMembersA.Value
                    mvarABCAnalysisSimulation.SegmentNumber_B = Me.NUDMembersB.Value
                    mvarABCAnalysisSimulation.SegmentNumber_C = Me.NUDMembersC.Value
                    mvarABCAnalysisSimulation.SegmentNumber_D = Me.NUDMembersD.Value
                    mvarABCAnalysisSimulation.SegmentNumber_E = Me.NUDMembersE.Value
                    mvarABCAnalysisSimulation.SegmentNumber_F = Me.NUDMembersF.Value
                    mvarABCAnalysisSimulation.SegmentContribution_A = Me.NUDSumA.Value
                    mvarABCAnalysisSimulation.SegmentContribution_B = Me.NUDSumB.Value
                    mvarABCAnalysisSimulation.SegmentContribution_C = Me.NUDSumC.Value
                    mvarABCAnalysisSimulation.SegmentContribution_D = Me.NUDSumD.Value
                    mvarABCAnalysisSimulation.SegmentContribution_E = Me.NUDSumE.Value
                    mvarABCAnalysisSimulation.SegmentContribution_F = Me.NUDSumF.Value
            End Select
        End Sub

        ''' <summary>
        ''' Sums only the segments of the current type, so hidden D to F values never count. For
        ''' example, A to C with members 20, 30, 50 and contributions 70, 20, 10 gives 100 and 100,
        ''' which enables Apply. Switching to A to D with D holding 5 in both columns gives 105 and
        ''' 105, which disables it.
        ''' </summary>
        Private Sub UpdateButtonStatus()
            ' DECLARE NEW TOTALS
            Dim intMemberTotal As Integer = 0
            Dim intSumTotal As Integer = 0
            ' BLANK OUT TOTALS
            Me.txtTotalMembers.Text = ""
            ' Both boxes are cleared first and always rewritten below, including with 0 when no
            ' case matches.
            Me.txtTotalSum.Text = ""

            ' CHECK TOTALS ARE SAME
            Select Case LastSimulation
                ' Each field's Decimal value is converted to Integer before adding, and VB rounds
                ' halves to even. If the fields allow decimal places, 33.5 counts as 34 and 32.5
                ' as 32, so the check compares these rounded parts.
                Case SimulationType.A_B_C
                    ' MEMBER TOTAL
                    intMemberTotal = Me.NUDMembersA.Value
                    intMemberTotal += CInt(Me.NUDMembersB.Value)
                    intMemberTotal += CInt(Me.NUDMembersC.Value)
                    ' SUM TOTAL
                    intSumTotal = Me.NUDSumA.Value
                    intSumTotal += CInt(Me.NUDSumB.Value)
                    intSumTotal += CInt(Me.NUDSumC.Value)
                Case SimulationType.A_B_C_D
                    ' MEMBER TOTAL
                    intMemberTotal = Me.NUDMembersA.Value
                    intMemberTotal += CInt(Me.NUDMembersB.Value)
                    intMemberTotal += CInt(Me.NUDMembersC.Value)
                    intMemberTotal += CInt(Me.NUDMembersD.Value)
                    ' SUM TOTAL
                    intSumTotal = Me.NUDSumA.Value
                    intSumTotal += CInt(Me.NUDSumB.Value)
                    intSumTotal += CInt(Me.NUDSumC.Value)
                    intSumTotal += CInt(Me.NUDSumD.Value)
                Case SimulationType.A_B_C_D_E
                    ' MEMBER TOTAL
                    intMemberTotal = Me.NUDMembersA.Value
                    intMemberTotal += CInt(Me.NUDMembersB.Value)
                    intMemberTotal += CInt(Me.NUDMembersC.Value)
                    intMemberTotal += CInt(Me.NUDMembersD.Value)
                    intMemberTotal += CInt(Me.NUDMembersE.Value)
                    ' SUM TOTAL
                    intSumTotal = Me.NUDSumA.Value
                    intSumTotal += CInt(Me.NUDSumB.Value)
                    intSumTotal += CInt(Me.NUDSumC.Value)
                    intSumTotal += CInt(Me.NUDSumD.Value)
                    intSumTotal += CInt(Me.NUDSumE.Value)
                Case SimulationType.A_B_C_D_E_F
                    ' MEMBER TOTAL
                    intMemberTotal = Me.NUDMembersA.Value
                    intMemberTotal += CInt(Me.NUDMembersB.Value)
                    intMemberTotal += CInt(Me.NUDMembersC.Value)
                    intMemberTotal += CInt(Me.NUDMembersD.Value)
                    intMemberTotal += CInt(Me.NUDMembersE.Value)
                    intMemberTotal += CInt(Me.NUDMembersF.Value)
                    ' SUM TOTAL
                    intSumTotal = Me.NUDSumA.Value
                    intSumTotal += CInt(Me.NUDSumB.Value)
                    intSumTotal += CInt(Me.NUDSumC.Value)
                    intSumTotal += CInt(Me.NUDSumD.Value)
                    intSumTotal += CInt(Me.NUDSumE.Value)
                    intSumTotal += CInt(Me.NUDSumF.Value)
            End Select
            ' UPDATE TOTALS
            Me.txtTotalMembers.Text = intMemberTotal.ToString & " %"
            ' Apply requires both totals to be exactly 100, and a type outside the four cases
            ' leaves both at 0. The resulting enabled state is also what the ABCAnalysisSimulation
            ' getter checks before copying the fields.
            Me.txtTotalSum.Text = intSumTotal.ToString & " %"
            ' SET BUTTON ENABLE
            Me.ButtonApply.Enabled = (intMemberTotal = 100) And (intSumTotal = 100)
        End Sub

#Region " NUD EVENTS "


        ''' <summary>
        ''' Each of the twelve numeric fields recalculates on change, except while the flag is
        ''' raised during construction or InitialiseControlState. Changing a hidden field also runs
        ''' the recalculation, but the hidden value is not part of the totals.
        ''' </summary>
        Private Sub NUDMembersA_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDMembersA.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDMembersB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDMembersB.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDMembersC_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDMembersC.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDMembersD_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDMembersD.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDMembersE_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDMembersE.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDMembersF_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDMembersF.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        ''' <summary>
        ''' The contribution fields follow the same rule as the member fields above. Both columns
        ''' feed the single Apply check.
        ''' </summary>
        Private Sub NUDSumA_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDSumA.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDSumB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDSumB.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDSumC_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDSumC.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDSumD_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDSumD.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDSumE_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDSumE.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

        Private Sub NUDSumF_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDSumF.ValueChanged
            If mvarFirstPass = True Then Exit Sub
            UpdateButtonStatus()
        End Sub

#End Region

        ''' <summary>
        ''' The button can only be clicked while enabled, so the getter in the first check already
        ''' copies the fields into the stored object. It returns Nothing only before
        ''' InitialiseControlState has run. The event fires even when no measure is set. Listeners
        ''' receive the same object given to SetSimulation. A read-only property passed to the ByRef
        ''' MyData goes through a temporary, so a listener that assigns MyData does not replace the
        ''' stored object.
        ''' </summary>
        Private Sub ButtonApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApply.Click
            ' STOP IF NO ANALYSIS
            If Me.ABCAnalysisSimulation Is Nothing = True Then Exit Sub
            ' SET THE SIMULATION
            If Me.ABCAnalysisMeasure Is Nothing = False Then
                ' SEND THE SIMULATION TO THE ANALYSIS
                Me.ABCAnalysisMeasure.SetSimulation(Me.ABCAnalysisSimulation)
            End If

            ' FIRE A REFRESH
            RaiseEvent PropertyChanged(Me, PropertyEnum.Run, Me.ABCAnalysisSimulation)

        End Sub

        Private Sub ButtonReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReset.Click
        End Sub


#Region " LOCALIZATION "

        ''' <summary>
        ''' Sets captions from the CubePlayerLocalization resources, except the Reset button, which
        ''' gets a fixed string. One Try wraps every assignment, so an exception at any one of them
        ''' leaves that control and each later one with its previous text.
        ''' </summary>
        Private Sub ResetLocalization()
            Try
                ' SET GROUP NAME
                Me.LabelSimulationType.Text = My.Resources.CubePlayerLocalization.Z00039_SIMULATION_TYPE
                ' SET BUTTON NAMES
                Me.ButtonReset.Text = "Reset"
                Me.ButtonApply.Text = My.Resources.CubePlayerLocalization.Z00038_APPLY
                ' SET LABELS
                Me.LabelContributionTotal.Text = My.Resources.CubePlayerLocalization.Z00039_TOTAL
                ' Both total labels share one resource string.
                Me.LabelMembersTotal.Text = My.Resources.CubePlayerLocalization.Z00039_TOTAL
                ' SET GROUP BOXES
                Me.GroupBoxMembers.Text = My.Resources.CubePlayerLocalization.Z00015_TREE_VIEW_MEMBERS_NODE
                ' The members group reuses the members-node string of the tree view resources.
                Me.GroupBoxContribution.Text = My.Resources.CubePlayerLocalization.Z00039_CONTRIBUTION
                ' SET PANEL INFO
                Me.PanelInfo.PanelText = My.Resources.CubePlayerLocalization.Z00039_SIMULATION_INFO
            Catch ex As Exception
            End Try
        End Sub

#End Region
    End Class
End Namespace
