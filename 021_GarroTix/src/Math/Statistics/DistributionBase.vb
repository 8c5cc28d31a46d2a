' Defines the abstract contract for a probability distribution: descriptive statistics as
' read-only properties, lower and upper critical values for a percentage, density and cumulative
' functions, and a preview bitmap. It holds no state or code, so every value comes from a
' subclass.
Imports GarroTix.Strings
Imports System.Drawing

Namespace Math.Statistics
Public MustInherit Class DistributionBase
	Public MustOverride ReadOnly Property Name() As String
	Public MustOverride ReadOnly Property AlternativeNames() As StringCollection
	Public MustOverride ReadOnly Property Mean() As Double
	Public MustOverride ReadOnly Property IsSimmetric() As Boolean
	Public MustOverride ReadOnly Property IsContinous() As Boolean
	''' <summary>
	''' Callers that omit the size get a 128 by 72 bitmap, and overriding members must declare the
	''' same optional defaults.
	''' </summary>
	Public MustOverride ReadOnly Property Picture(Optional ByVal Width As Integer = 128, _
												  Optional ByVal Height As Integer = 72) As Bitmap
	Public MustOverride ReadOnly Property Median() As Double
	Public MustOverride ReadOnly Property [Mod]() As Double
	Public MustOverride ReadOnly Property Variance() As Double
	Public MustOverride ReadOnly Property Skew() As Double
	Public MustOverride ReadOnly Property Kurtosis() As Double
	Public MustOverride ReadOnly Property Quartile1() As Double
	Public MustOverride ReadOnly Property Quartile3() As Double

	Public MustOverride Function MinCriticalValue(ByVal Percents As Double) As Double
	Public MustOverride Function MaxCriticalValue(ByVal Percents As Double) As Double

	Public MustOverride Function PDF(ByVal X As Double) As Double
	Public MustOverride Function CDF(ByVal X As Double) As Double
End Class
End Namespace
