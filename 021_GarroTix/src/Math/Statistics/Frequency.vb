' Summarises a binned histogram. The caller supplies per-bin value ranges, per-bin counts and the
' mean, median and standard deviation of the raw data. The constructor derives the total count,
' the sorted counts, their extremes and descriptive statistics of the counts themselves, and
' nothing changes after that. Lookups by data value scan the ranges for the first bin whose
' inclusive bounds contain the value, while lookups by Integer index read a bin directly. The
' fitting members pass a bin index to FrequencyPDF, which dispatches on DistributionType and, for
' most types, uses the median and standard deviation of the counts as location and scale; the
' density is then scaled by the total count to compare expected with observed counts, up to a
' chi-square sum.
Imports GarroTix.Math
Imports GarroTix.Collection
Namespace Math.Statistics
''' <summary>
''' All fields are set once in the constructor, and every member after it is a read-only query.
''' Overloads that differ only by an Integer Index or a Double DataValue are chosen by the argument
''' type at the call site: Frequency(2) reads bin 2, while Frequency(2.0) looks up the bin whose
''' range contains 2.
''' </summary>
Public Class Frequency
    '**************************************************************************************************************>>
    Private mvaFrequencyMemberCount As Integer
    ''' <summary>
    ''' Sum of all bin counts. FrequencyRelative divides by it and FrequencyFromDistribution
    ''' multiplies a density by it.
    ''' </summary>
    Private mvarDataMemberCount As Integer = 0
    ''' <summary>
    ''' The three data-level statistics are kept exactly as the caller passes them. Nothing here
    ''' computes or checks them against the bins.
    ''' </summary>
    Private mvarDataMean As Double
    Private mvarDataMedian As Double
    Private mvarDataStdDev As Double

    ''' <summary>
    ''' Smallest and largest bin count, taken from the ordered array. The interval is their
    ''' difference, a spread of counts rather than of data values.
    ''' </summary>
    Private mvarFrequencyMinimum As Integer
    Private mvarFrequencyMaximum As Integer
    Private mvarFrequencyInterval As Integer

    ''' <summary>
    ''' Descriptive statistics of the counts themselves, each treated as one observation. The median
    ''' and standard deviation become the location and scale that FrequencyPDF, FrequencyCDF and
    ''' CharacteristicValues pass on.
    ''' </summary>
    Private mvarFrequencyMean As Double
    Private mvarFrequencyMedian As Double
    Private mvarFrequencySkew As Double
    Private mvarFrequencyKurtosis As Double
    Private mvarFrequencyStdDev As Double


    ''' <summary>
    ''' One row per bin. Column 1 holds the lower bound and column 2 the upper bound, and both
    ''' bounds are inclusive in every lookup; column 0 is never read here.
    ''' </summary>
    Private mvarDataRanges(,) As Double
    Private mvarFrequencyValues() As Integer
    ''' <summary>
    ''' Counts as returned by Standard.SortNumericArray. The minimum, maximum and every
    ''' percentile-rank property read from this array.
    ''' </summary>
    Private mvarFrequencyValuesOrdered() As Integer


    '**************************************************************************************************************>>
    Public Sub New(ByVal DataRanges(,) As Double _
                , ByVal FrequencyValues() As Integer _
                , ByVal DataMean As Double _
                , ByVal DataMedian As Double _
                , ByVal DataStdDev As Double)

        ' These values are stored unchanged. They play no part in the bin lookups or in the
        ' distribution fitting.
        mvarDataStdDev = DataStdDev
        mvarDataMean = DataMean
        mvarDataMedian = DataMedian
        ' Array assignment keeps a reference, not a copy. If the caller later edits DataRanges or
        ' FrequencyValues, lookups see the change, but the totals and statistics computed below
        ' stay as they were.
        mvarDataRanges = DataRanges
        mvarFrequencyValues = FrequencyValues
        ' VB.NET arrays start at 0, so this is the array length: 3 counts give 2 - 0 + 1 = 3, and
        ' an empty array (UBound -1) gives 0.
        mvaFrequencyMemberCount = UBound(mvarFrequencyValues) - LBound(mvarFrequencyValues) + 1

        ' Adds every count into the total, for example 3, 5 and 2 give 10. The field starts at 0
        ' from its initialiser, so the sum begins clean.
        For I As Integer = LBound(mvarFrequencyValues) To UBound(mvarFrequencyValues)
            mvarDataMemberCount += mvarFrequencyValues(I)
        Next I

        ' The sort has to run before the next lines, which read the extremes from the ordered
        ' array.
        mvarFrequencyValuesOrdered = Standard.SortNumericArray(mvarFrequencyValues)

        ' Minimum and maximum are the first and last entries of the ordered array, so
        ' SortNumericArray must return ascending order. The Integer overload fills 1 to Count and
        ' leaves index 0 at 0, so the first entry is at LBound + 1.
        mvarFrequencyMinimum = mvarFrequencyValuesOrdered(LBound(mvarFrequencyValuesOrdered) + 1)
        ' The maximum is taken from the last slot, which holds the largest count when the order is
        ' ascending.
        mvarFrequencyMaximum = mvarFrequencyValuesOrdered(UBound(mvarFrequencyValuesOrdered))
        ' Spread of the counts, for example a minimum of 2 and a maximum of 8 give 6.
        mvarFrequencyInterval = mvarFrequencyMaximum - mvarFrequencyMinimum

        ' The bound in Dim is an upper index, so this makes UBound - LBound + 1 slots, one per
        ' bin. The Double array exists because DescriptiveStatistics is built from Doubles, so the
        ' Integer counts are widened here.
        Dim AData(UBound(mvarFrequencyValues) - LBound(mvarFrequencyValues)) As Double
        For I As Integer = LBound(mvarFrequencyValues) To UBound(mvarFrequencyValues)
            ' AData is indexed with the source index I. The two arrays line up because both start
            ' at 0.
            AData(I) = mvarFrequencyValues(I)
        Next I

        ' The statistics describe the bin counts, not the underlying data values. Data-level
        ' figures come only from the constructor arguments.
        Dim aStats As New DescriptiveStatistics(AData)

        mvarFrequencyMean = aStats.MeanAverage
        mvarFrequencyMedian = aStats.Median
        mvarFrequencySkew = aStats.Skew
        mvarFrequencyKurtosis = aStats.Kurtosis
        mvarFrequencyStdDev = aStats.StdDev
        ' The results have already been copied into fields, so the statistics object is no longer
        ' needed.
        aStats = Nothing

    End Sub

    '**************************************************************************************************************>>
    Public ReadOnly Property DataMemberCount() As Integer
        Get
            ' Total of all counts, fixed at construction. For counts 3, 5 and 2 this is 10.
            Return mvarDataMemberCount
        End Get
    End Property

    ''' <summary>
    ''' This and the two properties below return the caller-supplied figures unchanged.
    ''' </summary>
    Public ReadOnly Property DataStdDev() As Double
        Get
            Return mvarDataStdDev
        End Get
    End Property

    Public ReadOnly Property DataMean() As Double
        Get
            Return mvarDataMean
        End Get
    End Property

    Public ReadOnly Property DataMedian() As Double
        Get
            Return mvarDataMedian
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored array itself, so writing into it changes how later data-value lookups
    ''' assign values to bins.
    ''' </summary>
    Public ReadOnly Property DataRanges() As Double(,)
        Get
            Return mvarDataRanges
        End Get
    End Property

    ''' <summary>
    ''' The width is read from row 0 only, so it describes every bin only when all bins share that
    ''' width.
    ''' </summary>
    Public ReadOnly Property DataRangeStep() As Double
        Get
            ' Upper bound minus lower bound of the first bin, for example 10 to 20 gives 10. This
            ' needs at least one row.
            Return mvarDataRanges(0, 2) - mvarDataRanges(0, 1)
        End Get
    End Property

    ''' <summary>
    ''' The Default keyword lets a caller write obj(i) for this property. It returns the midpoint of
    ''' a bin.
    ''' </summary>
    Default Public ReadOnly Property Data(ByVal Index As Integer) As Double
        Get
            ' An Index at or beyond the bin count gives -1 rather than an exception. A genuine
            ' midpoint can also be -1, for example the range -2 to 0, so -1 alone does not prove a
            ' miss.
            If (Index < mvaFrequencyMemberCount) Then
                ' Midpoint of the inclusive range, for example 10 and 20 give 15.
                Return (mvarDataRanges(Index, 1) + mvarDataRanges(Index, 2)) / 2
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Scales a data value by the fitted density of the bin that holds it.
    ''' </summary>
    Public ReadOnly Property DataFromDistribution(ByVal DataValue As Double _
                                                , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                                                , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            ' FrequencyIndex returns 0 when no bin contains the value, so a value outside every
            ' range is treated as if it were in bin 0.
            Dim aFrequencyIndex As Double = Me.FrequencyIndex(DataValue)

            ' The density is evaluated at the bin index, not at DataValue itself.
            Dim aFrequency As Double = Me.FrequencyPDF(aFrequencyIndex, DistributionType, Parameters)

            ' For example, DataValue 15 in a bin whose density is 0.1 gives 1.5.
            Return DataValue * aFrequency
        End Get
    End Property


    ''' <summary>
    ''' Difference between a data value and its scaled value, which comes to DataValue times (1 -
    ''' density). Continuing the example, 15 - 1.5 gives 13.5.
    ''' </summary>
    Public ReadOnly Property DataDistributionError(ByVal DataValue As Double _
                            , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Return DataValue - Me.DataFromDistribution(DataValue, DistributionType, Parameters)
        End Get
    End Property


    ''' <summary>
    ''' Sums the signed per-value error over the midpoint of each bin, so positive and negative
    ''' terms can offset each other.
    ''' </summary>
    Public ReadOnly Property DataDistributionError(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aDataDistError As Double
            ' With no bins the loop does not run and the result is 0.
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                Dim aFrequency As Double = Me.Frequency(I)
                aDataDistError += Me.DataDistributionError(Me.Data(I), DistributionType, Parameters)
            Next I
            Return aDataDistError
        End Get
    End Property


    ''' <summary>
    ''' Same per-bin errors as the summing overload, returned one slot per bin in bin order.
    ''' </summary>
    Public ReadOnly Property DataDistributionErrors(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double()
        Get
            ' Dim with an upper bound of FrequencyMemberCount - 1 gives exactly one slot per bin.
            ' With no bins the bound is -1 and the array is empty.
            Dim aDistributionError(Me.FrequencyMemberCount - 1) As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                aDistributionError(I) = Me.DataDistributionError(Me.Data(I), DistributionType, Parameters)
            Next I
            Return aDistributionError
        End Get
    End Property


    ''' <summary>
    ''' Squared form of the DataValue error, so the sign of the difference is lost.
    ''' </summary>
    Public ReadOnly Property DataDistributionSquareError(ByVal DataValue As Double _
                            , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aError As Double = System.Math.Abs(DataValue - Me.DataFromDistribution(DataValue, DistributionType, Parameters))
            ' This returns the square of the difference. Example: DataValue 4 and a modelled
            ' value of 7 give 9.
            Return System.Math.Pow(aError, 2)
        End Get
    End Property

    ''' <summary>
    ''' Adds the squared error at each bin midpoint. No term is negative, so the total is 0 only
    ''' when every term is 0.
    ''' </summary>
    Public ReadOnly Property DataDistributionSquareError(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aDistributionSquareError As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                aDistributionSquareError += Me.DataDistributionSquareError(Me.Data(I), DistributionType, Parameters)
            Next I
            Return aDistributionSquareError
        End Get
    End Property


    ''' <summary>
    ''' Per-bin squared errors in bin order, one slot per bin, empty when there are no bins.
    ''' </summary>
    Public ReadOnly Property DataDistributionSquareErrors(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double()
        Get
            Dim aDistributionError(Me.FrequencyMemberCount - 1) As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                aDistributionError(I) = Me.DataDistributionSquareError(Me.Data(I), DistributionType, Parameters)
            Next I
            Return aDistributionError
        End Get
    End Property

    ''' <summary>
    ''' Number of bins, which is also the upper limit every Index overload checks against.
    ''' </summary>
    Public ReadOnly Property FrequencyMemberCount() As Integer
        Get
            Return mvaFrequencyMemberCount
        End Get
    End Property

    ''' <summary>
    ''' The counts in caller order. This is the same array the class reads, not a copy.
    ''' </summary>
    Public ReadOnly Property FrequencyValuesNatural() As Integer()
        Get
            Return mvarFrequencyValues
        End Get
    End Property

    ''' <summary>
    ''' Sorted counts, the array the percentile-rank properties compare against.
    ''' </summary>
    Public ReadOnly Property FrequencyValuesOrdered() As Integer()
        Get
            Return mvarFrequencyValuesOrdered
        End Get
    End Property

    ''' <summary>
    ''' Smallest count, read from the ordered array at construction.
    ''' </summary>
    Public ReadOnly Property FrequencyValuesMinimum() As Integer
        Get
            Return mvarFrequencyMinimum
        End Get
    End Property

    ''' <summary>
    ''' Largest count, read from the ordered array at construction.
    ''' </summary>
    Public ReadOnly Property FrequencyValuesMaximum() As Integer
        Get
            Return mvarFrequencyMaximum
        End Get
    End Property

    ''' <summary>
    ''' Largest count minus smallest count.
    ''' </summary>
    Public ReadOnly Property FrequencyValuesInterval() As Integer
        Get
            Return mvarFrequencyInterval
        End Get
    End Property

    ''' <summary>
    ''' Running total of counts from bin 0 up to and including Index.
    ''' </summary>
    Public ReadOnly Property FrequencyCummulative(ByVal Index As Integer) As Integer
        Get
            Dim aVal As Integer
            ' An Index at or past the bin count gives -1. A negative Index passes this check, but
            ' the loop from 0 to a negative bound does not run, so the result is 0.
            If (Index < mvaFrequencyMemberCount) Then
                ' For counts 3, 5 and 2, Index 1 adds 3 + 5 and gives 8.
                For I As Integer = 0 To Index
                    aVal += mvarFrequencyValues(I)
                Next I
                Return aVal
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Cumulative count up to the first bin whose inclusive range contains DataValue.
    ''' </summary>
    Public ReadOnly Property FrequencyCummulative(ByVal DataValue As Double) As Integer
        Get
            For X As Integer = 0 To mvaFrequencyMemberCount - 1
                ' Bounds are inclusive at both ends and the scan stops at the first match. With
                ' ranges 0 to 10 and 10 to 20, the value 10 falls in bin 0.
                If (mvarDataRanges(X, 1) <= DataValue And mvarDataRanges(X, 2) >= DataValue) Then
                    Return Me.FrequencyCummulative(X)
                End If
            Next X
            ' No bin contains the value.
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Count of one bin. Index at or past the bin count gives -1, while a negative Index raises
    ''' IndexOutOfRangeException from the array read.
    ''' </summary>
    Public ReadOnly Property Frequency(ByVal Index As Integer) As Integer
        Get
            If (Index < mvaFrequencyMemberCount) Then
                Return mvarFrequencyValues(Index)
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Count of the first bin whose inclusive range contains DataValue.
    ''' </summary>
    Public ReadOnly Property Frequency(ByVal DataValue As Double) As Integer
        Get
            Dim aVal As Integer
            For X As Integer = 0 To mvaFrequencyMemberCount - 1
                If (mvarDataRanges(X, 1) <= DataValue And mvarDataRanges(X, 2) >= DataValue) Then
                    aVal = Me.Frequency(X)
                    Exit For
                End If
            Next X
            ' Stays 0 when no bin matches, so a value outside every range cannot be told apart
            ' from one in an empty bin.
            Return aVal
        End Get
    End Property

    ''' <summary>
    ''' Index of the first bin whose inclusive range contains DataValue. It gives 0 when nothing
    ''' matches, the same as a hit in bin 0, and DataFromDistribution and the DataValue fitting
    ''' overloads inherit that result.
    ''' </summary>
    Public ReadOnly Property FrequencyIndex(ByVal DataValue As Double) As Integer
        Get
            Dim aVal As Integer
            For X As Integer = 0 To mvaFrequencyMemberCount - 1
                If (mvarDataRanges(X, 1) <= DataValue And mvarDataRanges(X, 2) >= DataValue) Then
                    aVal = X
                    Exit For
                End If
            Next X
            Return aVal
        End Get
    End Property

    ''' <summary>
    ''' Share of the total count held by one bin.
    ''' </summary>
    Public ReadOnly Property FrequencyRelative(ByVal Index As Integer) As Double
        Get
            If (Index < mvaFrequencyMemberCount) Then
                ' VB's / operator returns a Double even for two Integers, so 5 of 10 gives 0.5
                ' rather than 0. A total of 0 gives NaN or Infinity rather than an exception.
                Return mvarFrequencyValues(Index) / mvarDataMemberCount
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Share for the first bin containing DataValue, or 0 when no bin contains it.
    ''' </summary>
    Public ReadOnly Property FrequencyRelative(ByVal DataValue As Double) As Double
        Get
            Dim aValue As Double
            For X As Integer = 0 To mvaFrequencyMemberCount - 1
                If (mvarDataRanges(X, 1) <= DataValue And mvarDataRanges(X, 2) >= DataValue) Then
                    aValue = Me.FrequencyRelative(X)
                    Exit For
                End If
            Next X
            Return aValue
        End Get
    End Property


    ''' <summary>
    ''' Mean of the counts, computed by DescriptiveStatistics at construction.
    ''' </summary>
    Public ReadOnly Property FrequencyMean() As Double
        Get
            Return mvarFrequencyMean
        End Get
    End Property

    ''' <summary>
    ''' Median of the counts. FrequencyPDF, FrequencyCDF and CharacteristicValues use it as the
    ''' location argument.
    ''' </summary>
    Public ReadOnly Property FrequencyMedian() As Double
        Get
            Return mvarFrequencyMedian
        End Get
    End Property

    ''' <summary>
    ''' Returns the largest count, which is the height of the tallest bin, not its index or its data
    ''' range.
    ''' </summary>
    Public ReadOnly Property FrequencyMod() As Double
        Get
            Return mvarFrequencyMaximum
        End Get
    End Property

    ''' <summary>
    ''' Skew of the counts, taken from DescriptiveStatistics.
    ''' </summary>
    Public ReadOnly Property FrequencySkew() As Double
        Get
            Return mvarFrequencySkew
        End Get
    End Property

    ''' <summary>
    ''' Kurtosis of the counts, taken from DescriptiveStatistics.
    ''' </summary>
    Public ReadOnly Property FrequencyKurtosis() As Double
        Get
            Return mvarFrequencyKurtosis
        End Get
    End Property

    ''' <summary>
    ''' Standard deviation of the counts. The distribution calls use it as the scale argument.
    ''' </summary>
    Public ReadOnly Property FrequencyStdDev() As Double
        Get
            Return mvarFrequencyStdDev
        End Get
    End Property


    ''' <summary>
    ''' Expected count for a bin under the chosen distribution.
    ''' </summary>
    Public ReadOnly Property FrequencyFromDistribution(ByVal Index As Integer _
                                , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                                , Optional ByVal Parameters() As Double = Nothing) As Double

        Get
            ' A negative Index passes this check and goes to FrequencyPDF as it is, since no array
            ' is read here. An Index at or past the bin count gives 0.
            If Index < mvaFrequencyMemberCount Then
                Dim aFrequency As Double = Me.FrequencyPDF(Index, DistributionType, Parameters)
                ' The expected frequency is the total count times the density at that index.
                ' Example: a total of 10 with a density of 0.2 gives 2.
                Return mvarDataMemberCount * aFrequency
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' DataValue overload. It picks a bin through FrequencyIndex and then computes the same
    ''' expected count as the Index overload.
    ''' </summary>
    Public ReadOnly Property FrequencyFromDistribution(ByVal DataValue As Double _
                                    , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                                    , Optional ByVal Parameters() As Double = Nothing) As Double

        Get
            ' When no row matches, FrequencyIndex gives 0, so the density is taken at bin 0.
            Dim aFrequencyIndex As Double = Me.FrequencyIndex(DataValue)

            ' The Integer index is widened to Double and evaluated by the single-point
            ' FrequencyPDF.
            Dim aFrequency As Double = Me.FrequencyPDF(aFrequencyIndex, DistributionType, Parameters)

            ' The total count, not DataValue, multiplies the density, so the result depends only
            ' on which bin DataValue falls in.
            Return mvarDataMemberCount * aFrequency
        End Get
    End Property

    ''' <summary>
    ''' Observed count minus expected count for one bin. A negative result means the distribution
    ''' expects more than was seen, for example 5 observed against 6.5 expected gives -1.5.
    ''' </summary>
    Public ReadOnly Property FrequencyDistributionError(ByVal Index As Integer _
                            , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aError As Double

            If Index < mvaFrequencyMemberCount Then
                ' Index is already known to be below the bin count, so Frequency returns the real
                ' count here, not -1.
                Dim aFrequency As Double = Me.Frequency(Index)
                aError = aFrequency - Me.FrequencyFromDistribution(Index, DistributionType, Parameters)
                Return aError
            Else
                ' Out-of-range bins contribute no error.
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property FrequencyDistributionError(ByVal DataValue As Double _
                            , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get

            ' When no row matches, both Frequency and FrequencyIndex give 0. The error is then
            ' 0 minus the expected frequency of bin 0.
            Dim aFrequency As Double = Me.Frequency(DataValue)
            ' FrequencyIndex returns an Integer, so this call resolves to the Index overload of
            ' FrequencyFromDistribution.
            Return aFrequency - Me.FrequencyFromDistribution(Me.FrequencyIndex(DataValue), DistributionType, Parameters)

        End Get
    End Property

    ''' <summary>
    ''' Sum of signed count errors over all bins. Terms can cancel: errors of +2 and -2 add to 0.
    ''' </summary>
    Public ReadOnly Property FrequencyDistributionError(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aFrequencyDistError As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                Dim aFrequency As Double = Me.Frequency(I)

                ' Each term runs its own range check, which always passes inside this loop.
                aFrequencyDistError += Me.FrequencyDistributionError(I, DistributionType, Parameters)
            Next I
            Return aFrequencyDistError
        End Get
    End Property

    ''' <summary>
    ''' Signed count errors for each bin, in bin order.
    ''' </summary>
    Public ReadOnly Property FrequencyDistributionErrors(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                                , Optional ByVal Parameters() As Double = Nothing) As Double()
        Get
            ' One slot per bin, and an empty array when there are no bins.
            Dim aDistributionError(Me.FrequencyMemberCount - 1) As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                Dim aFrequency As Double = Me.Frequency(I)
                aDistributionError(I) = Me.FrequencyDistributionError(I, DistributionType, Parameters)
            Next I
            Return aDistributionError

        End Get
    End Property

    ''' <summary>
    ''' Squared count error for one bin. An Index at or past the bin count gives 0.
    ''' </summary>
    Public ReadOnly Property FrequencyDistributionSquareError(ByVal Index As Integer _
                            , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            If Index < mvaFrequencyMemberCount Then
                Dim aFrequency As Double = Me.Frequency(Index)
                Dim aError As Double = System.Math.Abs(aFrequency - Me.FrequencyFromDistribution(Index, DistributionType, Parameters))
                ' As with the data version, this is the squared difference between the observed
                ' count and the expected frequency. Example: a count of 5 and an expected 6.5 give
                ' 2.25.
                Return System.Math.Pow(aError, 2)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' DataValue overload. A value outside every range compares an observed count of 0 against bin
    ''' 0's expected count.
    ''' </summary>
    Public ReadOnly Property FrequencyDistributionSquareError(ByVal DataValue As Double _
                            , Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aFrequency As Double = Me.Frequency(DataValue)
            ' Both lookups scan the ranges, so the same first-match rule picks the bin for the
            ' observed and the expected count.
            Dim aError As Double = System.Math.Abs(aFrequency - Me.FrequencyFromDistribution(Me.FrequencyIndex(DataValue), DistributionType, Parameters))
            ' As in the Index overload, the result is the square of the difference.
            Return System.Math.Pow(aError, 2)
        End Get
    End Property

    ''' <summary>
    ''' Sum of squared count errors over all bins.
    ''' </summary>
    Public ReadOnly Property FrequencyDistributionSquareError(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aFrequencyDistSquareError As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                Dim aFrequency As Double = Me.Frequency(I)
                ' The terms are squared differences, so unlike FrequencyDistributionError nothing
                ' cancels in this sum.
                aFrequencyDistSquareError += Me.FrequencyDistributionSquareError(I, DistributionType, Parameters)
            Next I
            Return aFrequencyDistSquareError
        End Get
    End Property

    ''' <summary>
    ''' Squared count errors for each bin, in bin order.
    ''' </summary>
    Public ReadOnly Property FrequencyDistributionSquareErrors(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                            , Optional ByVal Parameters() As Double = Nothing) As Double()
        Get
            Dim aDistributionError(Me.FrequencyMemberCount - 1) As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                Dim aFrequency As Double = Me.Frequency(I)
                aDistributionError(I) = Me.FrequencyDistributionSquareError(I, DistributionType, Parameters)
            Next I
            Return aDistributionError
        End Get
    End Property


    ''' <summary>
    ''' Chi-square statistic: the sum over bins of (observed - expected) squared divided by
    ''' expected.
    ''' </summary>
    Public ReadOnly Property FrequencyChiSquareSum(Optional ByVal DistributionType As Distribution.DistributionTypeEnum = Distribution.DistributionTypeEnum.Normal _
                                        , Optional ByVal Parameters() As Double = Nothing) As Double
        Get
            Dim aChiSquareSum As Double
            For I As Integer = 0 To Me.FrequencyMemberCount - 1
                Dim aFrequency As Double = Me.Frequency(I)
                ' Each term divides the squared difference from FrequencyDistributionSquareError
                ' by the expected value from the Index overload of FrequencyFromDistribution. When
                ' that expected value is 0, the term is Infinity for a positive count and NaN for
                ' a count of 0, and the whole sum takes that value.
                aChiSquareSum += Me.FrequencyDistributionSquareError(I, DistributionType, Parameters) / Me.FrequencyFromDistribution(I, DistributionType, Parameters)
            Next I
            ' For example, a single bin with count 5 and expected 4 adds 1 / 4 = 0.25. With no
            ' bins the result is 0.
            Return aChiSquareSum
        End Get
    End Property


    ''' <summary>
    ''' Percentile rank of one bin's count among all counts. Entries below the count score fully and
    ''' ties score half.
    ''' </summary>
    Public ReadOnly Property PercentileRankByDataPoint(ByVal Index As Integer) As Double
        Get
            Dim X As Integer
            Dim Y As Integer
            ' Index goes through Frequency, so an Index at or past the bin count is ranked as the
            ' count -1.
            Dim aFrequency As Integer = Me.Frequency(Index)
            ' The loop visits every slot of the ordered array from its lower to its upper bound.
            For I As Integer = LBound(mvarFrequencyValuesOrdered) To UBound(mvarFrequencyValuesOrdered)
                If mvarFrequencyValuesOrdered(I) < aFrequency Then
                    X += 1
                ElseIf mvarFrequencyValuesOrdered(I) = aFrequency Then
                    Y += 1
                End If
            Next I
            ' Y / 2 is Double division, so ties add halves. For counts 2, 5, 5 and 8, ranking 5
            ' gives X 1 and Y 2, so (1 + 1) / 4 * 100 is 50.
            Return (X + Y / 2) / Me.FrequencyMemberCount * 100
        End Get
    End Property


    ''' <summary>
    ''' Same rank for the count of the first bin containing DataValue. A miss ranks the count 0.
    ''' </summary>
    Public ReadOnly Property PercentileRankByDataPoint(ByVal DataValue As Double) As Double
        Get
            Dim X As Integer
            Dim Y As Integer
            Dim aFrequency As Integer = Frequency(DataValue)
            For I As Integer = LBound(mvarFrequencyValuesOrdered) To UBound(mvarFrequencyValuesOrdered)
                If mvarFrequencyValuesOrdered(I) < aFrequency Then
                    X += 1
                ElseIf mvarFrequencyValuesOrdered(I) = aFrequency Then
                    Y += 1
                End If
            Next I
            Return (X + Y / 2) / Me.FrequencyMemberCount * 100
        End Get
    End Property

    ''' <summary>
    ''' Same rank, but it reads the counts array directly, so any Index outside the array raises
    ''' IndexOutOfRangeException rather than ranking -1.
    ''' </summary>
    Public ReadOnly Property PercentileRankByFrequencyPoint(ByVal Index As Integer) As Double
        Get
            Dim X As Integer
            Dim Y As Integer
            Dim aFrequency As Integer = mvarFrequencyValues(Index)
            For I As Integer = LBound(mvarFrequencyValuesOrdered) To UBound(mvarFrequencyValuesOrdered)
                If mvarFrequencyValuesOrdered(I) < aFrequency Then
                    X += 1
                ElseIf mvarFrequencyValuesOrdered(I) = aFrequency Then
                    Y += 1
                End If
            Next I
            Return (X + Y / 2) / Me.FrequencyMemberCount * 100
        End Get
    End Property


    ''' <summary>
    ''' Ranks any given count, whether or not some bin holds it. For counts 2, 5, 5 and 8, the value
    ''' 6 gives X 3 and Y 0, so 3 / 4 * 100 is 75.
    ''' </summary>
    Public ReadOnly Property PercentileRankByFrequencyValue(ByVal FrequencyValue As Integer) As Double
        Get
            Dim X As Integer
            Dim Y As Integer
            Dim aFrequency As Integer = FrequencyValue
            For I As Integer = LBound(mvarFrequencyValuesOrdered) To UBound(mvarFrequencyValuesOrdered)
                If mvarFrequencyValuesOrdered(I) < aFrequency Then
                    X += 1
                ElseIf mvarFrequencyValuesOrdered(I) = aFrequency Then
                    Y += 1
                End If
            Next I
            Return (X + Y / 2) / Me.FrequencyMemberCount * 100

        End Get
    End Property


    ''' <summary>
    ''' Density of the chosen distribution at X. Within this class X is always a bin index, so the
    ''' curve is evaluated at bin positions.
    ''' </summary>
    Public Function FrequencyPDF(ByVal X As Double _
                            , ByVal DistributionType As Distribution.DistributionTypeEnum _
                            , Optional ByVal Parameters() As Double = Nothing) As Double

        Dim aProb As Double
        ' A DistributionType with no matching Case leaves aProb at its default of 0.
        Select Case DistributionType
            Case Distribution.DistributionTypeEnum.Bernoulli
                ' Bernoulli reads Parameters(0) without checking for Nothing, so this case needs
                ' an array.
                aProb = Distribution.BernoulliPDF(X, Parameters(0))
            Case Distribution.DistributionTypeEnum.Beta
                If (Parameters Is Nothing) = False Then
                    ' Most types use FrequencyMedian as location and FrequencyStdDev as scale, and
                    ' add shape values from Parameters. Those that need Parameters return NaN when
                    ' it is Nothing.
                    aProb = Distribution.BetaPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Binomial
                If (Parameters Is Nothing) = False Then
                    ' Binomial, F, Geometric and Poisson take only Parameters and ignore the
                    ' statistics of the counts.
                    aProb = Distribution.BinomialPDF(X, Parameters(0), Parameters(1))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Bradford
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.BradfordPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Burr
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.BurrPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Cauchy
                aProb = Distribution.CauchyPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Chi
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.ChiPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Cosine
                aProb = Distribution.CosinePDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.DoubleGamma
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.DoubleGammaPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.DoubleWeinbull
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.DoubleWeinbullPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Exponential
                aProb = Distribution.ExponentialPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.ExtremeLB
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.ExtremeLBPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.ExtremeValue
                aProb = Distribution.ExtremeValuePDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.F
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.FPDF(X, Parameters(0), Parameters(1))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Fisk
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.FiskPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.FoldedNormal
                aProb = Distribution.FoldedNormalPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Gamma
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.GammaPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.GeneralizedLogistic
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.GeneralizedLogisticPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Geometric
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.GeometricPDF(X, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Gompertz
                aProb = Distribution.GompertzPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)

            Case Distribution.DistributionTypeEnum.HalfNormal
                aProb = Distribution.HalfNormalPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.HyperbolicSecant
                aProb = Distribution.HyperbolicSecantPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.InverseNormal

                aProb = Distribution.InverseNormalPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Laplace
                aProb = Distribution.LaplacePDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Logistic
                aProb = Distribution.LogisticPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Lognormal
                aProb = Distribution.LogNormalPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Nakagami
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.NakagamiPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Normal
                aProb = Distribution.NormalPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Pareto
                aProb = Distribution.ParetoPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Poisson
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.PoissonPDF(X, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Rayleigh
                ' Rayleigh takes only the standard deviation of the counts.
                aProb = Distribution.RayleighPDF(X, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Reciprocal
                aProb = Distribution.ReciprocalPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)


            Case Distribution.DistributionTypeEnum.Rectangular
                aProb = Distribution.RectangularPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Semicircular
                aProb = Distribution.SemicircularPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.StudentT
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.StudentTPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Triangular
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.TriangularPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Weinbull
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.WeinbullPDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    aProb = Double.NaN
                End If
        End Select
        ' NaN returned by any case passes through the fitting properties into their sums.
        Return aProb
    End Function


    ''' <summary>
    ''' Probability between X1 and X2, taken as the absolute difference of two CDF values. The order
    ''' of the bounds does not matter: CDF values 0.8 and 0.3 give 0.5 either way.
    ''' </summary>
    Public Function FrequencyPDF(ByVal X1 As Double _
                            , ByVal X2 As Double _
                            , ByVal DistributionType As Distribution.DistributionTypeEnum _
                            , Optional ByVal Parameters() As Double = Nothing) As Double

        Dim aProb As Double
        Select Case DistributionType
            Case Distribution.DistributionTypeEnum.Bernoulli
                ' Bernoulli assigns aProb and reaches the final Return, while every other case
                ' returns directly.
                aProb = System.Math.Abs(Distribution.BernoulliCDF(X2, Parameters(0)) - Distribution.BernoulliCDF(X1, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Beta
                ' Apart from StudentT, none of these cases checks Parameters for Nothing, so any
                ' type that reads Parameters needs an array.
                Return System.Math.Abs(Distribution.BetaCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1)) - Distribution.BetaCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1)))
            Case Distribution.DistributionTypeEnum.Binomial
                Return System.Math.Abs(Distribution.BinomialCDF(X2, Parameters(0), Parameters(1)) - Distribution.BinomialCDF(X1, Parameters(0), Parameters(1)))
            Case Distribution.DistributionTypeEnum.Bradford
                Return System.Math.Abs(Distribution.BradfordCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.BradfordCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Burr
                Return System.Math.Abs(Distribution.BurrCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1)) - Distribution.BurrCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1)))
            Case Distribution.DistributionTypeEnum.Cauchy
                Return System.Math.Abs(Distribution.CauchyCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.CauchyCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Chi
                Return System.Math.Abs(Distribution.ChiCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.ChiCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Cosine
                Return System.Math.Abs(Distribution.CosineCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.CosineCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.DoubleGamma
                Return System.Math.Abs(Distribution.DoubleGammaCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.DoubleGammaCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.DoubleWeinbull
                Return System.Math.Abs(Distribution.DoubleWeinbullCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.DoubleWeinbullCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Exponential
                Return System.Math.Abs(Distribution.ExponentialCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.ExponentialCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.ExtremeLB
                Return System.Math.Abs(Distribution.ExtremeLBCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.ExtremeLBCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.ExtremeValue
                Return System.Math.Abs(Distribution.ExtremeValueCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.ExtremeValueCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.F
                Return System.Math.Abs(Distribution.FCDF(X2, Parameters(0), Parameters(1)) - Distribution.FCDF(X1, Parameters(0), Parameters(1)))
            Case Distribution.DistributionTypeEnum.Fisk
                Return System.Math.Abs(Distribution.FiskCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.FiskCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.FoldedNormal
                Return System.Math.Abs(Distribution.FoldedNormalCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.FoldedNormalCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Gamma
                Return System.Math.Abs(Distribution.GammaCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.GammaCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.GeneralizedLogistic
                Return System.Math.Abs(Distribution.GeneralizedLogisticCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.GeneralizedLogisticCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Geometric
                Return System.Math.Abs(Distribution.GeometricCDF(X2, Parameters(0)) - Distribution.GeometricCDF(X1, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Gompertz
                Return System.Math.Abs(Distribution.GompertzCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.GompertzCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.HalfNormal
                Return System.Math.Abs(Distribution.HalfNormalCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.HalfNormalCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.HyperbolicSecant
                Return System.Math.Abs(Distribution.HyperbolicSecantCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.HyperbolicSecantCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.InverseNormal
                Return System.Math.Abs(Distribution.InverseNormalCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.InverseNormalCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Laplace
                Return System.Math.Abs(Distribution.LaplaceCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.LaplaceCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Logistic
                Return System.Math.Abs(Distribution.LogisticCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.LogisticCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Lognormal
                Return System.Math.Abs(Distribution.LogNormalCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.LogNormalCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Nakagami
                Return System.Math.Abs(Distribution.NakagamiCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.NakagamiCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Normal
                Return System.Math.Abs(Distribution.NormalCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.NormalCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Pareto
                Return System.Math.Abs(Distribution.ParetoCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.ParetoCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Poisson
                Return System.Math.Abs(Distribution.PoissonCDF(X2, Parameters(0)) - Distribution.PoissonCDF(X1, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Rayleigh
                Return System.Math.Abs(Distribution.RayleighCDF(X2, Me.FrequencyStdDev) - Distribution.RayleighCDF(X1, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Reciprocal
                Return System.Math.Abs(Distribution.ReciprocalCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.ReciprocalCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Rectangular
                Return System.Math.Abs(Distribution.RectangularCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.RectangularCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.Semicircular
                Return System.Math.Abs(Distribution.SemicircularCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev) - Distribution.SemicircularCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev))
            Case Distribution.DistributionTypeEnum.StudentT
                If (Parameters Is Nothing) = False Then
                    Return System.Math.Abs(Distribution.StudentTCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.StudentTCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
                Else
                    ' With no Parameters this overload returns Double.MinValue, the most negative
                    ' Double, where the single-point overload returns NaN.
                    Return Double.MinValue
                End If
            Case Distribution.DistributionTypeEnum.Triangular
                Return System.Math.Abs(Distribution.TriangularCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.TriangularCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
            Case Distribution.DistributionTypeEnum.Weinbull
                Return System.Math.Abs(Distribution.WeinbullCDF(X2, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)) - Distribution.WeinbullCDF(X1, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0)))
        End Select
        ' Reached only for Bernoulli or for a type with no matching Case, which gives 0.
        Return aProb
    End Function


    ''' <summary>
    ''' Cumulative probability at X, with the same location, scale and Parameters arguments as the
    ''' single-point FrequencyPDF.
    ''' </summary>
    Public Function FrequencyCDF(ByVal X As Double _
                            , ByVal DistributionType As Distribution.DistributionTypeEnum _
                            , Optional ByVal Parameters() As Double = Nothing) As Double

        Dim aProb As Double
        Select Case DistributionType
            Case Distribution.DistributionTypeEnum.Bernoulli
                ' Only the StudentT case checks Parameters for Nothing. Every other case that
                ' reads Parameters needs the array.
                aProb = Distribution.BernoulliCDF(X, Parameters(0))
            Case Distribution.DistributionTypeEnum.Beta
                aProb = Distribution.BetaCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Binomial
                aProb = Distribution.BinomialCDF(X, Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Bradford
                aProb = Distribution.BradfordCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Burr
                aProb = Distribution.BurrCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Cauchy
                aProb = Distribution.CauchyCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Chi
                aProb = Distribution.ChiCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Cosine
                aProb = Distribution.CosineCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.DoubleGamma
                aProb = Distribution.DoubleGammaCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.DoubleWeinbull
                aProb = Distribution.DoubleWeinbullCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Exponential
                aProb = Distribution.ExponentialCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.ExtremeLB
                aProb = Distribution.ExtremeLBCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.ExtremeValue
                aProb = Distribution.ExtremeValueCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.F
                aProb = Distribution.FCDF(X, Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Fisk
                aProb = Distribution.FiskCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.FoldedNormal
                aProb = Distribution.FoldedNormalCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Gamma
                aProb = Distribution.GammaCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.GeneralizedLogistic
                aProb = Distribution.GeneralizedLogisticCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Geometric
                aProb = Distribution.GeometricCDF(X, Parameters(0))
            Case Distribution.DistributionTypeEnum.Gompertz
                aProb = Distribution.GompertzCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.HalfNormal
                aProb = Distribution.HalfNormalCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.HyperbolicSecant
                aProb = Distribution.HyperbolicSecantCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.InverseNormal
                aProb = Distribution.InverseNormalCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Laplace
                aProb = Distribution.LaplaceCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Logistic
                aProb = Distribution.LogisticCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Lognormal
                aProb = Distribution.LogNormalCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Nakagami
                aProb = Distribution.NakagamiCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Normal
                aProb = Distribution.NormalCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Pareto
                aProb = Distribution.ParetoCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Poisson
                aProb = Distribution.PoissonCDF(X, Parameters(0))
            Case Distribution.DistributionTypeEnum.Rayleigh
                aProb = Distribution.RayleighCDF(X, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Reciprocal
                aProb = Distribution.ReciprocalCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Rectangular
                aProb = Distribution.RectangularCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Semicircular
                aProb = Distribution.SemicircularCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.StudentT
                If (Parameters Is Nothing) = False Then
                    aProb = Distribution.StudentTCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
                Else
                    ' Returns NaN at once when StudentT has no Parameters.
                    Return Double.NaN
                End If
            Case Distribution.DistributionTypeEnum.Triangular
                aProb = Distribution.TriangularCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Weinbull
                aProb = Distribution.WeinbullCDF(X, Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
        End Select
        ' A type with no matching Case gives 0.
        Return aProb
    End Function

    ''' <summary>
    ''' Fetches the DistributionCharacteristicValues that the Distribution module computes for the
    ''' chosen type, passing the same median, standard deviation and Parameters arguments as
    ''' FrequencyCDF.
    ''' </summary>
    Public Function CharacteristicValues(ByVal DistributionType As Distribution.DistributionTypeEnum, Optional ByVal Parameters() As Double = Nothing) As DistributionCharacteristicValues
        ' A type with no matching Case returns the default value of
        ' DistributionCharacteristicValues.
        Dim aCharValues As DistributionCharacteristicValues
        Select Case DistributionType
            Case Distribution.DistributionTypeEnum.Bernoulli
                ' No case checks Parameters for Nothing, so every type that reads Parameters needs
                ' an array with enough entries: two for Beta, Binomial, Burr and F, and one for
                ' the other types that use it.
                aCharValues = Distribution.BernoulliCV(Parameters(0))
            Case Distribution.DistributionTypeEnum.Beta
                aCharValues = Distribution.BetaCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Binomial
                aCharValues = Distribution.BinomialCV(Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Bradford
                aCharValues = Distribution.BradfordCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Burr
                aCharValues = Distribution.BurrCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Cauchy
                aCharValues = Distribution.CauchyCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Chi
                aCharValues = Distribution.ChiCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Cosine
                aCharValues = Distribution.CosineCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.DoubleGamma
                aCharValues = Distribution.DoubleGammaCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.DoubleWeinbull
                aCharValues = Distribution.DoubleWeinbullCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Exponential
                aCharValues = Distribution.ExponentialCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.ExtremeLB
                aCharValues = Distribution.ExtremeLBCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.ExtremeValue
                aCharValues = Distribution.ExtremeValueCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.F
                aCharValues = Distribution.FCV(Parameters(0), Parameters(1))
            Case Distribution.DistributionTypeEnum.Fisk
                aCharValues = Distribution.FiskCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.FoldedNormal
                aCharValues = Distribution.FoldedNormalCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Gamma
                aCharValues = Distribution.GammaCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.GeneralizedLogistic
                aCharValues = Distribution.GeneralizedLogisticCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Geometric
                aCharValues = Distribution.GeometricCV(Parameters(0))
            Case Distribution.DistributionTypeEnum.Gompertz
                aCharValues = Distribution.GompertzCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.HalfNormal
                aCharValues = Distribution.HalfNormalCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.HyperbolicSecant
                aCharValues = Distribution.HyperbolicSecantCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.InverseNormal
                aCharValues = Distribution.InverseNormalCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Laplace
                aCharValues = Distribution.LaplaceCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Logistic
                aCharValues = Distribution.LogisticCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Lognormal
                aCharValues = Distribution.LogNormalCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Nakagami
                aCharValues = Distribution.NakagamiCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Normal
                aCharValues = Distribution.NormalCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Pareto
                aCharValues = Distribution.ParetoCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Poisson
                aCharValues = Distribution.PoissonCV(Parameters(0))
            Case Distribution.DistributionTypeEnum.Rayleigh
                aCharValues = Distribution.RayleighCV(Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Reciprocal
                aCharValues = Distribution.ReciprocalCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Rectangular
                aCharValues = Distribution.RectangularCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.Semicircular
                aCharValues = Distribution.SemicircularCV(Me.FrequencyMedian, Me.FrequencyStdDev)
            Case Distribution.DistributionTypeEnum.StudentT
                aCharValues = Distribution.StudentTCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Triangular
                aCharValues = Distribution.TriangularCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
            Case Distribution.DistributionTypeEnum.Weinbull
                aCharValues = Distribution.WeinbullCV(Me.FrequencyMedian, Me.FrequencyStdDev, Parameters(0))
        End Select
        Return aCharValues
    End Function


    '**************************************************************************************************************>>
End Class
End Namespace
