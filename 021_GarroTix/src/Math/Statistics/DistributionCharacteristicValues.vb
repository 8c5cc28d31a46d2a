Namespace Math.Statistics
    ''' <summary>
    ''' The characteristic values that Distribution's ...CV functions fill in. A value that is
    ''' variable or cannot be calculated is Double.NaN.
    ''' </summary>
    Public Structure DistributionCharacteristicValues
        Public Mean As Double
        Public Median As Double
        Public [Mod] As Double
        Public Variance As Double
        Public Skew As Double
        Public Kurtosis As Double
        Public Quartile1 As Double
        Public Quartile3 As Double
    End Structure
End Namespace
