' Keeps one OLAP query measure together with the cells collected for it, its descriptive
' statistics, six lettered cell styles and colours, and the ABC summary and simulation worked out
' from those cells. Init must run before PrepareABCSummary or SetSimulation, because only Init
' creates the summary and simulation objects that those methods write into. Cells are appended
' through AddRangeCell. PrepareABCSummary then walks them in the order they were added, splits
' them into A, B and C segments by their cumulative share of the total, and hands both totals to
' the simulation. Each Style property feeds four getters (fore colour, back colour, border colour,
' font), which fall back to fixed defaults while the style is unset.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop


Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Public Class ABCAnalysisMeasure
  Dim mvarQueryMeasure As QueryMeasure
  ''' <summary>
  ''' Stays Nothing until a caller assigns it, and while it is Nothing, ParentSum reports 0.
  ''' </summary>
  Dim mvarDescriptiveStatistics As GarroTix.Math.Statistics.DescriptiveStatistics = Nothing
  Dim mvarArray As System.Array = Nothing
  ''' <summary>
  ''' The defaults for A to F match the BackColor fallbacks further down, but those getters read the
  ''' Style objects, not these fields, so changing a colour here does not change them.
  ''' </summary>
  Dim mvarAColor As System.Drawing.Color = Color.LightBlue
  Dim mvarBColor As System.Drawing.Color = Color.Moccasin
  Dim mvarCColor As System.Drawing.Color = Color.LightGray
  Dim mvarDColor As System.Drawing.Color = Color.LightSteelBlue
  Dim mvarEColor As System.Drawing.Color = Color.LightYellow
  Dim mvarFColor As System.Drawing.Color = Color.LightPink
  ''' <summary>
  ''' Created lazily by the ABCAnalysisCells property, so code that goes through that property never
  ''' sees Nothing.
  ''' </summary>
  Dim mvarABCAnalysisCells As ABCAnalysisCells
  Dim mvarABCAnalysisSummary As ABCAnalysisSummary
  Dim mvarABCAnalysisSimulation As ABCAnalysisSimulation
  ''' <summary>
  ''' Each style is Nothing until set and drives four read-only getters, each with its own fallback.
  ''' </summary>
  Dim mvarStyleA As C1.Win.C1FlexGrid.CellStyle
  Dim mvarStyleB As C1.Win.C1FlexGrid.CellStyle
  Dim mvarStyleC As C1.Win.C1FlexGrid.CellStyle
  Dim mvarStyleD As C1.Win.C1FlexGrid.CellStyle
  Dim mvarStyleE As C1.Win.C1FlexGrid.CellStyle
  Dim mvarStyleF As C1.Win.C1FlexGrid.CellStyle

  ''' <summary>
  ''' Only the measure is stored here, and the summary and simulation stay Nothing until Init runs.
  ''' </summary>
  Sub New(ByRef MyQueryMeasure As QueryMeasure)
    mvarQueryMeasure = MyQueryMeasure
  End Sub

  Property StyleA() As C1.Win.C1FlexGrid.CellStyle
    Get
      Return mvarStyleA
    End Get
    Set(ByVal Value As C1.Win.C1FlexGrid.CellStyle)
      mvarStyleA = Value
    End Set
  End Property

  ReadOnly Property ForeColorA() As Color
    Get
      If mvarStyleA Is Nothing Then Return Color.Black Else Return mvarStyleA.ForeColor
    End Get
  End Property

  ReadOnly Property BackColorA() As Color
    Get
      ' The fallback LightBlue is the same as the default of mvarAColor.
      If mvarStyleA Is Nothing Then Return Color.LightBlue Else Return mvarStyleA.BackColor
    End Get
  End Property

  ReadOnly Property BorderColorA() As Color
    Get
      If mvarStyleA Is Nothing Then Return Color.DarkGray Else Return mvarStyleA.Border.Color
    End Get
  End Property

  ReadOnly Property FontA() As Font
    Get
      ' With no style set, every read builds a new 8-point Tahoma Font, so two reads never return
      ' the same object.
      If mvarStyleA Is Nothing Then Return New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point) Else Return mvarStyleA.Font
    End Get
  End Property

  ''' <summary>
  ''' The B to F style groups repeat the A pattern exactly and differ only in their back-colour
  ''' fallback.
  ''' </summary>
  Property StyleB() As C1.Win.C1FlexGrid.CellStyle
    Get
      Return mvarStyleB
    End Get
    Set(ByVal Value As C1.Win.C1FlexGrid.CellStyle)
      mvarStyleB = Value
    End Set
  End Property

  ReadOnly Property ForeColorB() As Color
    Get
      If mvarStyleB Is Nothing Then Return Color.Black Else Return mvarStyleB.ForeColor
    End Get
  End Property

  ReadOnly Property BackColorB() As Color
    Get
      If mvarStyleB Is Nothing Then Return Color.Moccasin Else Return mvarStyleB.BackColor
    End Get
  End Property

  ReadOnly Property BorderColorB() As Color
    Get
      If mvarStyleB Is Nothing Then Return Color.DarkGray Else Return mvarStyleB.Border.Color
    End Get
  End Property

  ReadOnly Property FontB() As Font
    Get
      If mvarStyleB Is Nothing Then Return New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point) Else Return mvarStyleB.Font
    End Get
  End Property

  Property StyleC() As C1.Win.C1FlexGrid.CellStyle
    Get
      Return mvarStyleC
    End Get
    Set(ByVal Value As C1.Win.C1FlexGrid.CellStyle)
      mvarStyleC = Value
    End Set
  End Property

  ReadOnly Property ForeColorC() As Color
    Get
      If mvarStyleC Is Nothing Then Return Color.Black Else Return mvarStyleC.ForeColor
    End Get
  End Property

  ReadOnly Property BackColorC() As Color
    Get
      If mvarStyleC Is Nothing Then Return Color.LightGray Else Return mvarStyleC.BackColor
    End Get
  End Property

  ReadOnly Property BorderColorC() As Color
    Get
      If mvarStyleC Is Nothing Then Return Color.DarkGray Else Return mvarStyleC.Border.Color
    End Get
  End Property

  ReadOnly Property FontC() As Font
    Get
      If mvarStyleC Is Nothing Then Return New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point) Else Return mvarStyleC.Font
    End Get
  End Property

  Property StyleD() As C1.Win.C1FlexGrid.CellStyle
    Get
      Return mvarStyleD
    End Get
    Set(ByVal Value As C1.Win.C1FlexGrid.CellStyle)
      mvarStyleD = Value
    End Set
  End Property

  ReadOnly Property ForeColorD() As Color
    Get
      If mvarStyleD Is Nothing Then Return Color.Black Else Return mvarStyleD.ForeColor
    End Get
  End Property

  ReadOnly Property BackColorD() As Color
    Get
      If mvarStyleD Is Nothing Then Return Color.LightSteelBlue Else Return mvarStyleD.BackColor
    End Get
  End Property

  ReadOnly Property BorderColorD() As Color
    Get
      If mvarStyleD Is Nothing Then Return Color.DarkGray Else Return mvarStyleD.Border.Color
    End Get
  End Property

  ReadOnly Property FontD() As Font
    Get
      If mvarStyleD Is Nothing Then Return New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point) Else Return mvarStyleD.Font
    End Get
  End Property

  Property StyleE() As C1.Win.C1FlexGrid.CellStyle
    Get
      Return mvarStyleE
    End Get
    Set(ByVal Value As C1.Win.C1FlexGrid.CellStyle)
      mvarStyleE = Value
    End Set
  End Property

  ReadOnly Property ForeColorE() As Color
    Get
      If mvarStyleE Is Nothing Then Return Color.Black Else Return mvarStyleE.ForeColor
    End Get
  End Property

  ReadOnly Property BackColorE() As Color
    Get
      If mvarStyleE Is Nothing Then Return Color.LightYellow Else Return mvarStyleE.BackColor
    End Get
  End Property

  ReadOnly Property BorderColorE() As Color
    Get
      If mvarStyleE Is Nothing Then Return Color.DarkGray Else Return mvarStyleE.Border.Color
    End Get
  End Property

  ReadOnly Property FontE() As Font
    Get
      If mvarStyleE Is Nothing Then Return New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point) Else Return mvarStyleE.Font
    End Get
  End Property

  Property StyleF() As C1.Win.C1FlexGrid.CellStyle
    Get
      Return mvarStyleF
    End Get
    Set(ByVal Value As C1.Win.C1FlexGrid.CellStyle)
      mvarStyleF = Value
    End Set
  End Property

  ReadOnly Property ForeColorF() As Color
    Get
      If mvarStyleF Is Nothing Then Return Color.Black Else Return mvarStyleF.ForeColor
    End Get
  End Property

  ReadOnly Property BackColorF() As Color
    Get
      If mvarStyleF Is Nothing Then Return Color.LightPink Else Return mvarStyleF.BackColor
    End Get
  End Property

  ReadOnly Property BorderColorF() As Color
    Get
      If mvarStyleF Is Nothing Then Return Color.DarkGray Else Return mvarStyleF.Border.Color
    End Get
  End Property

  ReadOnly Property FontF() As Font
    Get
      If mvarStyleF Is Nothing Then Return New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point) Else Return mvarStyleF.Font
    End Get
  End Property

  ReadOnly Property ABCAnalysisSummary() As ABCAnalysisSummary
    Get
      Return mvarABCAnalysisSummary
    End Get
  End Property

  ReadOnly Property ABCAnalysisSimulation() As ABCAnalysisSimulation
    Get
      Return mvarABCAnalysisSimulation
    End Get
  End Property
  ReadOnly Property ParentSum() As Double
    Get
      ' 0.0F is a Single literal that widens to Double 0.
      If DescriptiveStatistics Is Nothing Then Return 0.0F
      Return DescriptiveStatistics.Sum
    End Get
  End Property

  ReadOnly Property Simulation() As GarroTix.BIAnalysis.ABC.SimulationType
    Get
      ' Returning Nothing gives the default value of SimulationType when Init has not yet created
      ' the simulation.
      If mvarABCAnalysisSimulation Is Nothing Then Return Nothing
      Return mvarABCAnalysisSimulation.Simulation
    End Get
  End Property

  ReadOnly Property ABCAnalysisCells() As ABCAnalysisCells
    Get
      ' Creating the collection on first access lets AddRangeCell and PrepareABCSummary run even
      ' though nothing else creates it.
      If mvarABCAnalysisCells Is Nothing Then mvarABCAnalysisCells = New ABCAnalysisCells()
      Return mvarABCAnalysisCells
    End Get
  End Property

  Property AColor() As System.Drawing.Color
    Get
      Return mvarAColor
    End Get
    Set(ByVal Value As System.Drawing.Color)
      ' Color.Equals also compares name and kind, so a named colour and an unnamed colour with the
      ' same ARGB count as different and the assignment still happens.
      If Not mvarAColor.Equals(Value) Then
        mvarAColor = Value
      End If
    End Set
  End Property

  Property BColor() As System.Drawing.Color
    Get
      Return mvarBColor
    End Get
    Set(ByVal Value As System.Drawing.Color)
      If Not mvarBColor.Equals(Value) Then
        mvarBColor = Value
      End If
    End Set
  End Property

  Property CColor() As System.Drawing.Color
    Get
      Return mvarCColor
    End Get
    Set(ByVal Value As System.Drawing.Color)
      If Not mvarCColor.Equals(Value) Then
        mvarCColor = Value
      End If
    End Set
  End Property

  Property DColor() As System.Drawing.Color
    Get
      Return mvarDColor
    End Get
    Set(ByVal Value As System.Drawing.Color)
      If Not mvarDColor.Equals(Value) Then
        mvarDColor = Value
      End If
    End Set
  End Property

  Property EColor() As System.Drawing.Color
    Get
      Return mvarEColor
    End Get
    Set(ByVal Value As System.Drawing.Color)
      If Not mvarEColor.Equals(Value) Then
        mvarEColor = Value
      End If
    End Set
  End Property

  Property FColor() As System.Drawing.Color
    Get
      Return mvarFColor
    End Get
    Set(ByVal Value As System.Drawing.Color)
      If Not mvarFColor.Equals(Value) Then
        mvarFColor = Value
      End If
    End Set
  End Property

  ReadOnly Property QueryMeasure() As QueryMeasure
    Get
      Return mvarQueryMeasure
    End Get
  End Property

  ReadOnly Property UniqueName() As String
    Get
      ' The measure name acts as the key that ABCAnalysisMeasures searches by.
      Return (mvarQueryMeasure.MeasureName)
    End Get
  End Property

  ReadOnly Property Caption() As String
    Get
      Return (mvarQueryMeasure.MeasureCaption)
    End Get
  End Property

  Property Array() As System.Array
    Get
      Return mvarArray
    End Get
    Set(ByVal Value As System.Array)
      ' Array is a reference type, so the caller and this object share the same array instance.
      mvarArray = Value
    End Set
  End Property

  Property DescriptiveStatistics() As GarroTix.Math.Statistics.DescriptiveStatistics
    Get
      Return mvarDescriptiveStatistics
    End Get
    Set(ByVal Value As GarroTix.Math.Statistics.DescriptiveStatistics)
      mvarDescriptiveStatistics = Value
    End Set
  End Property

  ''' <summary>
  ''' Re-enables filtering on the grid on every call. The new cell gets a back-reference to this
  ''' measure and is appended at the end, so the order of calls fixes the order in which
  ''' PrepareABCSummary accumulates values.
  ''' </summary>
  Friend Sub AddRangeCell(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
    MySourceGrid.AllowFiltering = True
    Dim myABCAnalysisCell As ABCAnalysisCell = New ABCAnalysisCell(Me, MySourceGrid, MyRow, MyColumn, MyCellValue)
    Me.ABCAnalysisCells.Add(myABCAnalysisCell)
  End Sub

  ''' <summary>
  ''' Copies each segment setting into the existing simulation object instead of replacing it, so
  ''' ParentSum and RunningSum written by PrepareABCSummary survive. This needs Init to have run
  ''' first, or the target is Nothing.
  ''' </summary>
  Friend Sub SetSimulation(ByRef MyABCAnalysisSimulation As ABCAnalysisSimulation)
    Me.mvarABCAnalysisSimulation.SegmentNumber_A = MyABCAnalysisSimulation.SegmentNumber_A
    Me.mvarABCAnalysisSimulation.SegmentNumber_B = MyABCAnalysisSimulation.SegmentNumber_B
    Me.mvarABCAnalysisSimulation.SegmentNumber_C = MyABCAnalysisSimulation.SegmentNumber_C
    Me.mvarABCAnalysisSimulation.SegmentNumber_D = MyABCAnalysisSimulation.SegmentNumber_D
    Me.mvarABCAnalysisSimulation.SegmentNumber_E = MyABCAnalysisSimulation.SegmentNumber_E
    Me.mvarABCAnalysisSimulation.SegmentNumber_F = MyABCAnalysisSimulation.SegmentNumber_F

    Me.mvarABCAnalysisSimulation.SegmentContribution_A = MyABCAnalysisSimulation.SegmentContribution_A
    Me.mvarABCAnalysisSimulation.SegmentContribution_B = MyABCAnalysisSimulation.SegmentContribution_B
    Me.mvarABCAnalysisSimulation.SegmentContribution_C = MyABCAnalysisSimulation.SegmentContribution_C
    Me.mvarABCAnalysisSimulation.SegmentContribution_D = MyABCAnalysisSimulation.SegmentContribution_D
    Me.mvarABCAnalysisSimulation.SegmentContribution_E = MyABCAnalysisSimulation.SegmentContribution_E
    Me.mvarABCAnalysisSimulation.SegmentContribution_F = MyABCAnalysisSimulation.SegmentContribution_F

    Me.mvarABCAnalysisSimulation.Simulation = MyABCAnalysisSimulation.Simulation
  End Sub

  ''' <summary>
  ''' Each call builds a new summary and a new simulation, which discards earlier results and any
  ''' simulation settings copied in through SetSimulation.
  ''' </summary>
  Friend Sub Init()
    mvarABCAnalysisSummary = New ABCAnalysisSummary()
    mvarABCAnalysisSummary.Reset()


    mvarABCAnalysisSimulation = New ABCAnalysisSimulation()
    mvarABCAnalysisSimulation.Reset()

    ' The default split sets the segment numbers A=5, B=15, C=80 and the contributions A=30, B=50,
    ' C=20; each set adds up to 100, and D to F are zeroed so that only three segments take part.
    mvarABCAnalysisSimulation.SegmentNumber_A = 5
    mvarABCAnalysisSimulation.SegmentNumber_B = 15
    mvarABCAnalysisSimulation.SegmentNumber_C = 80

    mvarABCAnalysisSimulation.SegmentNumber_D = 0
    mvarABCAnalysisSimulation.SegmentNumber_E = 0
    mvarABCAnalysisSimulation.SegmentNumber_F = 0

    mvarABCAnalysisSimulation.SegmentContribution_A = 30
    mvarABCAnalysisSimulation.SegmentContribution_B = 50
    mvarABCAnalysisSimulation.SegmentContribution_C = 20

    mvarABCAnalysisSimulation.SegmentContribution_D = 0
    mvarABCAnalysisSimulation.SegmentContribution_E = 0
    mvarABCAnalysisSimulation.SegmentContribution_F = 0

  End Sub

  ''' <summary>
  ''' Needs Init first. With no cells it returns at once and leaves the summary untouched; otherwise
  ''' it makes one pass to total the values and a second pass to place the A/B cut points.
  ''' </summary>
  Friend Sub PrepareABCSummary()
    If Me.ABCAnalysisCells.Count <= 0 Then Exit Sub
    Dim myABCAnalysisCell As ABCAnalysisCell

    ' Reset before the first pass so that, after the loop, RunningSum holds exactly the total of
    ' all cell values.
    mvarABCAnalysisSummary.RunningSum = 0

    For Each myABCAnalysisCell In Me.ABCAnalysisCells
      mvarABCAnalysisSummary.RunningSum += myABCAnalysisCell.Value
    Next

    Dim myRunningSum As Double = 0
    Dim i As Integer = 0
    Dim myBFound As Boolean = False

    ' Cells are taken in collection order, and A ends at the first cell where the cumulative sum
    ' reaches 30% of the total, B at the first cell where it reaches 80%. Example with values 50,
    ' 30 and 20 (total 100): cell 1 gives 50 ≥ 30, so A = 1 cell worth 50; cell 2 gives 80 ≥ 80,
    ' so B = 2 − 1 = 1 cell worth 30, and C is the remaining 1 cell worth 20.
    For Each myABCAnalysisCell In Me.ABCAnalysisCells
      i += 1
      myRunningSum += myABCAnalysisCell.Value

      ' SegmentValue_A being 0 serves as "not yet found". If the cumulative sum is still 0 when it
      ' reaches the threshold (for example, all values are 0), the test fires again on later cells
      ' and A grows to the last such cell.
      If mvarABCAnalysisSummary.SegmentValue_A = 0 Then
        If myRunningSum >= 0.3 * mvarABCAnalysisSummary.RunningSum Then
          mvarABCAnalysisSummary.SegmentNumber_A = i
          mvarABCAnalysisSummary.SegmentValue_A = myRunningSum
        End If
      End If

      ' The flag is needed because B's value can legitimately be 0. With values 90 and 10, cell 1
      ' reaches both 30% and 80%, giving A = 1 cell worth 90 and B = 0 cells worth 0, and without
      ' the flag B would be reassigned on cell 2.
      If mvarABCAnalysisSummary.SegmentValue_B = 0 AndAlso Not myBFound Then
        If myRunningSum >= 0.8 * mvarABCAnalysisSummary.RunningSum Then
          mvarABCAnalysisSummary.SegmentNumber_B = (i - mvarABCAnalysisSummary.SegmentNumber_A)
          mvarABCAnalysisSummary.SegmentValue_B = myRunningSum - mvarABCAnalysisSummary.SegmentValue_A
          myBFound = True
        End If
      End If

    Next

    ' C takes whatever count and value remain after A and B.
    mvarABCAnalysisSummary.SegmentNumber_C = Me.ABCAnalysisCells.Count - (mvarABCAnalysisSummary.SegmentNumber_A + mvarABCAnalysisSummary.SegmentNumber_B)
    mvarABCAnalysisSummary.SegmentValue_C = mvarABCAnalysisSummary.RunningSum - (mvarABCAnalysisSummary.SegmentValue_A + mvarABCAnalysisSummary.SegmentValue_B)
    i = 0

    ' Hands the simulation two totals: the statistics sum (0 when the statistics are unset) and
    ' the total of the cells collected here.
    mvarABCAnalysisSimulation.ParentSum = Me.ParentSum
    mvarABCAnalysisSimulation.RunningSum = Me.mvarABCAnalysisSummary.RunningSum

  End Sub

End Class
End Namespace
