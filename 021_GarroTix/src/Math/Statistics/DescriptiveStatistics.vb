Option Explicit On

Imports System.Runtime.InteropServices
Imports GarroTix.Math.Statistics.Frequency


Namespace Math.Statistics
    <CLSCompliant(False)>
    Public Class DescriptiveStatistics

#Region "Useful functions to easy use this class"

        ''' <summary> Use linear regression to calculate a new value depending ONLY on the correlation of ValuesY </summary>
        ''' <param name="ValuesY"> The values to use in the calculation </param>
        ''' <returns> Returns the predicted value and other statistical information on the linear regression model </returns>
        Public Shared Function LinearRegression(ByVal ValuesY() As Double) As LinearRegressionInfo
            ' In the single-series fit, X is the array index I. Values 2, 4, 6 at indices 0, 1, 2
            ' give SumX 3 and SumY 12, then Sxx 2, Sxy 4 and Syy 8. That gives slope 2, intercept
            ' 2, RSquare 1 and Forecast (3 + 1) * 2 + 2 = 10.
            Dim MyValueCount As Integer = UBound(ValuesY) - LBound(ValuesY) + 1
            Dim MyX(MyValueCount - 1) As Double
            Dim Sxy, Sxx, Syy As Double
            Dim I As Integer
            Dim MySlope As Double
            Dim MySumX, MySumY As Double
            Dim MySumXSquare, MySumYSquare, MySumXY As Double
            Dim MyResult As LinearRegressionInfo

            'Initialize values X
            For I = LBound(ValuesY) To UBound(ValuesY)
                MyX(I) = ValuesY(I)
            Next I

            For I = LBound(ValuesY) To UBound(ValuesY)
                MySumX += I
                MySumY += MyX(I)
                MySumXSquare += (I * I)
                MySumYSquare += (MyX(I) * MyX(I))
                MySumXY += (MyX(I) * I)
            Next I

            Sxy = MySumXY - (MySumX * MySumY / MyValueCount)
            Sxx = MySumXSquare - (MySumX * MySumX / MyValueCount)
            Syy = MySumYSquare - (MySumY * MySumY / MyValueCount)

            ' Double division does not throw. With fewer than two values, or with all X equal, Sxx
            ' is 0 and the slope becomes NaN or Infinity. That value then carries into Intercept,
            ' Forecast and RSquare.
            MySlope = Sxy / Sxx

            MyResult.Slope = MySlope
            MyResult.Intercept = (MySumY - MySlope * MySumX) / MyValueCount
            MyResult.Forecast = (MyValueCount + 1) * MyResult.Slope + MyResult.Intercept
            ' When all Y are equal, Sxy and Syy are both 0, so RSquare is NaN while the slope is
            ' 0.
            MyResult.RSquare = (Sxy * Sxy) / (Sxx * Syy)

            Return MyResult
        End Function

        ''' <summary> Use linear regression to calculate a new value depending on the positions of the values </summary>
        ''' <param name="ValuesX">The values of the X-Axis</param>
        ''' <param name="ValuesY">The values of the Y-Axis</param>
        ''' <returns> Returns the predicted value and other statistical information on the linear regression model </returns>
        Public Shared Function LinearRegression(ByVal ValuesX() As Double, ByVal ValuesY() As Double) As LinearRegressionInfo
            ' The count comes from ValuesY. ValuesX needs at least that many elements, and extra X
            ' values are ignored.
            Dim MyValueCount As Integer = UBound(ValuesY) - LBound(ValuesY) + 1
            Dim MyX(MyValueCount - 1) As Double
            Dim Sxy, Sxx, Syy As Double
            Dim I As Integer
            Dim MySlope As Double
            Dim MySumX, MySumY As Double
            Dim MySumXSquare, MySumYSquare, MySumXY As Double
            Dim MyResult As LinearRegressionInfo

            'Initialize values X
            For I = LBound(ValuesY) To UBound(ValuesY)
                MyX(I) = ValuesY(I)
            Next I

            For I = LBound(ValuesY) To UBound(ValuesY)
                MySumX += ValuesX(I)
                MySumY += MyX(I)
                MySumXSquare += (System.Math.Pow(ValuesX(I), 2))
                MySumYSquare += (System.Math.Pow(MyX(I), 2))
                MySumXY += (MyX(I) * ValuesX(I))
            Next I

            Sxy = MySumXY - (MySumX * MySumY / MyValueCount)
            Sxx = MySumXSquare - (MySumX * MySumX / MyValueCount)
            Syy = MySumYSquare - (MySumY * MySumY / MyValueCount)

            MySlope = Sxy / Sxx

            MyResult.Slope = MySlope
            MyResult.Intercept = (MySumY - MySlope * MySumX) / MyValueCount
            ' Forecast is the line evaluated at x = Count + 1, whatever X values were passed in.
            ' For 3 values that is x = 4.
            MyResult.Forecast = (MyValueCount + 1) * MyResult.Slope + MyResult.Intercept
            MyResult.RSquare = (Sxy * Sxy) / (Sxx * Syy)

            Return MyResult
        End Function

        ''' <summary> Calculates the correlation coefficient for the values inside the array </summary>
        ''' <param name="Values">The values to use for the calculation</param>
        ''' <returns>Returns the correlation coefficient</returns>
        Public Overloads Shared Function CorrelationCoefficient(ByVal Values(,) As Double) As Double
            Dim I As Integer
            Dim W As Double        ' That is the factor to apply for weighting the Values
            Dim WValues As Double   ' That's the value of the sum of the weighted values
            Dim WSquareValues As Double
            Dim WValuesSquare As Double 'That is the second sum of weighted values
            Dim WTotalSquare As Double ' That's the value of the square sum total
            Dim WTotalXY As Double
            Dim WCount As Double      ' That counts the weight values ( equal to number of elements, if weight is always 1

            Dim WVariance As Double
            Dim denominator As Double
            Dim Result As Double

            'Check if Values is valid
            If IsValidArray(Values) = True And Values.GetUpperBound(0) > 1 Then
                ' Calculate the result

                WValues = 0
                WSquareValues = 0
                WValuesSquare = 0
                WTotalSquare = 0
                WTotalXY = 0
                WCount = 0


                For I = Values.GetLowerBound(0) To Values.GetUpperBound(0)
                    W = 1

                    WValues += Values(I, 0) * W
                    WSquareValues += Values(I, 0) * Values(I, 0) * W

                    WValuesSquare += Values(I, 1) * W
                    WTotalSquare += Values(I, 1) * Values(I, 1) * W

                    WTotalXY += Values(I, 0) * Values(I, 1) * W
                    WCount += W

                Next I

                WVariance = WTotalXY - (WValues * WValuesSquare) / WCount

                ' Calculate the denominator
                denominator = System.Math.Sqrt((WSquareValues - WValues * WValues / WCount) * (WTotalSquare - WValuesSquare * WValuesSquare / WCount))

                If denominator <> 0 Then
                    Result = WVariance / denominator
                Else
                    'we have to be carefull here because we are talking about a maybe terible mistake...
                End If

            Else
                'Not a valid array, so we return the max double value
                Result = Double.MaxValue
            End If


            Return Result
        End Function

        ''' <summary> Calculates the correlation coefficient for the values inside the array </summary>
        ''' <param name="Values">The values to use for the calculation</param>
        ''' <param name="ColumnX">The column index of the X-Values</param>
        ''' <param name="ColumnY">The column index of the Y-Values</param>
        ''' <param name="WeightFactor">The weight factor to apply to the values (WeightEqual for all values without influence)</param>
        ''' <returns>Returns the correlation coefficient</returns>
        Public Overloads Shared Function CorrelationCoefficient(ByVal Values(,) As Double, ByVal ColumnX As Integer, ByVal ColumnY As Integer,
                                                                ByVal WeightFactor As CorrelationWeightFactorEnum) As Double
            Dim I As Integer
            Dim W As Double        ' That is the factor to apply for weighting the Values
            Dim WValuesX As Double   ' That's the value of the sum of the weighted values
            Dim WSquareValuesX As Double
            Dim WValuesYSquare As Double 'That is the sum of weighted Y-values
            Dim WTotalSquareY As Double ' That's the value of the square sum total
            Dim WTotalXY As Double
            Dim WCount As Double      ' That counts the weight values ( equal to number of elements, if weight is always 1

            Dim WVariance As Double
            Dim denominator As Double
            Dim Result As Double

            'Check if Values is valid
            If IsValidArray(Values) = True And Values.GetUpperBound(0) > 1 Then
                ' Calculate the result

                WValuesX = 0
                WSquareValuesX = 0
                WValuesYSquare = 0
                WTotalSquareY = 0
                WTotalXY = 0
                WCount = 0

                'Check the indexes first to avoid errors
                If ColumnX < 0 Then
                    ColumnX = 0
                End If
                If ColumnX > Values.GetUpperBound(1) Then
                    ColumnX = 0
                End If

                If ColumnY < 0 Then
                    ColumnY = 1
                End If
                If ColumnY > Values.GetUpperBound(1) Then
                    ColumnY = 1
                End If


                For I = Values.GetLowerBound(0) To Values.GetUpperBound(0)

                    ' Weights are absolute reciprocals, so a negative value never flips the sign
                    ' of a term. A zero value gets weight 1 instead of dividing by zero. With X =
                    ' -4, WeightX gives W = 0.25 and WeightXSquare gives 0.0625. An enum value
                    ' outside the list keeps the previous row's W, which is 0 on the first row.
                    Select Case WeightFactor
                        Case CorrelationWeightFactorEnum.WeightEqual
                            W = 1
                        Case CorrelationWeightFactorEnum.WeightX
                            If Values(I, ColumnX) <> 0 Then
                                W = System.Math.Abs(1 / Values(I, ColumnX))
                            Else
                                W = 1
                            End If
                        Case CorrelationWeightFactorEnum.WeightXSquare
                            If Values(I, ColumnX) * Values(I, ColumnX) <> 0 Then
                                W = System.Math.Abs(1 / (Values(I, ColumnX) * Values(I, ColumnX)))
                            Else
                                W = 1
                            End If
                        Case CorrelationWeightFactorEnum.WeightY
                            If Values(I, ColumnY) <> 0 Then
                                W = System.Math.Abs(1 / Values(I, ColumnY))
                            Else
                                W = 1
                            End If
                        Case CorrelationWeightFactorEnum.WeightYSquare
                            If Values(I, ColumnY) * Values(I, ColumnY) <> 0 Then
                                W = System.Math.Abs(1 / (Values(I, ColumnY) * Values(I, ColumnY)))
                            Else
                                W = 1
                            End If
                    End Select


                    WValuesX += Values(I, ColumnX) * W
                    WSquareValuesX += Values(I, ColumnX) * Values(I, ColumnX) * W

                    WValuesYSquare += Values(I, ColumnY) * W
                    WTotalSquareY += Values(I, ColumnY) * Values(I, ColumnY) * W

                    WTotalXY += Values(I, ColumnX) * Values(I, ColumnY) * W
                    WCount += W
                Next I

                ' This is the weighted co-deviation sum Σwxy − (Σwx)(Σwy)/Σw. The denominator is
                ' the square root of the matching X and Y terms, which gives a weighted Pearson
                ' coefficient between -1 and 1.
                WVariance = WTotalXY - (WValuesX * WValuesYSquare) / WCount

                ' Calculate the denominator
                denominator = System.Math.Sqrt((WSquareValuesX - WValuesX * WValuesX / WCount) * (WTotalSquareY - WValuesYSquare * WValuesYSquare / WCount))

                If denominator <> 0 Then
                    Result = WVariance / denominator
                Else
                    'we have to be carefull here because we are talking about a maybe terible mistake...
                End If

            Else
                'Not a valid array, so we return the max double value
                Result = Double.MaxValue
            End If


            Return Result

        End Function

        ''' <summary> Calculates the ANalysis Of VAriance for the given values (Y-Values) of X-Levels with Y-Series</summary>
        ''' <param name="ValuesY">The values to calculate. First dimension is X-Level, second dimension is Y-Series</param>
        ''' <param name="VarianceTotal">Returns the Total Variance</param>
        ''' <param name="VarianceTreatment">Returns the Variance Treatment (between XLevels, or Inter-Class Variance)</param>
        ''' <param name="VarianceError">Returns the Variance of Error (inside Classes, or Intra-Class Variance)</param>
        ''' <param name="SquareSumTotal">Returns the Total Square Sum</param>
        ''' <param name="SquareSumTreatment">Returns the Square Sum Treatment (between XLevels, or Inter-Class Square Sum)</param>
        ''' <param name="SquareSumError">Returns the Square Sum Error (inside Classes, or Itra-Class Square Sum)</param>
        ''' <param name="DegreesOfFreedomTotal">Returns the Degrees Of Freedom Total</param>
        ''' <param name="DegreesOfFreedomTreatment">Returns the Degrees Of Freedom Treatment (between XLevels, or Inter-Class Degrees Of Freedom)</param>
        ''' <param name="DegreesOfFreedomError">Returns the Degrees Of Freedom Error (inside Classes, or Itra-Class Degrees Of Freedom)</param>
        ''' <returns>Returns the Fisher Factor. If this is bigger than 1, there is a major correlation between the classes and different in the variance</returns>
        Public Shared Function ANOVA(ByVal ValuesY(,) As Double,
                                     ByRef VarianceTotal As Double, ByRef VarianceTreatment As Double, ByRef VarianceError As Double,
                                     ByRef SquareSumTotal As Double, ByRef SquareSumTreatment As Double, ByRef SquareSumError As Double,
                                     ByRef DegreesOfFreedomTotal As Integer, ByRef DegreesOfFreedomTreatment As Integer,
                                     ByRef DegreesOfFreedomError As Integer) As Double
            ' These arrays are indexed by the second dimension, so they hold one entry per column,
            ' summed over every row. Each mean divides by NumberOfRows, so every column must be
            ' filled for every row.
            Dim XSumValues(UBound(ValuesY, 2)) As Double   'row sum
            Dim XAvgValues(UBound(ValuesY, 2)) As Double	  'row average
            Dim GrandAvgValue As Double     'total average
            ' The value returned as Fisher is VarianceTreatment divided by VarianceError.
            Dim Fisher As Double
            Dim I, J As Integer
            Dim NumberOfRows, NumberOfColumns As Integer
            Dim GrandSum As Double
            Dim RowAvg() As Double

            NumberOfRows = UBound(ValuesY, 1) + 1
            NumberOfColumns = UBound(ValuesY, 2) + 1

            ' Calculate row averages
            For I = 0 To UBound(ValuesY, 2)
                For J = 0 To UBound(ValuesY, 1)
                    XSumValues(I) += ValuesY(J, I)
                Next J
                XAvgValues(I) = XSumValues(I) / NumberOfRows
            Next I


            ' Calculate Sum of the ANOVA table
            For I = 0 To UBound(XSumValues)
                GrandSum += XSumValues(I)
            Next I
            ' Calculate the grand average
            GrandAvgValue = GrandSum / (NumberOfRows * NumberOfColumns)
            ' Calculate Degress of Freedom for this design
            ' Calculate Degrees of Freedom for Error
            DegreesOfFreedomError = NumberOfColumns * (NumberOfRows - 1)
            ReDim RowAvg(UBound(ValuesY, 2))
            SquareSumTotal = 0
            SquareSumTreatment = 0
            SquareSumError = 0
            ' Calculate Total Square Sum and Square Sum Error
            For I = 0 To UBound(ValuesY, 2)              ' iterate columns
                For J = 0 To UBound(ValuesY, 1)
                    SquareSumTotal += (ValuesY(J, I) - GrandAvgValue) ^ 2
                    RowAvg(I) += (ValuesY(J, I) - XAvgValues(I)) ^ 2
                Next J
                ' Each column mean is compared with the grand mean. The sum is multiplied by
                ' NumberOfRows below because each mean stands for that many values.
                SquareSumTreatment += (XAvgValues(I) - GrandAvgValue) ^ 2
                SquareSumError += RowAvg(I)
            Next I

            ' A single row makes DegreesOfFreedomError 0, and a single column does the same to the
            ' treatment DF. The division is Double, so the variance becomes NaN or Infinity
            ' instead of throwing.
            VarianceError = SquareSumError / DegreesOfFreedomError

            ' Multiply by the number of replicates
            SquareSumTreatment = SquareSumTreatment * NumberOfRows
            ' With 2 rows and 3 columns, error DF is 3 * (2 - 1) = 3, treatment DF is 2 and total
            ' DF is 5. Error plus treatment always equals total.
            DegreesOfFreedomTreatment = NumberOfColumns - 1
            VarianceTreatment = SquareSumTreatment / DegreesOfFreedomTreatment

            ' Calculate Total Degrees of Freedom
            DegreesOfFreedomTotal = NumberOfRows * NumberOfColumns - 1

            ' Calculate Total Variance
            VarianceTotal = SquareSumTotal / (DegreesOfFreedomTotal)

            ' Retrieve Fisher F-Test Value
            Fisher = VarianceTreatment / VarianceError

            ' Return FTest
            Return Fisher
        End Function

        ''' <summary>
        ''' Returns True only for two or more columns, within MAX_ELEMENTS in both dimensions. A
        ''' single column falls through to the default False. Nothing raises inside the Try and also
        ''' yields False.
        ''' </summary>
        Private Shared Function IsValidArray(ByVal Values(,) As Double) As Boolean

            Try
                If Values.GetUpperBound(1) > 0 Then
                    If Values.GetUpperBound(0) < MAX_ELEMENTS And Values.GetUpperBound(1) < MAX_ELEMENTS Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try

        End Function


#End Region


#Region "Class internal Declarations"
        Private Const MAX_ELEMENTS As Integer = Integer.MaxValue - 1
        ''' <summary>
        ''' This is the lower limit for the range count and the default when none is given.
        ''' </summary>
        Private Const MIN_RANGES As Integer = 10                     'Minimum number of Data-Ranges

        ''' <summary>
        ''' Holds the result of a least-squares fit y = Slope * x + Intercept. Forecast is that line
        ''' at x = Count + 1, and RSquare is Sxy² / (Sxx * Syy).
        ''' </summary>
        Public Structure LinearRegressionInfo
            Dim Slope As Double
            Dim Intercept As Double
            Dim Forecast As Double
            Dim RSquare As Double
        End Structure

        Public Enum CorrelationWeightFactorEnum As Integer
            WeightEqual = 0           'Weight is always 1
            WeightX = 1               'Weight is 1/X
            WeightXSquare = 2         'Weight is 1/X²
            WeightY = 3               'Weight is 1/Y
            WeightYSquare = 4         'Weight is 1/Y²
        End Enum

#End Region

        '------------------ Local Events
        Public Event CalculationStarted()
        Public Event CalculationComplete(ByVal Milliseconds As Long)
        ''' <summary>
        ''' CalculateError is raised when a calculation runs on invalid data and when a moment
        ''' property gets Index &lt;= 0. When SetData rejects short or mismatched input it only
        ''' leaves IsValidData False and raises nothing.
        ''' </summary>
        Public Event CalculationError()

        '------------------ Local Constructors
        Public Sub New()

            MyBase.New()
            ResetAll()
            ' ResetAll does not touch mvarRangeCount, so this default stays in place for the
            ' SetData call.
            mvarRangeCount = MIN_RANGES
        End Sub

        Public Sub New(ByVal ValuesX() As Double, ByVal ValuesY() As Double)

            MyBase.New()

            ResetAll()
            mvarRangeCount = MIN_RANGES
            SetData(ValuesX, ValuesY)
        End Sub

        Public Sub New(ByVal ValuesX() As Double, ByVal ValuesY() As Double, ByVal RangeCount As Integer)

            MyBase.New()

            ResetAll()
            ' The RangeCount overloads of SetData set and clamp mvarRangeCount themselves, so it
            ' is not defaulted here.
            SetData(ValuesX, ValuesY, RangeCount)

        End Sub

        Public Sub New(ByVal ValuesY() As Double)
            MyBase.New()
            ResetAll()
            mvarRangeCount = MIN_RANGES
            SetData(ValuesY)
        End Sub

        Public Sub New(ByVal ValuesY() As Double, ByVal RangeCount As Integer)

            MyBase.New()

            ResetAll()
            SetData(ValuesY, RangeCount)

        End Sub


        Public Sub New(ByVal Values(,) As Double)
            MyBase.New()
            ResetAll()
            mvarRangeCount = MIN_RANGES
            SetData(Values)
        End Sub

        Public Sub New(ByVal Values(,) As Double, ByVal RangeCount As Integer)

            MyBase.New()

            ResetAll()
            SetData(Values, RangeCount)

        End Sub


#Region " Public  Properties "

        Public ReadOnly Property RegressionLineParameters() As LinearRegressionInfo
            Get
                Return mvarLinearRegressionInfo
            End Get
        End Property

        Public ReadOnly Property IsValidData() As Boolean
            Get
                Return mvarIsValidData
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return mvarCount
            End Get
        End Property

        Public ReadOnly Property Sum() As Double
            Get
                Return mvarSum
            End Get
        End Property

        Public ReadOnly Property Min() As Double
            Get
                Return mvarMinimum
            End Get
        End Property

        Public ReadOnly Property Max() As Double
            Get
                Return mvarMaximum
            End Get
        End Property

        Public ReadOnly Property MeanAverage() As Double
            Get
                Return mvarMeanAverage
            End Get
        End Property

        Public ReadOnly Property MeanGeometric() As Double
            Get
                Return mvarMeanGeometric
            End Get
        End Property

        Public ReadOnly Property MeanHarmonic() As Double
            Get
                Return mvarMeanHarmonic
            End Get
        End Property

        Public ReadOnly Property Median() As Double
            Get
                Return mvarMedian
            End Get
        End Property

        ''' <summary>Calculates the (central or algebraic) moment of the given momentum</summary>
        ''' <returns>Returns the momentum value (Sum(Value*AVG exp Index))</returns>
        Default Public ReadOnly Property MomentAlgebraic(ByVal Index As Integer) As Double
            Get
                ' This is the default property, so instance(k) reads it. Each term multiplies a
                ' value by Mean^Index, so the result equals Sum * Mean^Index. Values 1, 2, 3 with
                ' Index 2 give 6 * 4 = 24.
                Dim Sum As Double
                Dim I As Integer

                'Check some conditions we don't allow regardig to stupid4 values (as never should be)
                If Index <= 0 Then
                    RaiseEvent CalculationError()
                    ' Exit Property returns the Double default, so an invalid Index reads as 0
                    ' after the error event.
                    Exit Property
                End If


                For I = LBound(mvarValuesY) To UBound(mvarValuesY)
                    Sum += mvarValuesY(I) * System.Math.Pow(mvarMeanAverage, Index)
                Next I

                Return Sum
            End Get
        End Property

        ''' <summary>Calculates the central moment of the given momentum</summary>
        ''' <returns>Returns the momentum value (Sum(Value-AVG exp Index))</returns>
        Public ReadOnly Property MomentCentral(ByVal Index As Integer) As Double
            Get
                ' Index 1 sums to about 0, and Index 2 gives (Count - 1) * Variance. Values 1, 2,
                ' 3 give 2.
                Dim Sum As Double
                Dim I As Integer

                'Check some conditions we don't allow regardig to stupid4 values (as never should be)
                If Index <= 0 Then
                    RaiseEvent CalculationError()
                    Exit Property
                End If


                For I = LBound(mvarValuesY) To UBound(mvarValuesY)
                    Sum += System.Math.Pow(mvarValuesY(I) - mvarMeanAverage, Index)
                Next I

                Return Sum
            End Get
        End Property

        Public ReadOnly Property StdDev() As Double
            Get
                Return mvarStdDev
            End Get
        End Property

        Public ReadOnly Property Variance() As Double
            Get
                Return mvarVariance
            End Get
        End Property

        Public ReadOnly Property Kurtosis() As Double
            Get
                Return mvarKurtosis
            End Get
        End Property

        Public ReadOnly Property Skew() As Double
            Get
                Return mvarSkew
            End Get
        End Property

        Public ReadOnly Property StandardMedianError() As Double
            Get
                Return mvarStandardMedianError
            End Get
        End Property

        Public ReadOnly Property Area68ExpectedCount() As Integer
            Get
                Return mvarArea68ExpectedCount
            End Get
        End Property

        Public ReadOnly Property Area68TrueCount() As Integer
            Get
                Return mvarArea68TrueCount
            End Get
        End Property

        Public ReadOnly Property Area95ExpectedCount() As Integer
            Get
                Return mvarArea95ExpectedCount
            End Get
        End Property

        Public ReadOnly Property Area95TrueCount() As Integer
            Get
                Return mvarArea95TrueCount
            End Get
        End Property

        Public ReadOnly Property FrequencyInfo() As Frequency
            Get
                ' This is built anew on every read from the arrays current at that moment, so it
                ' follows the latest SetData.
                Return (New Frequency(mvarDataRanges, mvarFrequencyValues, mvarMeanAverage, mvarMedian, mvarStdDev))
            End Get
        End Property



#End Region

#Region " Public Sub New "

        '------------------ Public methods
        Public Overloads Sub SetData(ByVal ValuesX() As Double, ByVal ValuesY() As Double)
            ResetAll()

            ' Fewer than four values (upper bound below 3), or upper bounds that differ, leave the
            ' object invalid.
            If UBound(ValuesX) < 3 Then Exit Sub

            If UBound(ValuesX) = UBound(ValuesY) Then
                mvarIsValidData = True

                ' Array assignment stores references. Later changes the caller makes to these
                ' arrays show up in the stored data, but not in the statistics until SetData runs
                ' again.
                mvarValuesX = ValuesX
                mvarValuesY = ValuesY

                mvarCount = UBound(ValuesY) - LBound(ValuesY) + 1

                CalculateStatistics()
            End If
        End Sub

        Public Overloads Sub SetData(ByVal ValuesX() As Double, ByVal ValuesY() As Double, ByVal RangeCount As Integer)
            ResetAll()

            ' This overload needs five values (upper bound above 3), one more than the
            ' two-argument form.
            If UBound(ValuesX) <= 3 Then Exit Sub
            mvarRangeCount = RangeCount
            ' The range count is capped at the value count first and then raised to MIN_RANGES, so
            ' the later step wins. 6 values with RangeCount 20 end at 10.
            If mvarRangeCount > UBound(ValuesY) - LBound(ValuesY) + 1 Then
                mvarRangeCount = UBound(ValuesY) - LBound(ValuesY) + 1
            End If

            If mvarRangeCount < MIN_RANGES Then
                mvarRangeCount = MIN_RANGES
            End If

            If UBound(ValuesX) = UBound(ValuesY) Then
                mvarIsValidData = True

                mvarValuesX = ValuesX
                mvarValuesY = ValuesY

                mvarCount = UBound(mvarValuesX) - LBound(mvarValuesX) + 1

                CalculateStatistics()
            End If
        End Sub


        ''' <summary> Set the Data-Array, to be adapted as double-array. New data replaces existing Data </summary>
        ''' <param name="MyData">The data to process, may or may not be same array-type like the own data, and has to be at least 3 elements long</param>
        Public Overloads Sub SetData(ByRef MyData As System.Array)
            Dim I, J, Count, Index As Integer
            Dim MyNewData() As Double
            Dim ValuesX() As Double
            'First, check if we have valid data
            ResetAll()
            ' Three elements pass this check, but the two-array overload called at the end drops
            ' anything below four.
            If MyData.Length < 3 Then
                Exit Sub
            End If

            ' Retrieve information on the array and create the data
            Count = MyData.Length
            ReDim MyNewData(Count - 1)
            ReDim ValuesX(Count - 1)
            ' MyData must be two-dimensional, because GetLowerBound(1) fails on a one-dimensional
            ' array. Elements are converted to Double and flattened row by row, and X is the
            ' running position.
            For I = MyData.GetLowerBound(0) To MyData.GetUpperBound(0)
                For J = MyData.GetLowerBound(1) To MyData.GetUpperBound(1)
                    MyNewData(Index) = CType(MyData.GetValue(I, J), Double)
                    ValuesX(Index) = Index
                    Index += 1
                Next J
            Next I
            SetData(ValuesX, MyNewData)
        End Sub

        Public Overloads Sub SetData(ByVal ValuesY() As Double)
            ResetAll()
            ' This needs five values, as the RangeCount overloads do.
            If UBound(ValuesY) <= 3 Then Exit Sub
            Dim I As Integer
            Dim ValuesX(UBound(ValuesY) - LBound(ValuesY)) As Double
            'Set x to positions of y-array
            For I = LBound(ValuesX) To UBound(ValuesX)
                ValuesX(I) = I
            Next I

            SetData(ValuesX, ValuesY)
        End Sub

        Public Overloads Sub SetData(ByVal ValuesY() As Double, ByVal RangeCount As Integer)
            ResetAll()

            If UBound(ValuesY) <= 3 Then Exit Sub
            ' mvarRangeCount is set before the delegated SetData call. That call's ResetAll leaves
            ' the range count untouched.
            mvarRangeCount = RangeCount
            If mvarRangeCount > UBound(ValuesY) - LBound(ValuesY) + 1 Then
                mvarRangeCount = UBound(ValuesY) - LBound(ValuesY) + 1
            End If
            If mvarRangeCount < MIN_RANGES Then
                mvarRangeCount = MIN_RANGES
            End If
            Dim I As Integer
            Dim Nums As Integer = UBound(ValuesY) - LBound(ValuesY) + 1
            Dim ValuesX(Nums - 1) As Double

            'Set x to positions of y-array
            For I = LBound(ValuesX) To UBound(ValuesX)
                ValuesX(I) = I
            Next I

            SetData(ValuesX, ValuesY)

        End Sub

        Public Overloads Sub SetData(ByVal Values(,) As Double)
            Dim I, J, Count As Integer
            Dim GX As Integer
            Dim GY As Integer
            ResetAll()

            GX = UBound(Values, 1) - LBound(Values, 1) + 1
            GY = UBound(Values, 2) - LBound(Values, 2) + 1

            ' At least four cells are needed. Cells are read row by row, so {{1, 2}, {3, 4}}
            ' becomes Y = 1, 2, 3, 4 with X = 0, 1, 2, 3.
            If GX * GY <= 3 Then Exit Sub

            Dim ValuesX(GX * GY - 1) As Double
            Dim ValuesY(GX * GY - 1) As Double

            For I = LBound(ValuesX) To UBound(ValuesX)
                ValuesX(I) = I
            Next I

            Count = 0
            For I = 0 To GX - 1
                For J = 0 To GY - 1
                    ValuesY(Count) = Values(I, J)
                    Count += 1
                Next J
            Next I

            SetData(ValuesX, ValuesY)

        End Sub

        Public Overloads Sub SetData(ByVal Values(,) As Double, ByVal RangeCount As Integer)
            Dim I, J, Count As Integer
            Dim GX As Integer
            Dim GY As Integer
            ResetAll()

            GX = UBound(Values, 1) - LBound(Values, 1) + 1
            GY = UBound(Values, 2) - LBound(Values, 2) + 1

            If GX * GY <= 3 Then Exit Sub

            Dim ValuesX(GX * GY - 1) As Double
            Dim ValuesY(GX * GY - 1) As Double

            For I = LBound(ValuesX) To UBound(ValuesX)
                ValuesX(I) = I
            Next I

            Count = 0
            For I = 0 To GX - 1
                For J = 0 To GY - 1
                    ValuesY(Count) = Values(I, J)
                    Count += 1
                Next J
            Next I

            ' The range count is clamped against the flattened cell count, so it is set only after
            ' flattening.
            mvarRangeCount = RangeCount
            If mvarRangeCount > UBound(ValuesY) - LBound(ValuesY) + 1 Then
                mvarRangeCount = UBound(ValuesY) - LBound(ValuesY) + 1
            End If
            If mvarRangeCount < MIN_RANGES Then
                mvarRangeCount = MIN_RANGES
            End If

            SetData(ValuesX, ValuesY)

        End Sub

        ''' <summary>Retrieves the splitted frequency ranges</summary>
        ''' <param name="LowSeriesCount">The count of micro series below SplitValue (Min to SplitValue). If 0, use 5 micro-series</param>
        ''' <param name="HighSeriesCount">The count of micro series above SplitValue (SplitValue to Max). If 0, use 5 micro-series</param>
        ''' <param name="SplitValue">The value to split the ranges with, to allow higher resolution in this area without having to much micro-series. If 1.7976931348623157e+308 (or Double.MaxValue) is used, use Mean average</param>
        ''' <returns>Returns the splitted data ranges, or Nothing (Visual Basic null reference) in case of error</returns>
        Public Function GetSplittedFrequencyRanges(Optional ByVal LowSeriesCount As Integer = 5, Optional ByVal HighSeriesCount As Integer = 5, Optional ByVal SplitValue As Double = Double.MaxValue) As Double(,)
            Dim I As Integer
            Dim Minimum, Maximum As Double
            Dim Divider, MinValue, MaxValue As Double
            Dim TotalSeries As Integer
            Dim Result(,) As Double

            ' Invalid data raises CalculationError and returns Nothing, so callers must test the
            ' result before indexing it.
            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Return Nothing
            End If

            'Check for valid count values
            If LowSeriesCount < 5 Then LowSeriesCount = 5
            ' Counts are raised to 5 first and then capped at half the value count, so the cap
            ' wins for small sets. CInt rounds halves to even: 9 values cap at 4 (from 4.5), and
            ' 11 values at 6 (from 5.5).
            If LowSeriesCount > CInt(mvarCount / 2) Then LowSeriesCount = CInt(mvarCount / 2)
            If HighSeriesCount < 5 Then HighSeriesCount = 5
            If HighSeriesCount > CInt(mvarCount / 2) Then HighSeriesCount = CInt(mvarCount / 2)

            'Check for valid SplitValue
            If SplitValue = Double.MaxValue Then SplitValue = mvarMeanAverage
            ' A split outside Min..Max falls back to the mean, which keeps both widths
            ' non-negative.
            If SplitValue < mvarMinimum Then SplitValue = mvarMeanAverage
            If SplitValue > mvarMaximum Then SplitValue = mvarMeanAverage

            ' That would be a stupid case, we use mean average instead (probably tested before, in any way.)

            TotalSeries = LowSeriesCount + HighSeriesCount
            ' Calculates the dimension of the result
            ReDim Result(TotalSeries - 1, 1)

            'Initialise for first part
            Minimum = mvarMinimum
            Maximum = mvarMaximum

            'We need to initialize the divider
            Divider = (SplitValue - Minimum) / LowSeriesCount
            ' Take Min 0, split 10, Max 30 and five ranges on each side. The low width is 2,
            ' giving 0-2 up to 8-10. The high width is 4, giving 10-14 up to 26-30. Neighbouring
            ' ranges share a boundary. Column 0 holds the lower bound and column 1 the upper
            ' bound.
            MinValue = Minimum
            MaxValue = MinValue + Divider
            For I = 0 To LowSeriesCount - 1
                Result(I, 0) = MinValue
                Result(I, 1) = MaxValue

                MinValue += Divider
                MaxValue += Divider
            Next I

            'Second Part
            Divider = (Maximum - SplitValue) / HighSeriesCount
            MinValue = SplitValue
            MaxValue = MinValue + Divider
            For I = LowSeriesCount To TotalSeries - 1
                Result(I, 0) = MinValue
                Result(I, 1) = MaxValue

                MinValue += Divider
                MaxValue += Divider

            Next I

            'Return value
            Return Result
        End Function

#End Region

#Region " Public Sub Statistics "

        'Mathematical - Statistical functions
        Private Sub ResetAll()

            ' mvarRangeCount is not reset here. The RangeCount overloads of SetData rely on that:
            ' they set the range count and then delegate to a SetData that calls ResetAll again.
            mvarIsValidData = False
            ' The arrays are left with one zero element rather than Nothing, so loops over them
            ' run once instead of failing.
            ReDim mvarValuesX(0)
            ReDim mvarValuesY(0)

            ResetStatistics()

        End Sub

        ''' <summary>
        ''' ResetStatistics zeroes the mvarCount that SetData set. CalculateBase then recomputes it
        ''' along with mean, Min and Max, so it has to run first. Deviation needs the mean.
        ''' Variance, skew, kurtosis, the median error and the area counts need StdDev. The
        ''' frequency ranges need Min and Max.
        ''' </summary>
        Private Sub CalculateStatistics()
            Dim Time1 As New Date
            Dim Time2 As New Date

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            Time1 = Date.Now

            RaiseEvent CalculationStarted()

            'Set all the variables to the initial values
            ResetStatistics()

            'Calculate all statistics regarding requirements and availability:
            CalculateBase()
            CalculateStandardDeviation()
            CalculateVariance()
            CalculateSkew()
            CalculateKurtosis()
            CalculateStandardMedianError()
            CalculateArea68Count()
            CalculateArea95Count()

            CalculateFrequencyRanges()
            CalculateFrequencyValues()
            CalculateLinearRegression()

            Time2 = Date.Now
            RaiseEvent CalculationComplete(CType((Time2 - Time1).TotalMilliseconds, Long))
        End Sub


        Private Sub ResetStatistics()
            mvarCount = 0
            mvarSum = 0
            mvarSumSquare = 0
            mvarSumSquareRoots = 0
            ' Min starts at Double.MaxValue and Max at Double.MinValue, the most negative Double,
            ' so the first value replaces both.
            mvarMinimum = Double.MaxValue
            mvarMaximum = Double.MinValue
            mvarMeanAverage = 0
            mvarMeanGeometric = 0
            mvarMeanHarmonic = 0
            mvarMode = 0
            mvarMedian = 0
            mvarVariance = 0
            mvarStdDev = 0
            mvarKurtosis = 0
            mvarSkew = 0
            mvarArea68TrueCount = 0
            mvarArea95TrueCount = 0
            mvarArea68ExpectedCount = 0
            mvarArea95ExpectedCount = 0
            mvarLinearRegressionInfo.Slope = 0
            mvarLinearRegressionInfo.Intercept = 0
            mvarLinearRegressionInfo.Forecast = 0
            mvarLinearRegressionInfo.RSquare = 0
            ReDim mvarDataRanges(0, 0)
            ReDim mvarFrequencyValues(0)
            ReDim mvarPolynomCoefficients(0)
            ReDim mvarPolynomRegressionValues(0)
            ReDim mvarForecastValues(0)
            ReDim mvarCorrelationCoefficients(0, 0)

        End Sub

        Private Sub CalculateBase()
            ' This accumulates the sum of the logarithms of the values. A negative value makes
            ' the geometric mean NaN.
            Dim SumLogarithmic As Double = 0
            Dim I As Integer
            Dim MySortedValues() As Double
            Dim SumHarmonic As Double

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            mvarCount = 0
            mvarSum = 0
            mvarMinimum = Double.MaxValue
            mvarMaximum = Double.MinValue
            mvarSumSquare = 0
            mvarSumSquareRoots = 0
            mvarMeanAverage = 0
            mvarMeanGeometric = 0
            mvarMeanHarmonic = 0
            mvarStandardMedianError = 0

            'Now calculate values
            mvarCount = UBound(mvarValuesY) - LBound(mvarValuesY) + 1

            For I = LBound(mvarValuesY) To UBound(mvarValuesY)

                mvarSum += mvarValuesY(I)
                mvarSumSquare += System.Math.Pow(mvarValuesY(I), 2)
                ' The square root of the square is the absolute value, so this sums |y|.
                mvarSumSquareRoots += System.Math.Sqrt(System.Math.Pow(mvarValuesY(I), 2))
                mvarMinimum = System.Math.Min(mvarMinimum, mvarValuesY(I))
                mvarMaximum = System.Math.Max(mvarMaximum, mvarValuesY(I))

                SumLogarithmic += System.Math.Log(mvarValuesY(I))
                ' A zero value makes this Infinity and the harmonic mean 0. Double division raises
                ' no exception.
                SumHarmonic += 1 / mvarValuesY(I)

            Next I

            mvarMeanAverage = mvarSum / mvarCount
            ' Values 2 and 8 give a geometric mean of 16^(1/2) = 4. Values 1, 2 and 4 give a
            ' harmonic mean of 3 / 1.75 ≈ 1.714.
            mvarMeanGeometric = System.Math.Exp(SumLogarithmic / mvarCount)
            mvarMeanHarmonic = 1 / (SumHarmonic / mvarCount)

            'Determine Middle Value (SortNumericArray1 fills 1 to Count, as the indices below need)
            MySortedValues = Standard.SortNumericArray1(mvarValuesY)
            If mvarCount Mod 2 <> 0 Then
                mvarMedian = MySortedValues((mvarCount + 1) / 2)
            Else
                mvarMedian = (MySortedValues(CInt(mvarCount / 2)) + MySortedValues(CInt((mvarCount / 2) + 1))) / 2
            End If

            ' CInt rounds halves to even. 10 values expect 7 (from 6.83) within one deviation and
            ' 10 (from 9.5) within two.
            mvarArea68ExpectedCount = CInt(0.683 * mvarCount)
            mvarArea95ExpectedCount = CInt(0.95 * mvarCount)

        End Sub


        Private Sub CalculateStandardDeviation()
            Dim I As Integer
            Dim SumStdDev As Double

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            For I = LBound(mvarValuesY) To UBound(mvarValuesY)
                SumStdDev += System.Math.Pow(mvarValuesY(I) - mvarMeanAverage, 2)
            Next

            ' This is the sample deviation with n − 1. Values 2, 4, 4, 4, 5, 5, 7, 9 have mean 5
            ' and squared deviations summing to 32, so StdDev is √(32 / 7) ≈ 2.14. SetData keeps n
            ' at 4 or more, so n − 1 is never 0 here.
            mvarStdDev = System.Math.Sqrt(1 / (mvarCount - 1) * SumStdDev)

        End Sub

        Private Sub CalculateVariance()

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            ' This is the sample variance, the square of the n − 1 deviation: 32 / 7 ≈ 4.57 for
            ' the example above.
            mvarVariance = System.Math.Pow(mvarStdDev, 2)
        End Sub

        Private Sub CalculateSkew()
            Dim I As Integer
            Dim Factor As Double
            Dim TheSum As Double

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            Factor = mvarCount / ((mvarCount - 1) * (mvarCount - 2))

            ' Sum all the records
            For I = LBound(mvarValuesY) To UBound(mvarValuesY)
                TheSum += System.Math.Pow(mvarValuesY(I) - mvarMeanAverage, 3) / System.Math.Pow(mvarStdDev, 3)
            Next I

            mvarSkew = Factor * TheSum

        End Sub

        Private Sub CalculateKurtosis()
            Dim I As Integer
            Dim A As Double
            Dim B As Double
            Dim TheSum As Double

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            A = mvarCount * (mvarCount + 1) / ((mvarCount - 1) * (mvarCount - 2) * (mvarCount - 3))
            ' (n − 2) and (n − 3) are non-zero because SetData requires at least four values.
            B = 3 * System.Math.Pow(mvarCount - 1, 2) / ((mvarCount - 2) * (mvarCount - 3))

            ' Sum all the records
            For I = LBound(mvarValuesY) To UBound(mvarValuesY)
                ' When all values are equal StdDev is 0. The guard keeps TheSum at 0, so Kurtosis
                ' comes out as −B rather than NaN.
                If mvarStdDev <> 0 Then
                    TheSum += (System.Math.Pow(mvarValuesY(I) - mvarMeanAverage, 4) / System.Math.Pow(mvarStdDev, 4))
                End If
            Next I
            mvarKurtosis = A * TheSum - B

        End Sub

        Private Sub CalculateStandardMedianError()

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            ' StdDev / √n: StdDev 2 over 16 values gives 0.5.
            mvarStandardMedianError = StdDev / System.Math.Sqrt(mvarCount)

        End Sub

        Private Sub CalculateArea68Count()
            Dim I As Integer
            Dim VMin As Double
            Dim VMax As Double

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            ' Both bounds are inclusive. With StdDev 0 every value equals the mean and is counted.
            VMin = mvarMeanAverage - mvarStdDev
            VMax = mvarMeanAverage + mvarStdDev

            ' Go through the records.
            For I = LBound(mvarValuesY) To UBound(mvarValuesY)
                ' Test this record.
                If mvarValuesY(I) >= VMin And _
                       mvarValuesY(I) <= VMax Then

                    ' It's in the area. Tally it.
                    mvarArea68TrueCount += 1
                End If
            Next I

        End Sub

        Private Sub CalculateArea95Count()
            Dim I As Integer
            Dim VMin As Double
            Dim VMax As Double

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            ' This uses two standard deviations, to be compared with Area95ExpectedCount, which is
            ' 95% of the count.
            VMin = mvarMeanAverage - 2 * mvarStdDev
            VMax = mvarMeanAverage + 2 * mvarStdDev

            ' Go through the records.
            For I = LBound(mvarValuesY) To UBound(mvarValuesY)
                ' Test this record.
                If mvarValuesY(I) >= VMin And _
                       mvarValuesY(I) <= VMax Then

                    ' It's in the area. Tally it.
                    mvarArea95TrueCount += 1
                End If
            Next I

        End Sub

        Private Sub CalculateFrequencyRanges()
            Dim I As Integer
            Dim dmin, dmax, interval As Double
            Dim RangeCount As Integer

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            ' The ranges have equal width. Min 0, Max 10 and 4 ranges give width 2.5 and bounds
            ' 0-2.5, 2.5-5, 5-7.5 and 7.5-10. Bounds come from repeated addition, so the last
            ' upper bound can differ from Max by rounding.
            RangeCount = mvarRangeCount
            If RangeCount < 3 Then RangeCount = 3
            If RangeCount > mvarCount Then RangeCount = mvarCount
            ReDim mvarDataRanges(RangeCount - 1, 1)


            ' Set variables for the data ranges.
            interval = (mvarMaximum - mvarMinimum) / RangeCount
            dmin = mvarMinimum
            dmax = mvarMinimum + interval

            ' Create the data ranges.
            For I = 0 To RangeCount - 1
                mvarDataRanges(I, 0) = dmin
                mvarDataRanges(I, 1) = dmax

                dmin += interval
                dmax += interval
            Next I

        End Sub

        Private Sub CalculateFrequencyValues()
            Dim I As Integer
            Dim J As Integer
            Dim Counter As Integer
            Dim DMin As Double
            Dim DMax As Double
            Dim MyInterval As Double
            Dim Freq() As Integer
            Dim Max As Double
            Dim RangeCount As Integer

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            'Valid ranges? Condition should be tested before, but to avoid accidents:
            RangeCount = mvarRangeCount
            If RangeCount < 3 Then RangeCount = 3
            If RangeCount > mvarCount Then RangeCount = mvarCount

            'Redimension the frequency array
            ReDim Freq(RangeCount - 1)


            ' Initialize variables.
            Max = mvarMaximum
            MyInterval = (mvarMaximum - mvarMinimum) / RangeCount
            DMin = mvarMinimum
            DMax = mvarMinimum + MyInterval

            ' Go through the ranges.
            For I = 0 To RangeCount - 1

                ' Go through the records looking for values
                ' that are in this range.
                Counter = 0
                For J = LBound(mvarValuesY) To UBound(mvarValuesY)

                    ' Get the sort key value.  Process it if
                    ' it is in the range.
                    If I < RangeCount - 1 Then
                        'We don't have finished reading datas
                        If mvarValuesY(J) >= DMin And mvarValuesY(J) <= DMax Then
                            'We can just count the number of values inside the ranges.
                            If Not (I > 0 And mvarValuesY(J) = DMin) Then
                                Counter += 1
                            End If
                        End If
                    Else
                        'We reached the last possible range, so we have to adopt the maximum also
                        If mvarValuesY(J) >= DMin And (mvarValuesY(J) <= DMax Or mvarValuesY(J) = Max) Then
                            'We can just count the number of values inside the ranges.
                            If Not (I > 0 And mvarValuesY(J) = DMin) Then
                                Counter += 1
                            End If
                        End If

                    End If
                Next J

                ' Save this count.
                Freq(I) = Counter

                ' Advance the minimum and maximum.
                DMin += MyInterval
                DMax += MyInterval
            Next I

            'Adopt the class variable
            mvarFrequencyValues = Freq

        End Sub

        Private Sub CalculateLinearRegression()

            If mvarIsValidData = False Then
                RaiseEvent CalculationError()
                Exit Sub
            End If

            ' The fit uses the stored X values: positions from the single-array overloads, or the
            ' caller's X from the two-array ones.
            mvarLinearRegressionInfo = LinearRegression(mvarValuesX, mvarValuesY)
        End Sub

        ' Calculate a gradient between two input colors
        Public Sub CreateGradientColors(ByRef MyColors() As System.Drawing.Color, ByVal MyStartColor As System.Drawing.Color, ByVal MyEndColor As System.Drawing.Color)
            ' MyColors is filled in place, and its length sets the number of steps.
            Dim I As Integer
            Dim sttR As Integer
            Dim sttG As Integer
            Dim sttB As Integer
            Dim endR As Integer
            Dim endG As Integer
            Dim endB As Integer
            Dim stepR As Integer
            Dim stepG As Integer
            Dim stepB As Integer

            ' Retrieve color parameters
            sttR = MyStartColor.R And 255
            sttG = MyStartColor.G
            sttB = MyStartColor.B
            endR = MyEndColor.R And 255
            endG = MyEndColor.G
            endB = MyEndColor.B

            ' Calculate the red, green, and blue step values
            If UBound(MyColors) > 0 Then
                stepR = CType((endR - sttR) / UBound(MyColors), Integer)
                stepG = CType((endG - sttG) / UBound(MyColors), Integer)
                stepB = CType((endB - sttB) / UBound(MyColors), Integer)
            End If

            ' Calculate new colors for array from sttColor to endColor
            For I = MyColors.GetLowerBound(0) To MyColors.GetUpperBound(0)

                ' Keep colors in 0 to 255 range
                If sttR > 255 Then sttR = 255
                If sttG > 255 Then sttG = 255
                If sttB > 255 Then sttB = 255
                If sttR < 0 Then sttR = 0
                If sttG < 0 Then sttG = 0
                If sttB < 0 Then sttB = 0
                MyColors(I) = System.Drawing.Color.FromArgb(sttR, sttG, sttB)
                sttR += stepR
                sttG += stepG
                sttB += stepB
            Next I
        End Sub
#End Region

#Region " Private variables "

        ' Internal member variables
        Private mvarIsValidData As Boolean         ' TRUE if Data Set = VALID, else False

        Private mvarValuesX() As Double
        ' Array variables
        Private mvarValuesY() As Double

        ' Numeric parameters
        Private mvarRangeCount As Integer        ' Number of data ranges
        Private mvarCount As Integer            ' The number rows used in the calculations
        Private mvarSum As Double              ' The summation of DataValue()
        Private mvarSumSquare As Double        ' The sum of the squares of DataValue()
        Private mvarSumSquareRoots As Double   'Sum of Roots Square Y
        Private mvarMinimum As Double          ' The lowest values in DataValue()
        Private mvarMaximum As Double          ' The highest values in DataValue()
        Private mvarMeanAverage As Double      ' Average(DataValue)
        Private mvarMeanGeometric As Double    ' Geometric mean
        Private mvarMeanHarmonic As Double     ' Harmonic mean
        Private mvarMode As Double             ' Most Common DataValue in DataValue()
        Private mvarMedian As Double           ' The median of DataValue()
        Private mvarVariance As Double         ' The variance of DataValue()
        Private mvarStdDev As Double           ' The standard deviation of the data in DataValue()
        Private mvarKurtosis As Double         ' The kurtosis of DataValue()
        Private mvarSkew As Double             ' The skew of DataValue()
        Private mvarStandardMedianError As Double 'Standardmedianerror
        Private mvarArea68TrueCount As Integer    ' The number of elements within the 68% Area
        Private mvarArea95TrueCount As Integer    ' The number of elements within the 95% Area
        Private mvarArea68ExpectedCount As Integer ' The expected elements within 68% Area, if randomized
        Private mvarArea95ExpectedCount As Integer ' The expected elements within 95% Area, if randomized

        'All Statistic Information is stored
        Private mvarDataRanges(,) As Double
        Private mvarFrequencyValues() As Integer
        Private mvarPolynomCoefficients() As Double
        Private mvarPolynomRegressionValues() As Double
        Private mvarForecastValues() As Double
        Private mvarLinearRegressionInfo As LinearRegressionInfo
        Private mvarCorrelationCoefficients(,) As Double   'To correlate different data-values

#End Region

    End Class
End Namespace
