' Holds one query measure's ABC classification state: the cells collected from a grid, a summary
' of how those cells split into segments, and a simulation holding segment targets. Cells are
' appended one at a time through AddRangeCell, in the order the caller visits the grid. Init must
' run before PrepareABCSummary has cells to work on, and before SetSimulation, because only Init
' creates the summary and simulation objects. PrepareABCSummary totals all cell values, walks them
' in insertion order to find where the running total first reaches 30% and 80%, and then copies
' the totals into the simulation. Each segment letter A to F has a colour and an optional grid
' cell style, and fixed fallback colours and a fixed font are used when no style is set.
Imports GarroTix.BIAnalysis

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis


    Public Class StaticABCAnalysisMeasure
    
        ''' <summary>
        ''' Supplied by the constructor and never replaced. UniqueName and Caption read straight
        ''' from it.
        ''' </summary>
        Private mvarQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
        ''' <summary>
        ''' Set only from outside through DescriptiveStatistics. ParentSum reads its Sum, and
        ''' PrepareABCSummary passes that value on to the simulation.
        ''' </summary>
        Private mvarDescriptiveStatistics As GarroTix.Math.Statistics.DescriptiveStatistics
        Private mvarArray As System.Array

        Private mvarAColor As Color
        Private mvarBColor As Color
        Private mvarCColor As Color
        Private mvarDColor As Color
        Private mvarEColor As Color
        Private mvarFColor As Color

        ''' <summary>
        ''' Created on first access by the StaticABCAnalysisCells property, so callers never receive
        ''' Nothing.
        ''' </summary>
        Private mvarABCAnalysisCells As StaticABCAnalysisCells
        ''' <summary>
        ''' Replaced by a freshly reset instance on every Init call, then filled in by
        ''' PrepareABCSummary.
        ''' </summary>
        Private mvarABCAnalysisSummary As StaticABCAnalysisSummary
        ''' <summary>
        ''' Created by Init with default targets. SetSimulation later overwrites its fields one by
        ''' one but never replaces the instance itself.
        ''' </summary>
        Private mvarABCAnalysisSimulation As StaticABCAnalysisSimulation


        ''' <summary>
        ''' Each style may stay Nothing. In that case the matching ForeColor, BackColor, BorderColor
        ''' and Font properties return fixed fallbacks instead of reading the style.
        ''' </summary>
        Private mvarStyleA As C1.Win.C1FlexGrid.CellStyle
        Private mvarStyleB As C1.Win.C1FlexGrid.CellStyle
        Private mvarStyleC As C1.Win.C1FlexGrid.CellStyle
        Private mvarStyleD As C1.Win.C1FlexGrid.CellStyle
        Private mvarStyleE As C1.Win.C1FlexGrid.CellStyle
        Private mvarStyleF As C1.Win.C1FlexGrid.CellStyle

        ''' <summary>
        ''' The parameter is ByRef but is only read. Statistics start as Nothing, so ParentSum
        ''' returns 0 until DescriptiveStatistics is assigned.
        ''' </summary>
        Public Sub New(ByRef MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)

            mvarQueryMeasure = MyQueryMeasure
            mvarDescriptiveStatistics = Nothing
            mvarArray = Nothing

            ' These defaults are the same colours that the BackColor properties fall back to when
            ' their style is Nothing.
            mvarAColor = Color.LightBlue
            mvarBColor = Color.Moccasin
            mvarCColor = Color.LightGray
            mvarDColor = Color.LightSteelBlue
            mvarEColor = Color.LightYellow
            mvarFColor = Color.LightPink

        End Sub

        Public Property StyleA() As C1.Win.C1FlexGrid.CellStyle
            Get
                Return mvarStyleA
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
                mvarStyleA = value
            End Set
        End Property

        Public ReadOnly Property ForeColorA() As Color
            Get
                ' The fore colour falls back to black for every segment, regardless of the
                ' segment's back colour.
                Return If(mvarStyleA Is Nothing, Color.Black, mvarStyleA.ForeColor)
            End Get
        End Property
        Public ReadOnly Property BackColorA() As Color
            Get
                Return If(mvarStyleA Is Nothing, Color.LightBlue, mvarStyleA.BackColor)
            End Get
        End Property
        Public ReadOnly Property BorderColorA() As Color
            Get
                ' Reads the border colour from the style's Border object. Without a style, every
                ' segment uses dark gray.
                Return If(mvarStyleA Is Nothing, Color.DarkGray, mvarStyleA.Border.Color)
            End Get
        End Property

        Public ReadOnly Property FontA() As Font
            Get
                ' Without a style, each call builds a new 8-point Tahoma font, so repeated calls
                ' return different Font objects.
                Return If(mvarStyleA Is Nothing, New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point), mvarStyleA.Font)
            End Get
        End Property

        Public Property StyleB() As C1.Win.C1FlexGrid.CellStyle
            Get
                Return mvarStyleB
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
                mvarStyleB = value
            End Set
        End Property
        Public ReadOnly Property ForeColorB() As Color
            Get
                Return If(mvarStyleB Is Nothing, Color.Black, mvarStyleB.ForeColor)
            End Get
        End Property
        Public ReadOnly Property BackColorB() As Color
            Get
                Return If(mvarStyleB Is Nothing, Color.Moccasin, mvarStyleB.BackColor)
            End Get
        End Property
        Public ReadOnly Property BorderColorB() As Color
            Get
                Return If(mvarStyleB Is Nothing, Color.DarkGray, mvarStyleB.Border.Color)
            End Get
        End Property

        Public ReadOnly Property FontB() As Font
            Get
                Return If(mvarStyleB Is Nothing, New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point), mvarStyleB.Font)
            End Get
        End Property

        Public Property StyleC() As C1.Win.C1FlexGrid.CellStyle
            Get
                Return mvarStyleC
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
                mvarStyleC = value
            End Set
        End Property
        Public ReadOnly Property ForeColorC() As Color
            Get
                Return If(mvarStyleC Is Nothing, Color.Black, mvarStyleC.ForeColor)
            End Get
        End Property
        Public ReadOnly Property BackColorC() As Color
            Get
                Return If(mvarStyleC Is Nothing, Color.LightGray, mvarStyleC.BackColor)
            End Get
        End Property
        Public ReadOnly Property BorderColorC() As Color
            Get
                Return If(mvarStyleC Is Nothing, Color.DarkGray, mvarStyleC.Border.Color)
            End Get
        End Property

        Public ReadOnly Property FontC() As Font
            Get
                Return If(mvarStyleC Is Nothing, New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point), mvarStyleC.Font)
            End Get
        End Property


        Public Property StyleD() As C1.Win.C1FlexGrid.CellStyle
            Get
                Return mvarStyleD
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
                mvarStyleD = value
            End Set
        End Property
        Public ReadOnly Property ForeColorD() As Color
            Get
                Return If(mvarStyleD Is Nothing, Color.Black, mvarStyleD.ForeColor)
            End Get
        End Property
        Public ReadOnly Property BackColorD() As Color
            Get
                Return If(mvarStyleD Is Nothing, Color.LightSteelBlue, mvarStyleD.BackColor)
            End Get
        End Property
        Public ReadOnly Property BorderColorD() As Color
            Get
                Return If(mvarStyleD Is Nothing, Color.DarkGray, mvarStyleD.Border.Color)
            End Get
        End Property

        Public ReadOnly Property FontD() As Font
            Get
                Return If(mvarStyleD Is Nothing, New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point), mvarStyleD.Font)
            End Get
        End Property

        Public Property StyleE() As C1.Win.C1FlexGrid.CellStyle
            Get
                Return mvarStyleE
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
                mvarStyleE = value
            End Set
        End Property
        Public ReadOnly Property ForeColorE() As Color
            Get
                Return If(mvarStyleE Is Nothing, Color.Black, mvarStyleE.ForeColor)
            End Get
        End Property
        Public ReadOnly Property BackColorE() As Color
            Get
                Return If(mvarStyleE Is Nothing, Color.LightYellow, mvarStyleE.BackColor)
            End Get
        End Property
        Public ReadOnly Property BorderColorE() As Color
            Get
                Return If(mvarStyleE Is Nothing, Color.DarkGray, mvarStyleE.Border.Color)
            End Get
        End Property

        Public ReadOnly Property FontE() As Font
            Get
                Return If(mvarStyleE Is Nothing, New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point), mvarStyleE.Font)
            End Get
        End Property

        Public Property StyleF() As C1.Win.C1FlexGrid.CellStyle
            Get
                Return mvarStyleF
            End Get
            Set(ByVal value As C1.Win.C1FlexGrid.CellStyle)
                mvarStyleF = value
            End Set
        End Property
        Public ReadOnly Property ForeColorF() As Color
            Get
                Return If(mvarStyleF Is Nothing, Color.Black, mvarStyleF.ForeColor)
            End Get
        End Property
        Public ReadOnly Property BackColorF() As Color
            Get
                Return If(mvarStyleF Is Nothing, Color.LightPink, mvarStyleF.BackColor)
            End Get
        End Property
        Public ReadOnly Property BorderColorF() As Color
            Get
                Return If(mvarStyleF Is Nothing, Color.DarkGray, mvarStyleF.Border.Color)
            End Get
        End Property

        Public ReadOnly Property FontF() As Font
            Get
                Return If(mvarStyleF Is Nothing, New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point), mvarStyleF.Font)
            End Get
        End Property

        Public ReadOnly Property StaticABCAnalysisSummary() As StaticABCAnalysisSummary
            Get
                Return mvarABCAnalysisSummary
            End Get
        End Property
        Public ReadOnly Property StaticABCAnalysisSimulation() As StaticABCAnalysisSimulation
            Get
                Return mvarABCAnalysisSimulation
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 while no statistics have been assigned. PrepareABCSummary copies this value
        ''' into the simulation.
        ''' </summary>
        Public ReadOnly Property ParentSum() As Double
            Get
                Return If(DescriptiveStatistics Is Nothing, 0, DescriptiveStatistics.Sum)
            End Get
        End Property        
        ''' <summary>
        ''' Before Init has created the simulation, this returns the SimulationType value that
        ''' corresponds to 0.
        ''' </summary>
        Public ReadOnly Property Simulation() As GarroTix.BIAnalysis.ABC.SimulationType
            Get
                Return If(mvarABCAnalysisSimulation Is Nothing, 0, mvarABCAnalysisSimulation.Simulation)
            End Get
        End Property
        ''' <summary>
        ''' Lazy creation lets AddRangeCell and PrepareABCSummary use the collection without first
        ''' checking it for Nothing.
        ''' </summary>
        Public ReadOnly Property StaticABCAnalysisCells() As StaticABCAnalysisCells
            Get
                If mvarABCAnalysisCells Is Nothing Then mvarABCAnalysisCells = New StaticABCAnalysisCells
                Return mvarABCAnalysisCells
            End Get
        End Property

        Public Property AColor() As Color
            Get
                Return mvarAColor
            End Get
            Set(ByVal Value As Color)
                ' The value is stored only when it differs from the current one; nothing else
                ' happens in either case.
                If Not mvarAColor.Equals(Value) Then
                    mvarAColor = Value
                End If
            End Set
        End Property

        Public Property BColor() As Color
            Get
                Return mvarBColor
            End Get
            Set(ByVal Value As Color)
                If Not mvarBColor.Equals(Value) Then
                    mvarBColor = Value
                End If
            End Set
        End Property

        Public Property CColor() As Color
            Get
                Return mvarCColor
            End Get
            Set(ByVal Value As Color)
                If Not mvarCColor.Equals(Value) Then
                    mvarCColor = Value
                End If
            End Set
        End Property

        Public Property DColor() As Color
            Get
                Return mvarDColor
            End Get
            Set(ByVal Value As Color)
                If Not mvarDColor.Equals(Value) Then
                    mvarDColor = Value
                End If
            End Set
        End Property

        Public Property EColor() As Color
            Get
                Return mvarEColor
            End Get
            Set(ByVal Value As Color)
                If Not mvarEColor.Equals(Value) Then
                    mvarEColor = Value
                End If
            End Set
        End Property

        Public Property FColor() As Color
            Get
                Return mvarFColor
            End Get
            Set(ByVal Value As Color)
                If Not mvarFColor.Equals(Value) Then
                    mvarFColor = Value
                End If
            End Set
        End Property

        Public ReadOnly Property QueryMeasure() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
            Get
                Return mvarQueryMeasure
            End Get
        End Property

        ''' <summary>
        ''' StaticABCAnalysisMeasures looks measures up by this name.
        ''' </summary>
        Public ReadOnly Property UniqueName() As String
            Get
                Return mvarQueryMeasure.MeasureName
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Return mvarQueryMeasure.MeasureCaption
            End Get
        End Property

        Public Property Array() As System.Array
            Get
                Return mvarArray
            End Get
            Set(ByVal value As System.Array)
                mvarArray = value
            End Set
        End Property

        Public Property DescriptiveStatistics() As GarroTix.Math.Statistics.DescriptiveStatistics
            Get
                Return mvarDescriptiveStatistics
            End Get
            Set(ByVal value As GarroTix.Math.Statistics.DescriptiveStatistics)
                mvarDescriptiveStatistics = value
            End Set
        End Property

        ''' <summary>
        ''' Every call turns on filtering for the given grid. The new cell keeps a reference back to
        ''' this measure and is appended to the end of the collection. The order of these calls
        ''' therefore decides which cells PrepareABCSummary puts into A, B and C.
        ''' </summary>
        Friend Sub AddRangeCell(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
            MySourceGrid.AllowFiltering = True
            Dim MyABCAnalysisCell As StaticABCAnalysisCell = New StaticABCAnalysisCell(Me, MySourceGrid, MyRow, MyColumn, MyCellValue)
            Me.StaticABCAnalysisCells.Add(MyABCAnalysisCell)
        End Sub
        ''' <summary>
        ''' Copies the incoming values field by field into the existing simulation object, so any
        ''' reference previously obtained through StaticABCAnalysisSimulation sees the new targets.
        ''' ParentSum and RunningSum are not copied; they keep whatever PrepareABCSummary last set.
        ''' </summary>
        Friend Sub SetSimulation(ByRef MyABCAnalysisSimulation As StaticABCAnalysisSimulation)

            mvarABCAnalysisSimulation.SegmentNumber_A = MyABCAnalysisSimulation.SegmentNumber_A
            mvarABCAnalysisSimulation.SegmentNumber_B = MyABCAnalysisSimulation.SegmentNumber_B
            mvarABCAnalysisSimulation.SegmentNumber_C = MyABCAnalysisSimulation.SegmentNumber_C
            mvarABCAnalysisSimulation.SegmentNumber_D = MyABCAnalysisSimulation.SegmentNumber_D
            mvarABCAnalysisSimulation.SegmentNumber_E = MyABCAnalysisSimulation.SegmentNumber_E
            mvarABCAnalysisSimulation.SegmentNumber_F = MyABCAnalysisSimulation.SegmentNumber_F

            mvarABCAnalysisSimulation.SegmentContribution_A = MyABCAnalysisSimulation.SegmentContribution_A
            mvarABCAnalysisSimulation.SegmentContribution_B = MyABCAnalysisSimulation.SegmentContribution_B
            mvarABCAnalysisSimulation.SegmentContribution_C = MyABCAnalysisSimulation.SegmentContribution_C
            mvarABCAnalysisSimulation.SegmentContribution_D = MyABCAnalysisSimulation.SegmentContribution_D
            mvarABCAnalysisSimulation.SegmentContribution_E = MyABCAnalysisSimulation.SegmentContribution_E
            mvarABCAnalysisSimulation.SegmentContribution_F = MyABCAnalysisSimulation.SegmentContribution_F

            mvarABCAnalysisSimulation.Simulation = MyABCAnalysisSimulation.Simulation

        End Sub
        ''' <summary>
        ''' Discards any earlier summary and simulation. Segment counts default to 5, 15 and 80, and
        ''' contributions to 30, 50 and 20, so each set sums to 100. D, E and F are zero.
        ''' </summary>
        Friend Sub Init()

            mvarABCAnalysisSummary = New StaticABCAnalysisSummary
            mvarABCAnalysisSummary.Reset()

            mvarABCAnalysisSimulation = New StaticABCAnalysisSimulation
            mvarABCAnalysisSimulation.Reset()

            mvarABCAnalysisSimulation.SegmentNumber_A = 5
            mvarABCAnalysisSimulation.SegmentNumber_B = 15
            mvarABCAnalysisSimulation.SegmentNumber_C = 80
            mvarABCAnalysisSimulation.SegmentNumber_D = 0
            mvarABCAnalysisSimulation.SegmentNumber_E = 0
            mvarABCAnalysisSimulation.SegmentNumber_F = 0

            ' The cumulative contributions, 30 for A and then 80 after adding B, match the fixed
            ' 30% and 80% cut points that PrepareABCSummary uses.
            mvarABCAnalysisSimulation.SegmentContribution_A = 30
            mvarABCAnalysisSimulation.SegmentContribution_B = 50
            mvarABCAnalysisSimulation.SegmentContribution_C = 20
            mvarABCAnalysisSimulation.SegmentContribution_D = 0
            mvarABCAnalysisSimulation.SegmentContribution_E = 0
            mvarABCAnalysisSimulation.SegmentContribution_F = 0

        End Sub
        Friend Sub PrepareABCSummary()

            ' With no cells, the method returns and leaves the summary and simulation exactly as
            ' they were.
            If Me.StaticABCAnalysisCells.Count <= 0 Then
                Return
            End If

            ' Only RunningSum is cleared here. The "not yet found" test for A below relies on
            ' SegmentValue_A being 0 on entry, as a fresh summary from Init leaves it.
            mvarABCAnalysisSummary.RunningSum = 0

            Dim MyCell As StaticABCAnalysisCell

            ' First pass: the grand total is needed before any threshold can be tested in the
            ' second pass.
            For Each MyABCAnalysisCell As StaticABCAnalysisCell In Me.StaticABCAnalysisCells
                mvarABCAnalysisSummary.RunningSum += MyABCAnalysisCell.Value
            Next

            Dim mySum As Double = 0.0
            Dim MyBFound As Boolean = False
            Dim i As Integer = 0
            ' Example with values 50, 30, 10, 10 (total 100). At i=1 the running sum is 50, which
            ' is at least 30, so A gets count 1 and value 50. At i=2 the running sum is 80, which
            ' reaches 80, so B gets count 2-1=1 and value 80-50=30. C then gets the remaining 2
            ' cells and a value of 20.
            For Each MyCell In Me.StaticABCAnalysisCells
                i = i + 1
                mySum += MyCell.Value

                If mvarABCAnalysisSummary.SegmentValue_A = 0 Then
                    ' The 30% and 80% thresholds are fixed here and do not read the simulation's
                    ' contribution values.
                    If mySum >= 0.3 * mvarABCAnalysisSummary.RunningSum Then
                        mvarABCAnalysisSummary.SegmentNumber_A = i
                        mvarABCAnalysisSummary.SegmentValue_A = mySum
                    End If
                End If

                ' B is tested in the same iteration, after A. So one cell that crosses both
                ' thresholds sets both at the same i. For values 90 and 10: A gets count 1 and
                ' value 90, B gets count 0 and value 0, and C gets count 1 and value 10.
                If Not MyBFound Then
                    If mySum >= 0.8 * mvarABCAnalysisSummary.RunningSum Then
                        MyBFound = True
                        mvarABCAnalysisSummary.SegmentNumber_B = (i - mvarABCAnalysisSummary.SegmentNumber_A)
                        mvarABCAnalysisSummary.SegmentValue_B = (mySum - mvarABCAnalysisSummary.SegmentValue_A)
                    End If
                End If

            Next

            ' C is whatever remains, so the A, B and C counts add up to the cell count and their
            ' values add up to RunningSum. With a non-negative total, the last cell always reaches
            ' both thresholds, so A and B are always set before this point.
            mvarABCAnalysisSummary.SegmentNumber_C = (Me.StaticABCAnalysisCells.Count - (mvarABCAnalysisSummary.SegmentNumber_A + mvarABCAnalysisSummary.SegmentNumber_B))
            mvarABCAnalysisSummary.SegmentValue_C = (mvarABCAnalysisSummary.RunningSum - (mvarABCAnalysisSummary.SegmentValue_A + mvarABCAnalysisSummary.SegmentValue_B))

            i = 0

            ' The simulation receives the same parent sum and cell total as the summary, so both
            ' describe the same data.
            mvarABCAnalysisSimulation.ParentSum = Me.ParentSum
            mvarABCAnalysisSimulation.RunningSum = mvarABCAnalysisSummary.RunningSum


        End Sub

    End Class

End Namespace
