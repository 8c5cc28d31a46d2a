' Checks the numeric library and a few helpers against values that can be worked out by hand.
' Descriptive statistics, ANOVA, correlation and frequency bins come first, then distribution
' functions, distribution classes and special functions. String, GUID, IP-address, check-digit and
' complex-number helpers close it. Each test builds its own input and shares no state with the
' others, so they can run in any order.
Imports GarroTix.Common.Network
Imports GarroTix.Math.Statistics
Imports GarroTix.Strings
Imports Xunit

' The statistics behind the range and distribution analyses, and the string and network helpers.
Public Class StatisticsTests
    <Fact>
    Public Sub DescriptiveStatisticsGivesMedianOfOddAndEvenSeries()
        ' Sorted, the odd series is 1,2,3,4,5, so the median is the middle value 3.
        Dim odd As New DescriptiveStatistics(New Double() {5, 1, 4, 2, 3})
        Assert.Equal(3.0, odd.Median)
        ' Sorted, the even series is 2,4,4,4,5,5,7,9; with eight values the median is the mean of
        ' the fourth and fifth, (4+5)/2.
        Dim even As New DescriptiveStatistics(New Double() {9, 2, 4, 7, 4, 5, 4, 5})
        Assert.Equal(4.5, even.Median)
    End Sub

    <Fact>
    Public Sub DescriptiveStatisticsUsesSampleDeviation()
        ' The mean is 40/8 = 5, and the squared deviations sum to 9+1+1+1+0+0+4+16 = 32; dividing
        ' by n-1 = 7 rather than 8 is what marks the sample deviation.
        Dim ds As New DescriptiveStatistics(New Double() {2, 4, 4, 4, 5, 5, 7, 9})
        Assert.Equal(5.0, ds.MeanAverage)
        Assert.Equal(2, ds.Min)
        Assert.Equal(9, ds.Max)
        Assert.Equal(System.Math.Sqrt(32 / 7), ds.StdDev, 10)
    End Sub

    <Fact>
    Public Sub DescriptiveStatisticsGivesSkewKurtosisAndFrequencies()
        Dim ds As New DescriptiveStatistics(New Double() {2, 4, 4, 4, 5, 5, 7, 9})
        ' This is the same series as the deviation test, so the moments are taken about the mean
        ' 5; both values are compared to eight decimals.
        Assert.Equal(0.818487553, ds.Skew, 8)
        Assert.Equal(0.940625, ds.Kurtosis, 8)
        ' Ten values between 0 and 10 give ten counts whose sum, 2+1+0+1+2+1+0+1+0+2, is the ten
        ' members.
        Dim spread As New DescriptiveStatistics(New Double() {0, 2, 4, 6, 8, 10, 10, 0, 5, 5})
        Assert.Equal(New Integer() {2, 1, 0, 1, 2, 1, 0, 1, 0, 2}, spread.FrequencyInfo.FrequencyValuesNatural)
    End Sub

    <Fact>
    Public Sub AnovaAndCorrelationGiveKnownValues()
        ' Each column is a group, with means 5.75, 10 and 10.25 around a grand mean of 104/12.
        ' Their within-group squares 8.75+10+14.75 give sse 33.5 on 9 degrees, and F =
        ' (SStr/2)/(33.5/9) ≈ 6.873.
        Dim groups(,) As Double = {{6, 8, 13}, {8, 12, 9}, {4, 9, 11}, {5, 11, 8}}
        Dim vt, vtr, ve, sst, sstr, sse As Double
        Dim dft, dftr, dfe As Integer
        Assert.Equal(6.873134328, DescriptiveStatistics.ANOVA(groups, vt, vtr, ve, sst, sstr, sse, dft, dftr, dfe), 8)
        ' A second call, with the out arguments already filled, returns the same F.
        Assert.Equal(6.873134328, DescriptiveStatistics.ANOVA(groups, vt, vtr, ve, sst, sstr, sse, dft, dftr, dfe), 8)
        Assert.Equal(33.5, sse, 8)
        ' x runs 1..5 with mean 3 and y has mean 4, so Sxy = 6, Sxx = 10 and Syy = 6, giving r =
        ' 6/√60.
        Dim pairs(,) As Double = {{1, 2}, {2, 4}, {3, 5}, {4, 4}, {5, 5}}
        Assert.Equal(0.774596669, DescriptiveStatistics.CorrelationCoefficient(pairs), 8)
    End Sub

    <Fact>
    Public Sub SplittedFrequencyRangesMeetAtTheSplitValue()
        Dim ds As New DescriptiveStatistics(New Double() {0, 5, 10, 15, 20, 25, 30, 30, 0, 10})
        ' Five bins from the minimum 0 to the split 10 are each 2 wide, and five from 10 to the
        ' maximum 30 are each 4 wide. That makes ten rows, with column 0 as the lower bound and
        ' column 1 as the upper bound.
        Dim ranges As Double(,) = ds.GetSplittedFrequencyRanges(5, 5, 10)
        Assert.Equal(9, ranges.GetUpperBound(0))
        Assert.Equal(0.0, ranges(0, 0))
        Assert.Equal(2.0, ranges(0, 1), 10)
        Assert.Equal(10.0, ranges(4, 1), 10)
        Assert.Equal(10.0, ranges(5, 0))
        Assert.Equal(14.0, ranges(5, 1), 10)
        Assert.Equal(30.0, ranges(9, 1), 10)
    End Sub

    <Fact>
    Public Sub InvalidSeriesGivesNoRanges()
        ' A three-value series is flagged invalid, and the range builder then returns Nothing.
        Dim ds As New DescriptiveStatistics(New Double() {1, 2, 3})
        Assert.False(ds.IsValidData)
        Assert.Null(ds.GetSplittedFrequencyRanges())
    End Sub

    <Fact>
    Public Sub FrequencyTakesMinimumAndMaximumOfTheCounts()
        Dim ranges(,) As Double = {{0, 0, 1}, {1, 1, 2}, {2, 2, 3}}
        ' The counts 2, 5 and 3 sum to 10 members, and the interval is the maximum minus the
        ' minimum, 5-2.
        Dim f As New Frequency(ranges, New Integer() {2, 5, 3}, 1.5, 1.5, 1)
        Assert.Equal(10, f.DataMemberCount)
        Assert.Equal(2, f.FrequencyValuesMinimum)
        Assert.Equal(5, f.FrequencyValuesMaximum)
        Assert.Equal(3, f.FrequencyValuesInterval)
    End Sub

    <Fact>
    Public Sub NormalDistributionStandardizesX()
        ' At the mean the CDF is one half. 13 lies 1.5 deviations of 2 above 10, so Φ(1.5) ≈
        ' 0.933193, and the generic CDF with the Normal type agrees.
        Assert.Equal(0.5, Distribution.NormalCDF(10, 10, 2), 6)
        Assert.Equal(0.933193, Distribution.NormalCDF(13, 10, 2), 5)
        Assert.Equal(Distribution.NormalCDF(13, 10, 2), Distribution.CDF(13, Distribution.DistributionTypeEnum.Normal, 10, 2), 10)
        ' The density at the mean is 1/(σ√(2π)) with σ = 2.
        Assert.Equal(1 / (2 * System.Math.Sqrt(2 * System.Math.PI)), Distribution.NormalPDF(10, 10, 2), 10)
    End Sub

    <Fact>
    Public Sub FrequencyLooksUpTheBinHoldingAValue()
        Dim ranges(,) As Double = {{0, 0, 1}, {1, 1, 2}, {2, 2, 3}}
        ' 1.5 falls in bin 1, whose count is 5. The cumulative count adds the first bin, 2+5 = 7,
        ' and the relative frequency is 5 of 10 members.
        Dim f As New Frequency(ranges, New Integer() {2, 5, 3}, 1.5, 1.5, 1)
        Assert.Equal(1.5, f.Data(1))
        Assert.Equal(1, f.FrequencyIndex(1.5))
        Assert.Equal(5, f.Frequency(1.5))
        Assert.Equal(7, f.FrequencyCummulative(1.5))
        Assert.Equal(0.5, f.FrequencyRelative(1.5), 10)
    End Sub

    <Fact>
    Public Sub DistributionFormulasGiveKnownValues()
        ' Cauchy: 1/2 + atan(1)/π = 0.75; Chi with three degrees at 1 is e^-0.5/(√2·Γ(1.5)); Gamma
        ' with shape and scale 2 at 4 is 4·e^-2/(Γ(2)·2²) = e^-2.
        Assert.Equal(0.75, Distribution.CauchyCDF(1, 0, 1), 10)
        Assert.Equal(0.483941449, Distribution.ChiPDF(1, 0, 1, 3), 8)
        Assert.Equal(0.135335283, Distribution.GammaPDF(4, 0, 2, 2), 8)
        Assert.Equal(0.5, Distribution.BetaCV(0, 1, 2, 2).Mean, 10)
        Assert.Equal(2 * System.Math.Sqrt(2 / System.Math.PI), Distribution.HalfNormalCV(0, 2).Mean, 10)
        Assert.Equal(System.Math.PI ^ 2 / 4, New Distributions.HyperbolicSecant(0, 1).Variance, 10)
        Assert.Equal(0.5, New Distributions.Gamma(0, 1, 1).CDF(400, 0, 1, 400), 6)
        ' IncompleteGamma(1,1) equals 1-e^-1, the regularized lower form. InverseError undoes
        ' Erf(1), and being odd it maps -0.5 to the negative of InverseError(0.5).
        Assert.Equal(0.632120559, GarroTix.Math.NumericLibrary1.SpecialFunctions.IncompleteGamma(1, 1), 8)
        Assert.Equal(0.842700793, GarroTix.Math.NumericLibrary1.SpecialFunctions.Erf(1), 8)
        Assert.Equal(1.0, GarroTix.Math.NumericLibrary1.SpecialFunctions.InverseError(0.8427007929497149), 8)
        Assert.Equal(-0.476936276, GarroTix.Math.NumericLibrary1.SpecialFunctions.InverseError(-0.5), 8)
    End Sub

    <Fact>
    Public Sub DistributionNamesLookUpBothWays()
        Dim info As New DistributionInfo
        ' The name lookup ignores case and returns -1 for an unknown name.
        Assert.Equal("Log-normal", DistributionInfo.Name(Distribution.DistributionTypeEnum.LogNormal))
        Assert.Equal(CInt(Distribution.DistributionTypeEnum.LogNormal), info.GetEnumByName("log-NORMAL"))
        Assert.Equal(-1, info.GetEnumByName("no such distribution"))
    End Sub

    <Fact>
    Public Sub GuidHelperGivesUniqueUpperCaseNames()
        ' With True as the second argument the name starts with "_"; with False it does not.
        Dim a As String = GuidHelper.GetGUID(False, True)
        Dim b As String = GuidHelper.GetGUID(False, True)
        Assert.NotEqual(a, b)
        Assert.StartsWith("_", a)
        Assert.Equal(a.ToUpperInvariant(), a)
        Assert.False(GuidHelper.GetGUID(False, False).StartsWith("_"))
    End Sub

    <Fact>
    Public Sub GuidHelperGivesTheWholeGuidWithoutBraces()
        Dim parsed As Guid
        ' The no-argument form parses in the "D" format: 32 hex digits in hyphenated groups,
        ' without braces.
        Assert.True(Guid.TryParseExact(GuidHelper.GetGUID(), "D", parsed))
    End Sub

    <Fact>
    Public Sub DnsHelperTakesFourPartAddressesUpTo255()
        ' An address is accepted only with four dot-separated parts, each from 0 to 255 and none
        ' empty.
        Assert.True(DnsHelper.IsValidIpAddress("192.168.0.1"))
        Assert.False(DnsHelper.IsValidIpAddress("192.168.0.1.5"))
        Assert.False(DnsHelper.IsValidIpAddress("192.168.0.256"))
        Assert.False(DnsHelper.IsValidIpAddress("192..168.0.1"))
    End Sub

    <Fact>
    Public Sub StringCollectionHoldsOnlyStrings()
        Dim names As New StringCollection
        names.Add("Normal")
        names.Add("Gauss")
        Assert.Equal(1, names.IndexOf("Gauss"))
        Assert.True(names.Contains("Normal"))
        ' A non-string added through IList is refused with ArgumentException and leaves the count
        ' at 2.
        Assert.Throws(Of ArgumentException)(Sub() CType(names, IList).Add(42))
        Assert.Equal(2, names.Count)
    End Sub

    <Fact>
    Public Sub DistributionClassesGiveTextbookProbabilities()
        ' The Logistic CDF at 1 is 1/(1+e^-1). LogNormal(0,2) at e² standardizes to 2/2 = 1, and
        ' Φ(1) ≈ 0.841345.
        Assert.Equal(0.731059, New Distributions.Logistic(0, 1).CDF(1), 5)
        Assert.Equal(0.841345, New Distributions.LogNormal(0, 2).CDF(System.Math.Exp(2)), 5)
        ' For a semicircle of radius 1 at 0.5 the CDF is 1/2 + 0.5·√0.75/π + asin(0.5)/π.
        Assert.Equal(0.804499, New Distributions.Semicircular(0, 1).CDF(0.5), 5)
        Assert.Equal(0.5, New Distributions.Burr(0, 1, 1, 1).CDF(1), 10)
        Assert.Equal(0.5, New Distributions.Fisk(0, 1, 1).CDF(1), 10)
        ' Triangular with min 0, max 4 and mode 2 gives CDF(1) = 1²/(4·2) = 0.125 and PDF(1) =
        ' 2·1/(4·2) = 0.25.
        Assert.Equal(0.125, New Distributions.Triangular(0, 4, 2).CDF(1), 10)
        Assert.Equal(0.25, New Distributions.Triangular(0, 4, 2).PDF(1), 10)
        Assert.Equal(0.483941, New Distributions.Chi(0, 1, 3).PDF(1), 5)
        ' The double gamma with shape 1.5 at -1 uses |x|: 1^0.5·e^-1/(2Γ(1.5)) = e^-1/√π.
        Assert.Equal(System.Math.Exp(-1) / System.Math.Sqrt(System.Math.PI), New Distributions.DoubleGamma(0, 1, 1.5).PDF(-1), 10)
        Assert.Equal(System.Math.PI ^ 2 / 3, New Distributions.Logistic(0, 1).Variance, 10)
    End Sub

    <Fact>
    Public Sub WeibullGivesItsCharacteristicValuesFromScaleAndShape()
        ' Scale 2 and shape 1 make an exponential with mean 2 and quantile -2·ln(1-p). That gives
        ' median 2 ln 2, Q1 2 ln(4/3) and Q3 2 ln 4, while shape 2 gives mode 2·√(1/2).
        Dim oWeibull As New Distributions.Weinbull(0, 2, 1)
        Assert.Equal(2.0, oWeibull.Mean, 10)
        Assert.Equal(2 * System.Math.Sqrt(0.5), New Distributions.Weinbull(0, 2, 2).Mod, 10)
        Assert.Equal(2 * System.Math.Log(2), oWeibull.Median, 10)
        Assert.Equal(2 * System.Math.Log(4 / 3), oWeibull.Quartile1, 10)
        Assert.Equal(2 * System.Math.Log(4), oWeibull.Quartile3, 10)
        Assert.Equal(0.5, oWeibull.CDF(oWeibull.Median), 10)
    End Sub

    <Fact>
    Public Sub Mod10CheckDigitWeighsFromTheRightMostDigit()
        ' Weights 3 and 1 alternate from the rightmost digit. For 12345 the sum is 5·3+4+3·3+2+1·3
        ' = 33, so the digit is 10-3 = 7; the twelve-digit code sums to 89, giving 1.
        Assert.Equal(1, GarroTix.Math.Utilities.Mod10CheckDigit("400638133393"))
        Assert.Equal(7, GarroTix.Math.Utilities.Mod10CheckDigit("12345"))
    End Sub

    <Fact>
    Public Sub ComplexArgumentIsTheAngleOfThePoint()
        Dim z As GarroTix.Math.ComplexNumbers.ComplexNumber
        z.RealPart = 1 : z.ImaginaryPart = 2
        ' The argument follows Atan2(imaginary, real), so the point (-1,0) on the negative real
        ' axis gives π.
        Assert.Equal(System.Math.Atan2(2, 1), GarroTix.Math.ComplexNumbers.Argument(z), 10)
        z.RealPart = -1 : z.ImaginaryPart = 0
        Assert.Equal(System.Math.PI, GarroTix.Math.ComplexNumbers.Argument(z), 10)
    End Sub
End Class
